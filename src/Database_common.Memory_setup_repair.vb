' Sets up and checks the memory database that holds the log and preference tables.
' Memory_instantiate finds LIS_memory.mdb under the profile path, falling back to First_run when
' it is missing, then instantiates the program-files copy if one is set and then the local
' database. tDb_point_to_uMemory_fn points a caller's database record at that same file. On a
' database error, Database_diagnostic_00 writes a report and calls Database_diagnostic_level_05,
' which checks the Log and Preference tables against layouts such as the one built by
' Memory_define_Log, then reruns the caller's command. Every step reports through the shared
' uOp.Success, uOp.Event_, uError.Number and uApp.Terminating, so callers reset uOp.Success to
' False before each call and test these afterwards.
Partial Module Database_common

#Region "Revision history"
  '1.2.7 [18-Nov-2017] Moved Memory_define_Log here from Database_.vb in LIS to allow v strategy update.
#End Region

  ''' <summary>
  ''' The result is reported only through uOp.Success, which is copied from U.Success at the very
  ''' end, so callers must test uOp.Success after the call.
  ''' </summary>
  Sub Memory_instantiate()
    
    Dim U As udtLocals
    
    U.Subr = "Memory instantiate"
    U.Status = "Initiation"
    Log_write(U, 0, False)
    
    ' The routine needs an event already in progress and a successful previous operation;
    ' otherwise it fails before touching any database.
    If uOp.Event_ = "" Or uOp.Success = False Or uApp.Terminating > 0 Then
      Stop
      U.Error_count += 1
      U.Status = "Failed"
      U.Success = udtBoolean_extended.False_
      GoTo Trap_end
    End If
    
    ' The flag is reset before each callee so that a stale True cannot hide a callee that returned
    ' without reporting success.
    uOp.Success = False
    uOp.Called_from = U.Subr
    U.Status = ""
    
    U.Action = "Main start"
    
    ' Task: Ensure that it is possible to both read and write to memory.  It also holds log data which includes user-id, so the uMemory database should be backed-up on a regular basis.
    
    uMemory.Database = uLIS.Profile_path & "\LIS_memory.mdb"
    ' Dir returns an empty string when the file does not exist, which is taken as a first run.
    If Dir(uMemory.Database) = "" Then
      'Most likely a first run.
      If uApp.First_run_in_progress Then
        'First_run expects to be able to read the memory database.
        U.Success = udtBoolean_extended.False_
        ' Jumping here skips instantiation but leaves Status unset, so the final recomputation
        ' below can still report success if no other flag is raised.
        GoTo Skip_error
      End If
      U.Action = "Call First_run"
      ' This branch relies on First_run to create the file and leaves uMemory.Initialised as it
      ' was.
      First_run()
      If Dir(uMemory.Database) = "" Then
        'Most likely possible read/write error.
        Stop
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
        GoTo Trap_end
      End If
    Else
      U.Action = "Call Database_instantiate(uMemory)"
      Database_instantiate(uMemory)
      If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
        Stop
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
        GoTo Trap_end
      End If
      uOp.Success = False
      uMemory.Initialised = True
    End If

    ' The program-files database is only instantiated when a path has already been assigned to it;
    ' an empty path skips it.
    If uMemory_ProgFiles.Database <> "" Then
      U.Action = "Call Database_instantiate(uMemory_ProgFiles)"
      Database_instantiate(uMemory_ProgFiles)
      If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
        Stop
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
        GoTo Trap_end
      End If
    End If
    
    ' No preferences should be written or read at this point. Preference read/write occurs at "TRUE" start. 
    
    uOp.Success = False
    U.Action = "Call Database_instantiate_local"
    ' The local database is always instantiated last and is reached only when every earlier step
    ' succeeded.
    Database_instantiate_local()
    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
      Stop
      U.Error_count += 1
      U.Status = "Failed"
      U.Success = udtBoolean_extended.False_
      GoTo Trap_end
    End If
    
    uOp.Success = False
    
