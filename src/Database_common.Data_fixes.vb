' Runs database diagnostics and column renames on the application's .mdb database files through
' OleDb, and seeds the first Preference row. Diagnostic_all_tables checks one database. When it is
' given the main memory database, it recurses through a fixed list of companion copies and uses
' the uOp.Diagnostics flags to stop repeat runs. The Data_fix_* wrappers each rename one column by
' delegating to Data_fix_field_rename, which probes, adds, copies and drops through the shared
' uMemory descriptor. Every routine judges each call from the globals uOp.Success, uOp.Event_,
' uError.Number and uApp.Terminating, and each ends with a Log_write and sets uOp.Success for its
' caller.
Imports System.Data.OleDb


Partial Module Database_common


#Region "Database - diagnostics"
    ''' <summary>
    ''' Returns at once when All_tables_done is set, so a full pass runs only once until that flag
    ''' is cleared again. With no argument it checks uMemory.Database and then each companion
    ''' database in turn; with any other path it checks only that file.
    ''' </summary>
    Public Sub Diagnostic_all_tables(Optional ByVal tDatabase As String = "")
        Dim lDb As New udtDatabase_oledb
        Dim lLocals As New udtLocals
        Dim lFile As New udtFile
        Dim lUpgraded As Boolean

        If uOp.Diagnostics.All_tables_done = True Then Exit Sub
        ' Assigning Nothing resets the locals so no values carry over into this run; Subr and
        ' Status are set just after for the initiation log entry.
        lLocals = Nothing
        lFile = Nothing
        lUpgraded = False
        lDb = Nothing
        lLocals.Subr = "Diagnostic all tables"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals, 0)
        uOp.Subr = lLocals.Subr

        ' Adds 135 steps to the progress bar total on every call that gets past the guard,
        ' including each nested call for a companion database.
        uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + 135
        frmMain.Statuslabel1_set("Running system wide memory diagnostic tests.", Color.Red, FontStyle.Bold)

        lLocals.Msg = ""
        lLocals.Status = ""
        lLocals.Action = "Main start"


        ' Set before the existence check, so a missing file jumps to Exit_ with
        ' All_tables_in_progress still True and All_tables_done still False.
        uOp.Diagnostics.All_tables_in_progress = True
        ' An empty argument means the main memory database, which is also the only value that
        ' starts the companion chain below.
        If tDatabase = "" Then tDatabase = uMemory.Database
        If tDatabase = "" Or System.IO.File.Exists(tDatabase) = False Then GoTo Exit_

        lDb.Database = tDatabase
        ' Instantiates only when no connection string is set yet; a failed instantiation skips the
        ' diagnostic and goes to Cleanup with the error counted.
        If lDb.Conn_str = "" Then
            Call Database_instantiate(lDb)
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                lLocals.Error_count = lLocals.Error_count + 1
                lLocals.Status = "Failed"
                lLocals.Success = udtBoolean_extended.False_
                GoTo Cleanup
            End If
        End If

        ' Upgrade_table is set to All for the level 05 diagnostic and cleared again before the
        ' routine returns.
        lDb.Upgrade_table = "All"
        Call Database_diagnostic_level_05(lDb)

        lLocals.Status = "Initiation"
        If lDb.Upgrade_counter > 0 Then lUpgraded = True

        lFile.File_full_name = tDatabase
        Call Log_write(lLocals)
        lLocals.Status = ""

        ' Each nested call below is for a path other than uMemory.Database, so it ends in the
        ' final Else and sets All_tables_done to True. The lines after each call set that flag
        ' back to False and in_progress back to True, so the guard at the top does not skip the
        ' next database; they also clear the uOp.Success left by the nested call.
        If tDatabase = uMemory.Database Then

            tDatabase = uMemory_ProgFiles.Database
            If tDatabase <> "" Then Diagnostic_all_tables(tDatabase)
            uOp.Diagnostics.All_tables_in_progress = True
            uOp.Diagnostics.All_tables_done = False
            uOp.Success = False
            ' tDatabase is passed ByVal, so the nested call leaves this local path exactly as
            ' assigned for the comparison.
            If tDatabase = uMemory_ProgFiles.Database Then

                tDatabase = uLIS.Resources_path & "\LIS_memory_populated_password.mdb"
                If tDatabase <> "" Then Diagnostic_all_tables(tDatabase)
                uOp.Diagnostics.All_tables_in_progress = True
                uOp.Diagnostics.All_tables_done = False
                uOp.Success = False
                If tDatabase = uLIS.Resources_path & "\LIS_memory_populated_password.mdb" Then

                    tDatabase = uLIS.Resources_path & "\LIS_memory_populated_no_password.mdb"
                    If tDatabase <> "" Then Diagnostic_all_tables(tDatabase)
                    uOp.Diagnostics.All_tables_in_progress = True
                    uOp.Diagnostics.All_tables_done = False
                    uOp.Success = False
                    If tDatabase = uLIS.Resources_path & "\LIS_memory_populated_no_password.mdb" Then

                        ' The two development-path copies are checked only on development or
                        ' testing machines; elsewhere the chain stops here and marks the pass
                        ' done.
                        If uMachine.Development_machine = True Or uMachine.Testing_machine = True Then

                            tDatabase = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\LIS_memory_populated_no_password.mdb"
                            If tDatabase <> "" Then Diagnostic_all_tables(tDatabase)
                            uOp.Diagnostics.All_tables_in_progress = True
                            uOp.Diagnostics.All_tables_done = False
                            uOp.Success = False
                            If tDatabase = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\LIS_memory_populated_no_password.mdb" Then

                                tDatabase = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\LIS_memory_populated_password.mdb"
                                If tDatabase <> "" Then Diagnostic_all_tables(tDatabase)
                                ' No flag reset follows this last call. When that file exists, the
                                ' nested call's final Else sets All_tables_done to True, and that
                                ' value stands and ends the pass.
                                uOp.Success = False

                            End If

                        Else

                            uOp.Diagnostics.All_tables_in_progress = False
                            uOp.Diagnostics.All_tables_done = True

                        End If

                    End If

                Else

                    uOp.Diagnostics.All_tables_in_progress = False
                    uOp.Diagnostics.All_tables_done = True

                End If

            Else

                uOp.Diagnostics.All_tables_in_progress = False
                uOp.Diagnostics.All_tables_done = True

            End If

        Else

            ' Reached for any path other than uMemory.Database, including each nested call of the
            ' chain.
            uOp.Diagnostics.All_tables_in_progress = False
            uOp.Diagnostics.All_tables_done = True

        End If

Cleanup:
        ' Reached after a normal finish as well as after a failed instantiation; Stop breaks into
        ' the debugger when any error indicator is set.
        If uOp.Event_ = "" Or lLocals.Error_count <> 0 _
                Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            lLocals.Success = udtBoolean_extended.False_
        End If

Exit_:
        ' Any status other than Cancelled or Failed, including the empty status left after the
        ' checks, becomes Completion.
        If lLocals.Status = "Cancelled" Or lLocals.Status = "Failed" Then
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Status = "Completion"
        End If

        ' Success is True only when there is no local error or failed status and none of the
        ' global indicators is set; uOp.Success is then set to match for the caller.
        If lLocals.Error_count > 0 Or lLocals.Status = "Cancelled" _
            Or lLocals.Status = "Failed" Or lLocals.Success = udtBoolean_extended.False_ _
            Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
        End If
        lFile.File_full_name = tDatabase
        Call Log_write(lLocals)
        lDb.Upgrade_table = ""
        lFile.File_full_name = ""

        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
        End If
    End Sub
#End Region

#Region "Database - data fix"
    ''' <summary>
    ''' Renames Preference.Currency_sign to Currency_symbol as a Text column. Unlike the other
    ''' wrappers, it records the fixed text Data fix in Called_from. tUpgraded is set True whenever
    ''' the rename reports success, even when no rows were copied.
    ''' </summary>
    Public Sub Data_fix_currency_sign_to_currency_symbol(ByRef tUpgraded As Boolean)
        Dim lLocals As New udtLocals

        lLocals = Nothing
        lLocals.Subr = "Data fix currency_sign to currency_symbol"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)
        uOp.Called_from = "Data fix"
        lLocals.Status = ""
        Call Data_fix_field_rename("Preference", "Currency_sign", "Currency_symbol", "Text", tUpgraded)

        uOp.Subr = lLocals.Subr
        ' Judged only from the globals the rename leaves behind. A failure marks Status Failed, is
        ' logged, and is shown on the status label.
        If uOp.Event_ = "" Or uOp.Success = False _
            Or uError.Number <> 0 Then
            Stop
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
            tUpgraded = True
        End If

        If lLocals.Success <> udtBoolean_extended.False_ Then lLocals.Success = udtBoolean_extended.True_
        Call Log_write(lLocals)
        uOp.Subr = ""
        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
            Call frmMain.Statuslabel1_failed(lLocals.Subr)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the currency_sign fix, applied to Preference.Currency to Currency_. It
    ''' stores the caller's uOp.Subr in Called_from and calls Error_clear before the rename.
    ''' </summary>
    Public Sub Data_fix_currency_to_currency_(ByRef tUpgraded As Boolean)

        Dim lLocals As New udtLocals

        lLocals = Nothing
        lLocals.Subr = "Data fix Currency to Currency_"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)
        uOp.Called_from = uOp.Subr

        Call Error_clear(lLocals)
        uOp.Subr = lLocals.Subr
        lLocals.Status = ""

        lLocals.Action = "Call Data fix field rename"
        Call Data_fix_field_rename("Preference", "Currency", "Currency_", "Text", tUpgraded)

        ' Data_fix_field_rename sets uOp.Subr to its own name and then to empty, so it is restored
        ' here before the check and the log entry.
        uOp.Subr = lLocals.Subr
        If uOp.Event_ = "" Or uOp.Success = False _
            Or uError.Number <> 0 Then
            Stop
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
            tUpgraded = True
        End If

        If lLocals.Success <> udtBoolean_extended.False_ Then lLocals.Success = udtBoolean_extended.True_
        Call Log_write(lLocals)
        uOp.Subr = ""
        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
            Call frmMain.Statuslabel1_failed(lLocals.Subr)
        End If
    End Sub
    ''' <summary>
    ''' Normalises status words in the Log table. For each of Initiation, Failed, Cancelled and
    ''' Completion, rows whose Action is the bare word or the word with a trailing full stop get
    ''' Status set to the word with the full stop; for example, a row with Action='Failed' ends with
    ''' Status='Failed.'. The eight updates run in order, and a failure marks the run Failed while
    ''' the remaining updates still execute.
    ''' </summary>
    Public Sub Data_fix_status(ByRef tUpgraded As Boolean)

        Dim lDB As New udtDatabase_oledb
        Dim lLocals As New udtLocals

        lLocals = Nothing
        lDB = Nothing

        lLocals.Subr = "Data fix Log.Status"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)
        uOp.Called_from = uOp.Subr
        lLocals.Status = ""

        ' Points lDB at the main memory database, so all eight updates target uTables.Log there.
        Call tDb_point_to_uMemory_fn(lDB)
        ' Cleared before the first statement. After each update, uOp.Success is read to detect a
        ' failure, and uOp.Result is emptied so nothing carries into the next statement.
        uOp.Success = False
        lLocals.Action = "Main start"

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Initiation.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Initiation'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Initiation.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Initiation.'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Failed.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Failed'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Failed.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Failed.'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Cancelled.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Cancelled'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Cancelled.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Cancelled.'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Completion.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Completion'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        lDB.Table_name = uTables.Log
        lDB.Cmd_str = "UPDATE " & lDB.Table_name & vbNewLine
        lDB.Cmd_str &= "SET   Status='Completion.'" & vbNewLine
        lDB.Cmd_str &= "WHERE Action='Completion.'"
        Call Database_general(lDB)
        If uOp.Success = False Then lLocals.Status = "Failed"
        uOp.Result = ""

        ' When no update failed, the empty status becomes Completion; the global indicators can
        ' still turn Success False below.
        If lLocals.Status <> "Cancelled" And lLocals.Status <> "Failed" Then _
                lLocals.Status = "Completion"
        If lLocals.Error_count > 0 Or _
                lLocals.Status = "Cancelled" Or lLocals.Status = "Failed" Or _
                uOp.Event_ = "" Or uError.Number <> 0 Or _
                uApp.Terminating > 0 Then
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
        End If

        Call Log_write(lLocals)

        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
        End If
    End Sub
    ''' <summary>
    ''' Renames Log.Date to Date_ with type Date through the shared rename routine, then applies the
    ''' same check, logging and status label handling as the other wrappers.
    ''' </summary>
    Public Sub Data_fix_date_to_date_(ByRef tUpgraded As Boolean)

        Dim lLocals As New udtLocals

        lLocals = Nothing
        lLocals.Subr = "Data fix date to date_"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)
        uOp.Called_from = uOp.Subr

        Call Error_clear(lLocals)
        uOp.Subr = lLocals.Subr
        lLocals.Status = ""

        lLocals.Action = "Call Data fix field rename"
        Call Data_fix_field_rename(uTables.Log, "Date", "Date_", "Date", tUpgraded)

        uOp.Subr = lLocals.Subr
        If uOp.Event_ = "" Or uOp.Success = False _
            Or uError.Number <> 0 Then
            Stop
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
            tUpgraded = True
        End If

        If lLocals.Success <> udtBoolean_extended.False_ Then lLocals.Success = udtBoolean_extended.True_
        Call Log_write(lLocals)
        uOp.Subr = ""
        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
            Call frmMain.Statuslabel1_failed(lLocals.Subr)
        End If
    End Sub
    ''' <summary>
    ''' Same as the Date fix, for Log.Time to Time_ with type Time.
    ''' </summary>
    Public Sub Data_fix_time_to_time_(ByRef tUpgraded As Boolean)

        Dim lLocals As New udtLocals

        lLocals = Nothing
        lLocals.Subr = "Data fix time to time_"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)
        uOp.Called_from = uOp.Subr

        Call Error_clear(lLocals)
        uOp.Subr = lLocals.Subr
        lLocals.Status = ""

        lLocals.Action = "Call Data fix field rename"
        Call Data_fix_field_rename(uTables.Log, "Time", "Time_", "Time", tUpgraded)

        uOp.Subr = lLocals.Subr
        If uOp.Event_ = "" Or uOp.Success = False _
            Or uError.Number <> 0 Then
            Stop
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Success = udtBoolean_extended.True_
            tUpgraded = True
        End If

        If lLocals.Success <> udtBoolean_extended.False_ Then lLocals.Success = udtBoolean_extended.True_
        Call Log_write(lLocals)
        uOp.Subr = ""
        If lLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else : uOp.Success = False
            Call frmMain.Statuslabel1_failed(lLocals.Subr)
        End If
    End Sub
    ''' <summary>
    ''' Renames a column in four steps on the shared uMemory descriptor. A SELECT of Id and the old
    ''' column probes that the old field exists, ALTER TABLE ADD creates the new one with tType, an
    ''' UPDATE copies the values, and DROP COLUMN removes the old one. For Preference, Currency,
    ''' Currency_ and Text, the add sends "ALTER TABLE Preference" then "ADD Currency_ Text". A
    ''' failed step goes to Cleanup, and uMemory.Table_name and Cmd_str are left holding the last
    ''' statement sent.
    ''' </summary>
    Public Sub Data_fix_field_rename(ByVal tTable As String, _
                              ByVal tField_name_old As String, _
                              ByVal tField_name_new As String, _
                              ByVal tType As String, _
                              ByRef tUpgraded As Boolean)

        Dim lLocals As New udtLocals
        Dim lHas_rows As Boolean

        lLocals = Nothing

        lLocals.Subr = "Data fix field rename"
        lLocals.Status = "Initiation"
        Call Log_write(lLocals)

        uOp.Called_from = lLocals.Subr
        Call Error_clear(lLocals)
        uOp.Subr = lLocals.Subr
        lLocals.Status = ""

        lLocals.Action = "Test if field " & tField_name_old & " exists"
        uMemory.Table_name = tTable
        ' The probe also supplies the row count that decides whether the copy step runs.
        uMemory.Cmd_str = "SELECT Id, " & tField_name_old & " FROM " & uMemory.Table_name
        Call Database_general(uMemory)
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            lLocals.Error_count = lLocals.Error_count + 1
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
            GoTo Cleanup
        End If
        ' An active dialogue is treated as a cancellation: raising uApp.Terminating skips the
        ' remaining steps and also makes the final result fail at Exit_.
        If uDialogue.Active = True Then
            lLocals.Success = udtBoolean_extended.False_
            uApp.Terminating = uApp.Terminating + 1
            GoTo Exit_
        End If
        ' Reset before each statement so that the next check reads the value from that statement's
        ' call, not a True left over from the previous one.
        uOp.Success = False

        ' The add always runs; the copy runs only when the select returned rows. The drop below
        ' runs either way, after the new column exists.
        lHas_rows = uMemory.Rows_affected > 0

            lLocals.Action = "Create the new field, " & tField_name_new
            lLocals.Success = udtBoolean_extended.False_
            uMemory.Table_name = tTable
            uMemory.Cmd_str = "ALTER TABLE " & uMemory.Table_name & vbNewLine
            uMemory.Cmd_str &= "ADD " & tField_name_new & " " & tType
            Call Database_general(uMemory)
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                lLocals.Error_count = lLocals.Error_count + 1
                lLocals.Status = "Failed"
                lLocals.Success = udtBoolean_extended.False_
                GoTo Cleanup
            End If
            If uDialogue.Active = True Then
                lLocals.Success = udtBoolean_extended.False_
                uApp.Terminating = uApp.Terminating + 1
                GoTo Exit_
            End If
            uOp.Success = False

        If lHas_rows Then
            lLocals.Action = "Copy all data from " & tField_name_old & " to " & tField_name_new
            tUpgraded = True
            ' Null replaces the False set before the add, so that after a successful copy and drop
            ' the Cleanup test on Success = False does not fire.
            lLocals.Success = udtBoolean_extended.Null
            uMemory.Table_name = tTable
            uMemory.Cmd_str = "UPDATE " & uMemory.Table_name & vbNewLine
            ' There is no WHERE clause, so one statement copies the old value into the new column
            ' on every row.
            uMemory.Cmd_str &= "SET " & tField_name_new & " = " & tField_name_old
            Call Database_general(uMemory)
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                lLocals.Error_count = lLocals.Error_count + 1
                lLocals.Status = "Failed"
                lLocals.Success = udtBoolean_extended.False_
                GoTo Cleanup
            End If
            If uDialogue.Active = True Then
                lLocals.Success = udtBoolean_extended.False_
                uApp.Terminating = uApp.Terminating + 1
                GoTo Exit_
            End If

        End If
        uOp.Success = False

        lLocals.Action = "Delete the old field, " & tField_name_old
        uMemory.Table_name = tTable
        uMemory.Cmd_str = "ALTER TABLE " & uMemory.Table_name & vbNewLine
        ' Brackets quote the old name, so a column named with a reserved word, such as Date or
        ' Time in the Log fixes, can be dropped.
        uMemory.Cmd_str &= "DROP COLUMN [" & tField_name_old & "]"
        Call Database_general(uMemory)
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            lLocals.Error_count = lLocals.Error_count + 1
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
        Else
            If uDialogue.Active = True Then
                lLocals.Success = udtBoolean_extended.False_
                uApp.Terminating = uApp.Terminating + 1
            End If
            ' A successful drop falls through into Cleanup.
            uOp.Success = False
        End If

