''' <summary>
''' Alerts and breaks on an empty command; otherwise it upper-cases the command's first word and
''' breaks into the debugger.
''' </summary>
Module Database_Odbc
    Private Sub Sql_conditioning(ByRef tDb As udtDatabase_odbc)

        Dim sSql As String

        If tDb.Cmd_str = "" Then

            Sound_alert(False)
            Stop
            GoTo Exit_

        Else

            sSql = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

            Stop

        End If

Exit_:
    End Sub
End Module
