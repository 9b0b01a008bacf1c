''' <summary>
''' Rewrites a 4D SQL command in place, replacing a " TOP n" clause with a trailing LIMIT n; an
''' empty command sounds an alert and exits.
''' </summary>
Module Database_4D
Private Sub Sql_conditioning_4D(ByRef tDb As udtDatabase_4D)
   If tDb.Cmd_str = "" Then Sound_alert(False) : Debugger.Break() : Exit Sub
   Dim sCmd As String = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))
   Debugger.Break()

   
   If InStr(1, tDb.Cmd_str, " TOP ") _
   Then
      Dim [sTop] As String
      Dim iTop As Integer
      [sTop] = Mid(tDb.Cmd_str, InStr(1, tDb.Cmd_str, " TOP "))
      ' The clause begins with the five characters " TOP ", so searching from position 6 stops at
      ' the space after the count.
      If InStr(6, [sTop], " ") > 0 Then [sTop] = Left([sTop], InStr(6, [sTop], " ") - 1)
      tDb.Cmd_str = Replace(tDb.Cmd_str, [sTop], "", 1)
      iTop = Val(Trim(Replace([sTop], " TOP ", "", 1)))
      tDb.Cmd_str = tDb.Cmd_str & " LIMIT "
      ' Example: "SELECT TOP 10 * FROM t" becomes "SELECT * FROM t LIMIT   10", since Str adds its
      ' own leading space.
      tDb.Cmd_str = tDb.Cmd_str & " " & Str(iTop)
   End If


End Sub
End Module