' Every failure path arrives here; an error count, a Failed or Cancelled status, or an empty event
' sends control on to Trap_error.
Trap_end:

    If U.Error_count Then GoTo Trap_error
    If U.Status = "Cancelled" Then GoTo Trap_error
    If U.Status = "Failed" Then GoTo Trap_error
    If uOp.Event_ = "" Then GoTo Trap_error
    
    GoTo Skip_error

Trap_error:

    Stop
    U.Success = udtBoolean_extended.False_
    uError.Count += 1
    ' Each failure also raises the global uError.Count; when either counter reaches
    ' udtError.Infinite_loop_limit, control passes to Infinite_loop.
    If U.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(U)
    
Skip_error:

    If U.Status = "Cancelled" Or U.Status = "Failed" Then
      U.Success = udtBoolean_extended.False_
    Else
      U.Status = "Completion"
    End If

    If U.Action = "" And U.Status <> "Cancelled" And U.Status <> "Failed" Then
      U.Action = U.Status
    End If
    
    ' Success is recomputed from every shared flag, so this check overrides earlier U.Success
    ' assignments, both True and False.
    If U.Error_count > 0 Or U.Status = "Cancelled" Or U.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
      U.Success = udtBoolean_extended.False_
    Else
      U.Success = udtBoolean_extended.True_
    End If

    Log_write(U, 0, False)
    
    ' Clears the status bar message once the start-up step is logged.
    frmMain.Statuslabel1_set("", False)
    
    If U.Success = udtBoolean_extended.True_ Then
      uOp.Success = True
    Else
      uOp.Success = False
    End If

  End Sub

  ''' <summary>
  ''' Because tDb is passed ByRef, the caller's record is changed. The function returns True only
  ''' when Database_instantiate succeeds on the memory file.
  ''' </summary>
  Function tDb_point_to_uMemory_fn(ByRef tDb As udtDatabase_oledb) As Boolean
  
    Dim U As udtLocals
    
    U.Subr = "tDb point to uMemory"
        
    ' Guards against uMemory.Database never having been assigned.
    If uMemory.Database Is Nothing Then
      Stop
      U.Error_count += 1
      U.Status = "Failed"
      U.Success = udtBoolean_extended.False_
      GoTo Trap_error
    End If
    
    uOp.Success = False

    tDb.Database = uMemory.Database
    Database_instantiate(tDb)
    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Then
      Stop
      U.Error_count += 1
      U.Status = "Failed"
      U.Success = udtBoolean_extended.False_
      GoTo Trap_error
    End If

    ' Use_password is copied only after a successful instantiation; on failure the function
    ' returns False with tDb.Database already pointing at the memory file.
    tDb.Use_password = uMemory.Use_password
    tDb_point_to_uMemory_fn = True
        
