''' <summary>
''' Alerts and breaks on an empty command; otherwise it takes the upper-cased first word, then
''' breaks.
''' </summary>
Module Database_Myob
    Private Sub Sql_conditioning_Myob(ByRef tDb As udtDatabase_Myob)

        Dim sSql As String

        If tDb.Cmd_str = "" Then

            Sound_alert(False)
            Stop
            Exit Sub

        End If

        sSql = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

        Stop

    End Sub
End Module
