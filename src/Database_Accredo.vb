''' <summary>
''' Checks an Accredo command string, alerting and exiting when empty, then takes its first word.
''' </summary>
Module Database_Accredo
Private Sub Sql_conditioning_Accredo(ByRef tDb As udtDatabase_Accredo)
   If tDb.Cmd_str = "" Then Sound_alert(False) : Debugger.Break() : Exit Sub
   Dim sCmd As String = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))
End Sub
End Module
