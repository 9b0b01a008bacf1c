''' <summary>
''' Reads Access database files through ADO recordsets and through System.Data.OleDb. One routine
''' reports whether a field is null, one shows each record of a dictionary table in message boxes,
''' one reads every row of a named table into string arrays, and one walks the table rows of the
''' schema. Each ADO routine opens a connection, then a recordset bound to it, and releases both
''' through Close_adodb, which closes the recordset before its connection. Errors are recorded in a
''' local udtLocals and in the shared uError and uOp state.
''' </summary>
Module Database_Adodb
Public Const cDatabase_common_Adodb_version As Date = #3/24/2021#

Public Sub Database_Adodb_test()
   Debugger.Break()
   Dim udtLoc As udtLocals
   Dim Db As udtDatabase_Adodb

   ' The ACE provider opens the file named in Db.Database, and a password clause is appended only
   ' when one is set.
   Db.Conn_str = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Db.Database
   If Db.Password <> "" _
   Then _
   Db.Conn_str = Db.Conn_str & ";Jet OLEDB:Database Password=" & Db.Password
   Db.Connection = New ADODB.Connection
   Db.Connection.ConnectionString = Db.Conn_str
   Db.Connection.Open()
   Db.Recordset = New ADODB.Recordset
   With Db.Recordset
      .CursorLocation = ADODB.CursorLocationEnum.adUseClient
      .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
      .LockType = ADODB.LockTypeEnum.adLockOptimistic
      .ActiveConnection = Db.Connection
      .Source = "Select Distinct [Term - Phases] from Sheet1"
      .Open()
   End With
   ' Errors while reading the field are ignored so that the recordset and connection below are
   ' still closed.
   On Error Resume Next
   If IsDBNull(Db.Recordset.Fields("Start_Date").Value) _
   Then _
   MsgBox("Not found.") _
   Else _
   MsgBox("Found.")
   On Error GoTo 0
   With Db
      .Recordset.Close()
      .Connection.Close()
   End With
   uOp.Subr = ""
End Sub

Public Sub Test_02(Optional sPath As String = "")
   Debugger.Break()
   Dim udtLoc As udtLocals = Nothing
   Dim Db As udtDatabase_Adodb
   Dim iLoop As Integer

On Error GoTo ErrorHandler

   Db.Connection = New ADODB.Connection
   ' Microsoft Jet 4.0 OLE DB Provider
   Db.Connection.Provider = "Microsoft.Jet.OLEDB.4.0;"
   ' Connection timeout in seconds (the default is 30).
   Db.Connection.ConnectionTimeout = 30
   ' Specifies how to handle locking with concurrent access to the database.
   Db.Connection.IsolationLevel = ADODB.IsolationLevelEnum.adXactSerializable
   ' Default to shared access.
   Db.Connection.Mode = ADODB.ConnectModeEnum.adModeReadWrite
   ' Open the connection.
   Db.Connection.Open("Data Source=" & sPath & " ;" & "User Id=Admin; Password=")
    
   'Open a recordset.
   Db.Recordset = New ADODB.Recordset
   ' A client-side static cursor with batch optimistic locking keeps a local copy of the rows,
   ' cached 30 records at a time.
   With Db.Recordset
      .CursorLocation = ADODB.CursorLocationEnum.adUseClient
      .LockType = ADODB.LockTypeEnum.adLockBatchOptimistic
      .CursorType = ADODB.CursorTypeEnum.adOpenStatic
      .CacheSize = 30
      .Source = "SELECT * From dictionary"
      .ActiveConnection = Db.Connection
      .Open()
   End With
    
   'Loop through and print each record.
   Db.Recordset.MoveFirst()
   iLoop = 0
   ' The loop tests EOF after each record, so at least one row is expected; an empty table already
   ' fails at MoveFirst and lands in ErrorHandler.
   Do
       udtLoc.Msg = ""
       For iLoop = 0 To Db.Recordset.Fields.Count - 1
           udtLoc.Msg = udtLoc.Msg & Db.Recordset.Fields(iLoop).Value & vbCrLf
       Next
       MsgBox(udtLoc.Msg)
       Db.Recordset.MoveNext()
   Loop Until Db.Recordset.EOF


' Normal completion falls through to here with Err.Number 0, so the objects are closed and the
' routine exits before reaching ErrorHandler.
ErrorHandler_Exit:
   Close_adodb(Db.Recordset, Db.Connection)
   If Err.Number = 0 Or uApp.Terminating <> udtBoolean_extended.False_ Then Exit Sub
