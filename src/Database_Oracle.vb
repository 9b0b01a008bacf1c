''' <summary>
''' Alerts and breaks on an empty command; otherwise it rewrites each exact-case ALTER COLUMN in the
''' caller's command as MODIFY.
''' </summary>
Module Database_Oracle
    Private Sub Sql_conditioning_Oracle(ByRef tDb As udtDatabase_Oracle)

        Dim sSql As String

        If tDb.Cmd_str = "" Then

            Sound_alert(False)
            Stop
            Exit Sub

        End If

        sSql = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

        tDb.Cmd_str = Replace(tDb.Cmd_str, "ALTER COLUMN", "MODIFY")

    End Sub
End Module