Trap_error:

    If uOp.Event_ = "" Or U.Error_count <> 0 Or uError.Number <> 0 Then
      Stop
      U.Success = udtBoolean_extended.False_
    Else
      U.Success = udtBoolean_extended.True_
    End If
    uOp.Subr = ""
    
    If U.Success = udtBoolean_extended.True_ Then
      uOp.Success = True
    Else
      uOp.Success = False
    End If

  End Function
  
 ''' <summary>
 ''' Fills the uDef_Log parallel arrays in slots 1 to Length; ReDim to 20 gives bounds 0 to 20, so
 ''' slot 0 is unused. Because ReDim has no Preserve, calling this again also clears Value and the
 ''' condition arrays. A nonzero Length is what Database_diagnostic_level_05 treats as "already
 ''' defined".
 ''' </summary>
 Sub Memory_define_Log()
    
    uDef_Log.Table = uTables.Log
    uOp.Subr = "Memory define " & uDef_Log.Table
    
    uDef_Log.Test_field = "User"
    
    uDef_Log.Length = 20
    ReDim uDef_Log.Name_(uDef_Log.Length)
    ReDim uDef_Log.Type_(uDef_Log.Length)
    ReDim uDef_Log.Value(uDef_Log.Length)
    ReDim uDef_Log.Condition_operator(uDef_Log.Length)
    ReDim uDef_Log.Condition_value(uDef_Log.Length)
    
    'Primary key
    uDef_Log.Name_(1) = "Id"
    uDef_Log.Type_(1) = "Autoincrement"
    'Event
    uDef_Log.Name_(2) = "Date_"
    uDef_Log.Type_(2) = "Date"
    uDef_Log.Name_(3) = "Time_"
    uDef_Log.Type_(3) = "Time"
    uDef_Log.Name_(4) = "Computer_name"
    uDef_Log.Type_(4) = "Text"
    uDef_Log.Name_(5) = "Application"
    uDef_Log.Type_(5) = "Text"
    uDef_Log.Name_(6) = "Corporation"
    uDef_Log.Type_(6) = "Text"
    uDef_Log.Name_(7) = "Branch"
    uDef_Log.Type_(7) = "Text"
    uDef_Log.Name_(8) = "User" 'Replace with username in default Log_write() call.
    uDef_Log.Type_(8) = "Text"
    uDef_Log.Name_(9) = "Event_"
    uDef_Log.Type_(9) = "Text"
    uDef_Log.Name_(10) = "Subr"
    uDef_Log.Type_(10) = "Text"
    uDef_Log.Name_(11) = "Action"
    uDef_Log.Type_(11) = "Text"
    uDef_Log.Name_(12) = "OpenF"
    uDef_Log.Type_(12) = "Text"
    uDef_Log.Name_(13) = "Document"
    uDef_Log.Type_(13) = "Text"
    'Error
    uDef_Log.Name_(14) = "Error_number"
    uDef_Log.Type_(14) = "Integer"
    uDef_Log.Name_(15) = "Error_description"
    uDef_Log.Type_(15) = "Text"
    uDef_Log.Name_(16) = "Error_extra"
    uDef_Log.Type_(16) = "Text"
    uDef_Log.Name_(17) = "Error_message"
    uDef_Log.Type_(17) = "Text"
    uDef_Log.Name_(18) = "Error_source"
    uDef_Log.Type_(18) = "Text"
    'Status
    uDef_Log.Name_(19) = "Status"
    uDef_Log.Type_(19) = "Text"
    uDef_Log.Name_(20) = "Success"
    uDef_Log.Type_(20) = "Bit"
    
    uOp.Subr = ""
    
  End Sub

''' <summary>
''' Runs after a database failure on tDb. It writes a full error report, clears the error, runs the
''' level 05 table checks, and then retries the original command.
''' </summary>
Sub Database_diagnostic_00(ByRef tDb As udtDatabase_oledb)
    
    Dim Error_call As String
    
    Dim U As udtLocals
        
    ' The caller is captured before the report is written and put back afterwards, so later steps
    ' keep the original value in uOp.Called_from.
    Error_call = uOp.Called_from
    
    U.Subr = "Database diagnostic 00"
    U.Status = "Initiation"
    
    uOp.Diagnostics.In_progress = True
    
    U.Msg = "Performing database level five diagnostic..."
    frmMain.Statuslabel1_set(U.Msg, False)

    Dim TableNameBackup As String = ""
    Dim CmdStrBackup As String = ""
    
    U.Status = ""

    If tDb.Cmd_str = "" Then
      Error_write_mega(U, "", tDb.Table_name)
    Else
      Error_write_mega(U, "Command string:" & vbCr & tDb.Cmd_str, tDb.Table_name)
    End If
      
    uOp.Called_from = Error_call
    ' The error is cleared so that the uError.Number tests after the diagnostic reflect only new
    ' errors.
    Error_clear(U, False)

    TableNameBackup = tDb.Table_name
    CmdStrBackup = tDb.Cmd_str
    ' Worked case: with Upgrade_table empty and Table_name "Log", level 05 checks only the Log
    ' table; without this default it would exit at once, because it returns on an empty
    ' Upgrade_table.
    If tDb.Upgrade_table = "" Then tDb.Upgrade_table = tDb.Table_name

    Database_diagnostic_level_05(tDb)
    
    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
      Stop
      U.Continue_ = False
      U.Error_count += 1
      U.Status = "Failed"
      U.Success = udtBoolean_extended.False_
      uOp.Success = False
    End If
    
    uOp.Success = False
    ' The retry needs both a table name and a command. They are restored because level 05
    ' overwrites tDb.Table_name, and Upgrade_table is cleared only on this path.
    If TableNameBackup <> "" And CmdStrBackup <> "" Then
      tDb.Table_name = TableNameBackup
      tDb.Cmd_str = CmdStrBackup
      Database_general(tDb)
      If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
        Stop
        U.Continue_ = False
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
      End If
      uOp.Success = False
      tDb.Upgrade_table = ""
    End If
  
    If U.Error_count > 0 Or U.Status = "Cancelled" Or U.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
      U.Success = udtBoolean_extended.False_
    Else
      U.Success = udtBoolean_extended.True_
    End If
    uOp.Subr = ""
  
    If U.Success = udtBoolean_extended.True_ Then
      uOp.Success = True
    Else
      uOp.Success = False
    End If