ErrorHandler:
   Debugger.Break()
   With udtLoc
      .Error_number = Err.Number
      .Error_description = Err.Description
      .Error_source = Err.Source
      .Error_count += 1
      .Success = udtBoolean_extended.False_
      uError.Count += 1
      uError.Last_error_sub = uOp.Subr
      ' Once the local count passes Infinite_loop_limit, the repeated failure is handed to
      ' Infinite_loop.
      If .Error_count _
      > udtError.Infinite_loop_limit _
      Then Infinite_loop(udtLoc)
      If uApp.Terminating = udtBoolean_extended.False_ _
      Then
         Select Case .Error_number
         ' Error number 0 is not treated as a failure: the count is restored, the state cleared
         ' and execution resumes after the failing line.
         Case 0
            .Error_count -= 1
            Error_clear(udtLoc, False)
            Resume Next
         Case Else
            Debugger.Break()
            Error_display(udtLoc)
         End Select
      End If
   End With
   ' Close_adodb skips objects that are already closed, so this second call after
   ' ErrorHandler_Exit leaves them as they are.
   Close_adodb(Db.Recordset, Db.Connection)
   uOp.Subr = ""
End Sub

''' <summary>
''' Opens the file at sPath through ACE OLEDB and reads every row of sTable into a fresh string
''' array sized to the column count; failures are recorded in udtLoc, and Finally releases the
''' reader and connection on both paths.
''' </summary>
Private Sub Load_sql_Mdb(ByVal sPath As String, ByVal sTable As String)
   Debugger.Break()
   Dim udtLoc As udtLocals = Nothing
   Dim Conn As System.Data.OleDb.OleDbConnection = Nothing
   Dim dataReader As System.Data.OleDb.OleDbDataReader = Nothing
   Try
      Dim iLoop As Integer
      Dim Cmd As System.Data.OleDb.OleDbCommand = Nothing
      Dim SQLstr As String

      ' Loop through rows.
      iLoop = 0
      Conn = New System.Data.OleDb.OleDbConnection()
      ' Set the connection String. 
      Conn.ConnectionString = _
      "Provider =Microsoft.ACE.OLEDB.12.0; " & _
      "Data Source =" & sPath & "; " & _
      "Persist Security Info =False;"
      Conn.Open()
      If Conn.State = ConnectionState.Open _
      Then
         SQLstr = "select * from " & sTable
         Cmd = New System.Data.OleDb.OleDbCommand(SQLstr, Conn)
         dataReader = Cmd.ExecuteReader()
         Do While dataReader.Read
            Dim tRow(0 To dataReader.FieldCount - 1) As String
            For iLoop = 0 To dataReader.FieldCount - 1
               ' DBNull is tested first because CStr cannot convert it, so null columns become
               ' Nothing instead of raising an error.
               tRow(iLoop) = If(dataReader.IsDBNull(iLoop), Nothing, CStr(dataReader.GetValue(iLoop)))
            Next
            iLoop += 1
         Loop
      End If
      ' Setting dataReader to Nothing after closing it keeps the Finally block from closing it a
      ' second time.
      If dataReader IsNot Nothing Then dataReader.Close()
      dataReader = Nothing
      Cmd = Nothing
   Catch ex As Exception
      Debugger.Break()
      udtLoc.Error_description = ex.Message
      udtLoc.Error_count += 1
      udtLoc.Success = udtBoolean_extended.False_
   Finally
      If dataReader IsNot Nothing Then dataReader.Close()
      If Conn IsNot Nothing Then Conn.Dispose()
   End Try
End Sub

''' <summary>
''' Sets the Jet provider, then opens strDBPath as the connection string and reads the tables
''' schema; Open lies outside the Try, so a failed open is not covered by Finally.
''' </summary>
Public Sub List_Access_tables_Adodb_does_not_work(ByVal strDBPath)
   Dim udtLoc As udtLocals = Nothing
   Debugger.Break()

   Dim cn As ADODB.Connection, rs As ADODB.Recordset
   cn = New ADODB.Connection()
   cn.Provider = "Microsoft.Jet.OLEDB.4.0"
   cn.Open(strDBPath)
   Try
   rs = cn.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
   With rs
      Do Until .EOF
         ' Msg is overwritten on each pass, so after the loop it holds only the type of the last
         ' row that is not a view.
         If .Fields("TABLE_TYPE").Value.ToString <> "VIEW" _
         Then
            'True tables only
            Debug.Print(.Fields("TABLE_NAME").Value.ToString)
            Debug.Print(.Fields("TABLE_TYPE").Value.ToString)
            udtLoc.Msg = .Fields("TABLE_NAME").Value.ToString
            udtLoc.Msg = .Fields("TABLE_TYPE").Value.ToString
         End If
         .MoveNext()
      Loop
   End With
   Finally
      ' rs is still Nothing if OpenSchema failed, and Close_adodb checks for that before closing.
      Close_adodb(rs, cn)
   End Try
   cn = Nothing
End Sub

''' <summary>
''' Closes the recordset before its connection, each only when it exists and is not already closed,
''' so it can run on partial or repeated cleanup.
''' </summary>
Private Sub Close_adodb(ByVal Rs As ADODB.Recordset, ByVal Cn As ADODB.Connection)
   If Rs IsNot Nothing AndAlso Rs.State <> ADODB.ObjectStateEnum.adStateClosed Then Rs.Close()
   If Cn IsNot Nothing AndAlso Cn.State <> ADODB.ObjectStateEnum.adStateClosed Then Cn.Close()
End Sub
End Module