Cleanup:
        If lLocals.Error_count <> 0 Or lLocals.Status = "Cancelled" Or lLocals.Status = "Failed" _
                    Or lLocals.Success = udtBoolean_extended.False_ _
                    Or lLocals.Steps_completed < lLocals.Steps_to_complete Or uOp.Event_ = "" Then
            Stop
            lLocals.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1
            ' uError.Count is global and grows across calls; once it or the local Error_count
            ' reaches udtError.Infinite_loop_limit, Infinite_loop is called with these locals.
            If lLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(lLocals)
        End If

Exit_:
        If lLocals.Status = "Cancelled" Or lLocals.Status = "Failed" Then
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
        Else : lLocals.Status = "Completion"
        End If

        If lLocals.Error_count > 0 Or lLocals.Status = "Cancelled" Or lLocals.Status = "Failed" Or lLocals.Success = udtBoolean_extended.False_ _
            Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            lLocals.Success = udtBoolean_extended.False_
            ' The diagnostic text box gets the routine's Subr followed by "check failed." or, on
            ' success, "check completion." plus a new line.
            Call frmMain.txtDiagnostic_result_append(lLocals.Subr & " check failed.")
        Else
            lLocals.Success = udtBoolean_extended.True_
            Call frmMain.txtDiagnostic_result_append(lLocals.Subr & " check completion." & vbNewLine)
        End If

        Call Log_write(lLocals)
        uOp.Subr = ""
        ' Single-line If with Else: the colon makes both the uOp.Success reset and the status
        ' label update part of the Else branch.
        If lLocals.Success = udtBoolean_extended.True_ Then uOp.Success = True _
        Else uOp.Success = False : Call frmMain.Statuslabel1_failed(lLocals.Subr)
    End Sub