End Sub

''' <summary>
''' Checks the tables named by tDb.Upgrade_table: Log, Preference, or both when it is "All". It then
''' runs the local diagnostic. Runtime errors go through On Error to Trap_error.
''' </summary>
Sub Database_diagnostic_level_05(ByRef tDb As udtDatabase_oledb)
    
    If tDb.Upgrade_table = "" Then Exit Sub
    
    Dim U As udtLocals
    
    Dim Error_call As String = ""
    
    U.Subr = "Database diagnostic level 05"
    U.Status = "Initiation"
    
    ' If error occurs at this point then upgrade will be unable to proceed.

    On Error GoTo Trap_error
    
    frmMain.Statuslabel1_set("Running system wide memory diagnostic tests.", Drawing.Color.Red, FontStyle.Bold)
    uApp.Progressbar_step += 1
    
    uOp.Diagnostics.In_progress = True
    
    U.Status = ""
    U.Action = "Main start"
    
    ' A missing file is created before any checks run, so the table checks always have a database
    ' to open.
    If System.IO.File.Exists(tDb.Database) = False Then
      Memory_create(False)
    End If
        
    U.Action = "Checking database " & tDb.Database
    frmMain.txtDiagnostic_result_append(U.Action & "." & vbCrLf)
      
    ' The Log and Preference checks are skipped for the program-files database, and Continue_ then
    ' keeps its default of False, so any later failure exits at once.
    If tDb.Database <> uMemory_ProgFiles.Database Then
      U.Continue_ = True
      If tDb.Upgrade_table = uTables.Log Or tDb.Upgrade_table = "All" Then
        tDb.Table_name = uTables.Log
        U.Action = "Checking table " & tDb.Table_name
        frmMain.txtDiagnostic_result_append(U.Action & "...")
        ' The layout is built on demand; a Length of 0 means it has not been defined yet.
        If uDef_Log.Length = 0 Then Memory_define_Log()
        Database_diagnostic_level_05_part_01(tDb, uDef_Log)
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
          Stop
          U.Error_count += 1
          U.Status = "Failed"
          U.Success = udtBoolean_extended.False_
          If U.Continue_ = False Then GoTo Trap_end
        End If
        uOp.Success = False
      End If
      If tDb.Upgrade_table = "Preference" Or tDb.Upgrade_table = "All" Then
        tDb.Table_name = "Preference"
        U.Action = "Checking table " & tDb.Table_name
        frmMain.txtDiagnostic_result_append(U.Action & "...")
        If uDef_Preference.Length = 0 Then Database_.Memory_define_Preference()
        Database_diagnostic_level_05_part_01(tDb, uDef_Preference)
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
          Stop
          U.Error_count += 1
          U.Status = "Failed"
          U.Success = udtBoolean_extended.False_
          If U.Continue_ = False Then GoTo Trap_end
        Else
          ' After a successful Preference check, preferences already held in memory are marked as
          ' changed and written back into the checked table.
          If uApp.Preferences_loaded Then
            uOp.Success = False
            uUser.Preferences_changed = True
            Preferences_write()
          End If
        End If
        uOp.Success = False
      End If
    End If
    
    If tDb.Upgrade_table <> "" Then
      Database_.Database_diagnostic_local(tDb)
      If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
        Stop
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
        If U.Continue_ = False Then GoTo Trap_end
      End If
      uOp.Success = False
    End If
    
    ' Once the local diagnostic has run, Upgrade_table is expected to be either empty or "All".
    If tDb.Upgrade_table <> "" And tDb.Upgrade_table <> "All" Then Stop
    
    ' An empty Upgrade_table ends the upgrade and counts as success when no error is flagged;
    ' "All" counts as success; any other value is treated as a failure.
    If tDb.Upgrade_table = "" Then
      tDb.Upgrade_in_progress = False
      If uOp.Event_ <> "" And U.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
        U.Success = udtBoolean_extended.True_
      End If
    Else
      If tDb.Upgrade_table = "All" Then
        U.Success = udtBoolean_extended.True_
      Else
        Stop
        U.Error_count += 1
        U.Status = "Failed"
        U.Success = udtBoolean_extended.False_
        If U.Continue_ = False Then GoTo Trap_end
      End If
    End If
    
    ' The all-tables pass runs only on a development machine, and it is skipped when an all-tables
    ' pass is already in progress.
    If uMachine.Development_machine Then
      If uOp.Diagnostics.All_tables_in_progress = False Then
        Diagnostic_all_tables("")
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
          Stop
          U.Error_count += 1
          U.Status = "Failed"
          U.Success = udtBoolean_extended.False_
          If U.Continue_ = False Then GoTo Trap_end
        End If
        uOp.Success = False
      End If
    End If
        
