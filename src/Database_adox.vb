''' <summary>
''' Lists the tables of a Jet database through an ADOX catalogue bound to an open ADO connection,
''' keeping each non-view table's name and type in udtLoc.Msg. Errors are recorded locally and in
''' uError, and both paths end at exit_here, which closes the connection and resets uOp and the
''' status label.
''' </summary>
Module Database_Adox
Public Const cDatabase_common_Adox_version As Date = #4/4/2021#

Public Sub List_Access_tables_Adox(ByVal strDBPath As String)
   Dim Db As udtDatabase_adox
   Dim tbl As ADOX.Table
   Dim udtLoc As udtLocals = Nothing
   Debugger.Break()
   
On Error GoTo ErrorHandler

   Db.Conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPath)
   Db.Catalogue.ActiveConnection = Db.Conn
   
   For Each tbl In Db.Catalogue.Tables
      If tbl.Type <> "VIEW" Then
         'True tables only
         udtLoc.Msg = tbl.Name & vbTab & tbl.Type
      End If
   Next

   Db.Catalogue = Nothing

ErrorHandler_Exit:
   ' With no error, the handler is skipped and cleanup runs directly.
   If Err.Number = 0 _
   Then _
   GoTo exit_here
ErrorHandler:
   Debugger.Break()
   With udtLoc
      .Error_number = Err.Number
      .Error_description = Err.Description
      .Error_source = Err.Source
         .Error_count += 1
         .Status = "Failed"
         .Success = udtBoolean_extended.False_
         uError.Count += 1
         ' The local count or the global count reaching the limit triggers Infinite_loop.
         If .Error_count >= udtError.Infinite_loop_limit _
         Or uError.Count >= udtError.Infinite_loop_limit _
         Then Infinite_loop(udtLoc)
         If uApp.Terminating = udtBoolean_extended.False_ _
         Then
            Select Case .Error_number
            Case Else
               Debugger.Break()
               Error_display(udtLoc)
            End Select
         End If
   End With
exit_here:
   If Db.Conn IsNot Nothing AndAlso Db.Conn.State <> 0 _
   Then _
   Db.Conn.Close()
   ' Called_from is cleared only when it matches uOp.Subr.
   If uOp.Called_from = uOp.Subr _
   Then _
   uOp.Called_from = ""
   uOp.Subr = ""
   frmMain.Statuslabel1_set("", False)
End Sub
End Module