#End Region

#Region "Preference insert first"
    ''' <summary>
    ''' Inserts the first Preference row into tDb from the uDef_Preference definition, building that
    ''' definition first when its Length is 0. Slots 2 and 4 are filled with the application's
    ''' preference name and revision date before the definition is passed to Sql_builder_insert.
    ''' uApp.First_run_in_progress is set True and is not cleared here. lLocals is not reset, and it
    ''' is logged only once, at the end.
    ''' </summary>
    Public Sub Preference_insert_first(ByRef tDb As udtDatabase_oledb)
        Dim lLocals As New udtLocals
        Dim lSQL As String = ""

        lLocals.Subr = "Preference insert first"
        uApp.First_run_in_progress = True
        lLocals.Action = "Main start"
        If uDef_Preference.Length = 0 Then Call Memory_define_Preference()
        uDef_Preference.Value(2) = uApp.Name_for_preferences
        uDef_Preference.Value(4) = uApp.App_revision_date
        Call Sql_builder_insert(tDb, uDef_Preference)
        If uOp.Event_ = "" Or uOp.Success = False Or uApp.Terminating > 0 Then
            Stop
            lLocals.Error_count = lLocals.Error_count + 1
            lLocals.Status = "Failed"
            lLocals.Success = udtBoolean_extended.False_
        End If
        ' lLocals.Success follows uOp.Success from the insert, so it is either True or False when
        ' it reaches the final mapping.
        If uOp.Success = True Then lLocals.Success = udtBoolean_extended.True_

        Call Log_write(lLocals)
        uOp.Subr = ""
        ' The value of lLocals.Success is copied back onto uOp.Success so the caller can check the
        ' insert the same way as any other call.
        If lLocals.Success <> udtBoolean_extended.False_ Then uOp.Success = True _
        Else uOp.Success = False
    End Sub
#End Region

End Module