' Control falls through into Trap_error, whose error block is skipped when Err.Number is 0.
Trap_end:

    ' And binds tighter than Or, so an empty event forces failure whatever the value of Continue_.
    If U.Continue_ = False And (U.Error_count <> 0 Or U.Status = "Cancelled" Or U.Status = "Failed" Or U.Success = udtBoolean_extended.False_) Or uOp.Event_ = "" Then
      Stop
      U.Success = udtBoolean_extended.False_
    End If

Trap_error:

    U.Error_number = Err.Number
    U.Error_description = Err.Description
    U.Error_source = Err.Source

    If Err.Number Then
      Stop
      U.Error_count += 1
      U.Success = udtBoolean_extended.False_
      uError.Count += 1
      If U.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(U)
      If uApp.Terminating = 0 Then
        Select Case U.Error_number
          
          Case 0
            Stop
            U.Error_count += 1
            Error_clear(U, False)
            Resume
                    
          Case Else
            ' Any other runtime error is handed to Database_error_handler together with the table
            ' context in tDb.
            Database_error_handler(U, tDb)
            
        End Select
      End If
    End If

    ' During an all-tables run the flag is left set, so the outer run still sees diagnostics in
    ' progress.
    If uOp.Diagnostics.All_tables_in_progress = False Then uOp.Diagnostics.In_progress = False
      
    If U.Status = "Cancelled" Or U.Status = "Failed" Then
    Else
      U.Status = "Completion"
    End If

    ' The outcome is also appended to the diagnostic text box as either "check failed" or "check
    ' completion".
    If U.Error_count > 0 Or U.Status = "Cancelled" Or U.Status = "Failed" Or U.Success = udtBoolean_extended.False_ _
          Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
      U.Success = udtBoolean_extended.False_
      frmMain.txtDiagnostic_result_append(U.Subr & " check failed." & vbCrLf & vbCrLf)
    Else
      U.Success = udtBoolean_extended.True_
      frmMain.txtDiagnostic_result_append(U.Subr & " check completion." & vbCrLf & vbCrLf)
    End If
  
    Log_write(U, 0, False)

    If U.Success = udtBoolean_extended.True_ Then
      uOp.Success = True
    Else
      uOp.Success = False
    End If

End Sub

End Module
