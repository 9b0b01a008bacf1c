''' <summary>
''' Defines in-memory table layouts as parallel field name and type arrays, opens the local
''' database, runs table diagnostics, writes a shared preference timestamp, tests SQL date formats
''' and reads country settings. Routines talk through global records: a callee sets uOp.Event_ and
''' uOp.Success, the caller checks them together with uError.Number and uApp.Terminating, restores
''' uOp.Subr and then resets uOp.Success to False. Table layouts are built lazily, so callers check
''' a definition's Length for 0 and run its Memory_define_ routine before touching its arrays. Most
''' routines track progress in a local udtLocals record and map its three-state Success onto
''' uOp.Success at the end.
''' </summary>
Module Database_

    Public Const cDatabase_version As Date = #5/23/2021#

#Region "Instantiate"
    ''' <summary>
    ''' Instantiate uMemory
    ''' with values for all defined databases
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Database_instantiate_local()
        ' Per-call record carrying subroutine name, status, action and error count; Log_write
        ' receives it at the start and again at the end so both states are logged.
        Dim uLocals As udtLocals
        With uLocals
            .Subr = "Database instantiate local"
            .Status = "Initiation"
        End With 'uLocals
        Log_write(uLocals, 0, False)
        uOp.Subr = uLocals.Subr
        ' Adds one step to the shared progress total before any work starts.
        uApp.Progressbar_steps_total += 1

        With uLocals
            .Action = "Main start"
            '==========================================
            If gMemory.Database <> "" Then
                Database_instantiate(gMemory)
                ' Database_instantiate overwrites uOp.Subr, so the name is restored before the
                ' shared result is judged.
                uOp.Subr = .Subr
                ' A callee that left Event_ empty, reported failure, raised an error or saw
                ' termination start counts as a failure; GoTo L0 skips the remaining actions.
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    .Continue_ = False
                    .Error_count += 1
                    .Status = "Failed"
                    .Success = udtBoolean_extended.False_
                    GoTo L0
                Else
                    ' Cleared so a later check cannot read the True left by Database_instantiate
                    ' as its own result.
                    uOp.Success = False
                End If
                '-------------------------------------------------
            End If 'gMemory

            ' These three actions run back to back with no work between them, so after a
            ' successful open .Action ends as "Set database connection dependants".
            .Action = "Instantiate uncommon database(s)"
            '-------------------------------------------------

            .Action = "Check the connection of data sources"
            '-------------------------------------------------

            .Action = "Set database connection dependants"
            '-------------------------------------------------

L0:     End With 'uLocals
        ' Shared state is judged again here because the skipped-open path never checked it; an
        ' empty uOp.Event_ alone is enough to mark the call False_.
        If uOp.Event_ = "" Or uLocals.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Success = udtBoolean_extended.False_
        End If
        ' A status still at "Initiation", for example after an empty database name, is not a
        ' failure and becomes "Completion".
        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If
        ' This test runs after the Failed checks above. When uOp.Event_ is set, uError.Number is 0,
        ' the app is not terminating and no failure or error count was recorded, Success ends True_.
        If uOp.Event_ <> "" And uError.Number = 0 And uApp.Terminating = 0 _
                And uLocals.Error_count = 0 And uLocals.Status <> "Failed" And uLocals.Status <> "Cancelled" Then
            uLocals.Success = udtBoolean_extended.True_
        End If
        Log_write(uLocals, 0, False)
        frmMain.ToolStripProgressBar1_set(True)

        ' Reduces the three-state result to a Boolean: both Null and False_ give False.
        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub


#End Region 'Instantiate

#Region "uDef Tables"

    ''' <summary>
    ''' Fills uDef_Preference with 36 columns at indices 1 to 36; ReDim (Length) makes arrays 0 to
    ''' Length, so slot 0 stays unused.
    ''' </summary>
    Public Sub Memory_define_Preference()
        '------------------------------------

        uDef_Preference.Table = "Preference"

        '# Initiation
        '=======================================
        uOp.Subr = "Memory define " & uDef_Preference.Table
        '=======================================
        uDef_Preference.Test_field = "App_name"
        ' Must equal the highest field index below; a new field needs this raised, otherwise
        ' assigning Name_(37) raises an index error.
        uDef_Preference.Length = 36
        ' ReDim without Preserve drops earlier contents, so calling this again also clears any
        ' Value and Condition entries already filled.
        ReDim uDef_Preference.Name_(uDef_Preference.Length)
        ReDim uDef_Preference.Type_(uDef_Preference.Length)
        ReDim uDef_Preference.Value(uDef_Preference.Length)
        ReDim uDef_Preference.Condition_operator(uDef_Preference.Length)
        ReDim uDef_Preference.Condition_value(uDef_Preference.Length)

        '# Define fields
        '-----------------------------------
        uDef_Preference.Name_(1) = "Id"
        ' Index 1 holds the Id column, as in the other two definitions.
        uDef_Preference.Type_(1) = "Autoincrement"

        uDef_Preference.Name_(2) = "App_name"
        uDef_Preference.Type_(2) = "Text"

        uDef_Preference.Name_(3) = "App_build"
        uDef_Preference.Type_(3) = "Single"

        uDef_Preference.Name_(4) = "App_revision"
        uDef_Preference.Type_(4) = "Date"

        uDef_Preference.Name_(5) = "Branch"
        uDef_Preference.Type_(5) = "Text"

        uDef_Preference.Name_(6) = "Country"
        uDef_Preference.Type_(6) = "Text"

        uDef_Preference.Name_(7) = "Corporation"
        uDef_Preference.Type_(7) = "Text"

        uDef_Preference.Name_(8) = "Currency_"
        uDef_Preference.Type_(8) = "Text"

        uDef_Preference.Name_(9) = "Currency_format"
        uDef_Preference.Type_(9) = "Text"

        uDef_Preference.Name_(10) = "Currency_symbol"
        uDef_Preference.Type_(10) = "Text"

        uDef_Preference.Name_(11) = "Environment_dump_emailed"
        uDef_Preference.Type_(11) = "Bit"

        uDef_Preference.Name_(12) = "Environment_dump_completed_date"
        uDef_Preference.Type_(12) = "Date"

        uDef_Preference.Name_(13) = "First_run_completed_date"
        uDef_Preference.Type_(13) = "Date"

        uDef_Preference.Name_(14) = "First_run_wizard"
        uDef_Preference.Type_(14) = "Bit"

        uDef_Preference.Name_(15) = "First_run_wizard_step"
        uDef_Preference.Type_(15) = "Single"

        uDef_Preference.Name_(16) = "First_run_wizard_completed"
        uDef_Preference.Type_(16) = "Bit"

        uDef_Preference.Name_(17) = "Main_height"
        uDef_Preference.Type_(17) = "Single"

        uDef_Preference.Name_(18) = "Main_left"
        uDef_Preference.Type_(18) = "Single"

        uDef_Preference.Name_(19) = "Main_top"
        uDef_Preference.Type_(19) = "Single"

        uDef_Preference.Name_(20) = "Main_width"
        uDef_Preference.Type_(20) = "Single"

        uDef_Preference.Name_(21) = "Memory_check_completed_date"
        uDef_Preference.Type_(21) = "Date"

        uDef_Preference.Name_(22) = "Min_sys_tray"
        uDef_Preference.Type_(22) = "Bit"

        uDef_Preference.Name_(23) = "Reg_email"
        uDef_Preference.Type_(23) = "Text"

        uDef_Preference.Name_(24) = "Reg_30_day_trial"
        uDef_Preference.Type_(24) = "Bit"

        uDef_Preference.Name_(25) = "Reg_30_day_trial_from_date"
        uDef_Preference.Type_(25) = "Date"

        uDef_Preference.Name_(26) = "Reg_30_day_trial_20_days_notified"
        uDef_Preference.Type_(26) = "Bit"

        uDef_Preference.Name_(27) = "Reg_code"
        uDef_Preference.Type_(27) = "Text"

        uDef_Preference.Name_(28) = "Reg_code_sent"
        uDef_Preference.Type_(28) = "Bit"

        uDef_Preference.Name_(29) = "Registered"
        uDef_Preference.Type_(29) = "Bit"

        uDef_Preference.Name_(30) = "Speech"
        uDef_Preference.Type_(30) = "Single"

        uDef_Preference.Name_(31) = "Start_home_tab"
        uDef_Preference.Type_(31) = "Single"

        uDef_Preference.Name_(32) = "Start_maximised"
        uDef_Preference.Type_(32) = "Bit"

        uDef_Preference.Name_(33) = "Tab_last"
        uDef_Preference.Type_(33) = "Text"

        uDef_Preference.Name_(34) = "Theme"
        uDef_Preference.Type_(34) = "Single"

        uDef_Preference.Name_(35) = "User_first_name"
        uDef_Preference.Type_(35) = "Text"

        ' Updated is the last field and sits at index 36, the value held in Length.
        uDef_Preference.Name_(36) = "Updated"
        uDef_Preference.Type_(36) = "Date"

        '!! Add new fields above
        '==========================================
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Builds the International layout read by Country_detect_from_uMemory_ProgFiles_2 and checked
    ''' by the diagnostic; nine columns at indices 1 to 9.
    ''' </summary>
    Public Sub Memory_define_International()
        '------------------------------------------

        uDef_International.Table = "International"

        '# Initiation
        '=======================================
        uOp.Subr = "Memory define " & uDef_International.Table
        '=======================================
        uDef_International.Test_field = "Country_name"
        ' Must match the nine field indices defined below.
        uDef_International.Length = 9
        ReDim uDef_International.Name_(uDef_International.Length)
        ReDim uDef_International.Type_(uDef_International.Length)
        ReDim uDef_International.Value(uDef_International.Length)
        ReDim uDef_International.Condition_operator(uDef_International.Length)
        ReDim uDef_International.Condition_value(uDef_International.Length)

        '# Define fields
        '-----------------------------------
        uDef_International.Name_(1) = "Id"
        uDef_International.Type_(1) = "Autoincrement"

        uDef_International.Name_(2) = "Two_letter"
        uDef_International.Type_(2) = "Text"

        uDef_International.Name_(3) = "Country_name"
        uDef_International.Type_(3) = "Text"

        ' Country_detect_from_uMemory_ProgFiles_2 reads both this column and Currency_ISO_code
        ' into the same output, so a non-null Currency_ISO_code wins.
        uDef_International.Name_(4) = "Currency"
        uDef_International.Type_(4) = "Text"

        uDef_International.Name_(5) = "Currency_format"
        uDef_International.Type_(5) = "Text"

        uDef_International.Name_(6) = "Currency_symbol"
        uDef_International.Type_(6) = "Text"

        uDef_International.Name_(7) = "Currency_ISO_code"
        uDef_International.Type_(7) = "Text"

        uDef_International.Name_(8) = "Telephone_code"
        uDef_International.Type_(8) = "Text"

        uDef_International.Name_(9) = "Note"
        uDef_International.Type_(9) = "Text"

        '!! Add new fields above
        '==========================================
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Builds the four-column Preference_common layout; Preferences_common_write fills indices 2
    ''' and 3 with today's date and the time of day.
    ''' </summary>
    Public Sub Memory_define_Preference_common()
        '------------------------------------------

        uDef_Preference_common.Table = "Preference_common"

        '# Initiation
        '=======================================
        uOp.Subr = "Memory define " & uDef_Preference_common.Table
        '=======================================
        uDef_Preference_common.Test_field = "Test_field"
        ' Matches the four field indices below; Preferences_common_write re-sizes Value from this
        ' number.
        uDef_Preference_common.Length = 4
        ReDim uDef_Preference_common.Name_(uDef_Preference_common.Length)
        ReDim uDef_Preference_common.Type_(uDef_Preference_common.Length)
        ReDim uDef_Preference_common.Value(uDef_Preference_common.Length)
        ReDim uDef_Preference_common.Condition_operator(uDef_Preference_common.Length)
        ReDim uDef_Preference_common.Condition_value(uDef_Preference_common.Length)

        '# Define fields
        '-----------------------------------
        uDef_Preference_common.Name_(1) = "Id"
        uDef_Preference_common.Type_(1) = "Autoincrement"

        uDef_Preference_common.Name_(2) = "Kernel_distribute_date"
        uDef_Preference_common.Type_(2) = "Date"

        ' Receives the trimmed TimeOfDay string set in Preferences_common_write.
        uDef_Preference_common.Name_(3) = "Kernel_distribute_time"
        uDef_Preference_common.Type_(3) = "Time"

        uDef_Preference_common.Name_(4) = "Test_field"
        uDef_Preference_common.Type_(4) = "Text"

        '!! Add new fields above
        '==========================================
        uOp.Subr = ""

    End Sub
#End Region 'uDef Tables

#Region "Diagnostic"
    ''' <summary>
    ''' Checks the International and Preference_common tables, named by tDb.Upgrade_table, where
    ''' "All" checks both in that order; the checks run only on the development machine and only
    ''' when tDb is the ProgFiles database.
    ''' </summary>
    Public Sub Database_diagnostic_local(ByRef tDb As udtDatabase_oledb)
        '-----------------------------------------------------------------
        Dim uLocals As udtLocals
        uLocals.Status = "Initiation"
        ' Exits before any logging or uOp update, so uOp.Success keeps whatever the caller left in
        ' it.
        If tDb.Upgrade_table = "" Then
            Exit Sub
        End If
        With uLocals
            .Subr = "Database diagnostic local"
            ' With Continue_ True a failed table check does not jump to L0, so under "All" the
            ' second table is still checked after the first fails.
            .Continue_ = True
            Dim Subr_diagnostic As Boolean = False
            '----------------------------------------------------------------

            .Status = ""
            .Action = "Test if actions needed"
            ' On any other machine neither table is checked; the tail then reports completion when
            ' uOp.Event_ is set, and sets uOp.Success True because Status stays "".
            If uMachine.Name = uMachine.Development_machine_name Then
                If tDb.Database = uMemory_ProgFiles.Database Then
                    If tDb.Upgrade_table = "International" Or tDb.Upgrade_table = "All" Then
                        tDb.Table_name = "International"
                        .Action = "Checking table " & tDb.Table_name
                        frmMain.txtDiagnostic_result_append(.Action & "...")
                        ' Lazy definition: the layout is built only once its Length is still 0.
                        If uDef_International.Length = 0 Then
                            Memory_define_International()
                        End If
                        ' The checker receives tDb with Table_name already switched to this table.
                        Database_diagnostic_level_05_part_01(tDb, uDef_International)
                        uOp.Subr = .Subr
                        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                            Stop
                            .Error_count += 1
                            .Status = "Failed"
                            .Success = udtBoolean_extended.False_
                            If .Continue_ = False Then GoTo L0
                        End If
                        ' Reset so the next table's check starts from False.
                        uOp.Success = False
                    End If 'International

                    If tDb.Upgrade_table = "Preference_common" Or tDb.Upgrade_table = "All" Then
                        tDb.Table_name = "Preference_common"
                        .Action = "Checking table " & tDb.Table_name
                        frmMain.txtDiagnostic_result_append(.Action & "...")
                        ' Same lazy definition rule as for International.
                        If uDef_Preference_common.Length = 0 Then
                            Memory_define_Preference_common()
                        End If
                        Database_diagnostic_level_05_part_01(tDb, uDef_Preference_common)
                        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                            Stop
                            .Error_count += 1
                            .Status = "Failed"
                            .Success = udtBoolean_extended.False_
                            If .Continue_ = False Then GoTo L0
                        End If
                        uOp.Success = False
                    End If 'Preference_common
                Else
                    ' A database other than ProgFiles needs no table checks and counts as success.
                    .Success = udtBoolean_extended.True_
                End If
            End If
L0:         '--------------------------------------------
            ' In VB And binds tighter than Or, so this reads as (Continue_ False And a failure) Or
            ' unfinished steps Or empty Event_. Steps_completed and Steps_to_complete are never
            ' set here, so that term alone stays False.
            If .Continue_ = False And (.Error_count <> 0 Or .Status = "Cancelled" Or .Status = "Failed" _
                    Or .Success = udtBoolean_extended.False_) _
                    Or .Steps_completed < .Steps_to_complete _
                    Or uOp.Event_ = "" Then
                Stop
                .Success = udtBoolean_extended.False_
                uError.Count += 1
                ' Once either the local or the global error count reaches
                ' udtError.Infinite_loop_limit, Infinite_loop is called with this record.
                If .Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                    Infinite_loop(uLocals)
                End If
                frmMain.txtDiagnostic_result_append(.Subr & " check cancelled." & vbNewLine)
            Else
                frmMain.txtDiagnostic_result_append(.Subr & " check completion." & vbNewLine)
            End If
            ' uOp.Success follows Status alone: only "Failed" gives False, even when the line
            ' above reported the check as cancelled.
            If .Status <> "Failed" Then
                uOp.Success = True
            Else
                uOp.Success = False
                Stop
            End If

        End With 'uLocals

    End Sub
#End Region 'Diagnostic

#Region "Misc"

    ''' <summary>
    ''' Tries up to three WHERE forms comparing the Log table's Date column with today, stopping at
    ''' the first one Database_general reports as successful.
    ''' </summary>
    Public Sub Test_sql_date_format()
        '--------------------------------------------------------------------
        Dim uLocals As udtLocals
        Stop
        uOp.Subr = "Test sql date format"
        uOp.Success = False

        uMemory.Table_name = uTables.Log

        uMemory.Cmd_str = "SELECT [Date] FROM " & _
                uMemory.Table_name & " WHERE [Date]=#" & Today & "#"
        uOp.Success = False
        ' Today is joined into a # date literal through its string form, then passed to Format
        ' with the machine's detected date format.
        uMemory.Cmd_str = "SELECT [Date] FROM " & _
                uMemory.Table_name & " WHERE [Date]=Format(#" & Today & "#, """ & uMachine.Date_format & """)"
        Database_general(uMemory)
        If uOp.Success = False Then
            uOp.Success = False
            ' Second attempt uses the fixed pattern "yyyy.mm.dd" in place of the machine format.
            uMemory.Cmd_str = "SELECT [Date] FROM " & _
                    uMemory.Table_name & " WHERE [Date]=Format(#" & Today & "#, ""yyyy.mm.dd"")"
            Database_general(uMemory)
            If uOp.Success = False Then
                uOp.Success = False
                ' Third attempt repeats the machine-format query with DateValue(Today).
                uMemory.Cmd_str = "SELECT [Date] FROM " & _
                        uMemory.Table_name & " WHERE [Date]=Format(#" & DateValue(Today) & "#, """ & uMachine.Date_format & """)"
                Database_general(uMemory)
            End If
        End If
        If uOp.Success Then
            Dim Date_format_before As String = uMachine.Date_format
            ' Re-detection may change uMachine.Date_format. The test reruns only when the new
            ' format is non-empty and differs, so it stops once detection returns the same value.
            ' Example: "dd/mm/yyyy" detected as "mm/dd/yyyy" gives one rerun, which stops if
            ' detection then repeats "mm/dd/yyyy".
            Date_detect_system_format(True)
            If uMachine.Date_format <> "" And uMachine.Date_format <> Date_format_before Then
                Test_sql_date_format()
            End If
        Else
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        End If

        uOp.Subr = ""

    End Sub

#End Region 'Misc

#Region "Preferences"
    ''' <summary>
    ''' On the development machine the registered flag is forced True; the search keyword joins the
    ''' app short name with a fixed suffix, so a short name "Abc" gives "Abc_bank_account_last".
    ''' </summary>
    Public Sub Preferences_load_local(ByRef tDb As udtDatabase_oledb)
        Dim uLocals As udtLocals
        Dim uSearch As udtSearch
        '-------------------------------------------

        uLocals.Subr = "Preferences load local"

        If uMachine.Development_machine Then
            uReg.Registered = True
        End If
        uLocals.Action = "Shared partial begin"

        uLocals.Action = "Shared partial end"
        ' Bank account last
        '---------------------------
        uSearch.Keyword = uApp.Short_name & "_bank_account_last"

        uOp.Subr = ""
    End Sub 'Preferences_load_local

    ''' <summary>
    ''' Sets uOp.Subr for the duration and clears it again; tCmd_str is left as given.
    ''' </summary>
    Public Sub Preferences_write_local(ByRef tCmd_str As String)
        '-----------------------------

        uOp.Subr = "Preferences write local"

        uOp.Subr = ""

    End Sub 'Preferences_write_local

    ''' <summary>
    ''' Writes today's date and time into Preference_common over the ProgFiles connection through
    ''' Sql_builder_update, and reports the result through uOp.Success.
    ''' </summary>
    Public Sub Preferences_common_write()
        '---------------------------------------
        Dim uLocals As udtLocals
        '-------------------------------------------
        With uLocals
            .Subr = "Preferences common write"
            uOp.Subr = .Subr
            ' With no connection the database is opened but this call still ends as failed; the
            ' write only happens on a later call, once Conn is set.
            If uMemory_ProgFiles.Conn Is Nothing Then
                .Action = "Database instantiate"
                Database_instantiate(uMemory_ProgFiles)
                uOp.Subr = .Subr
                Stop
                .Error_count += 1
                .Status = "Failed"
                .Success = udtBoolean_extended.False_
            Else

                ' Cleared so the later test reads only the result of Sql_builder_update.
                uOp.Success = False

                .Action = "Set uMemory_ProgFiles"
                uMemory_ProgFiles.Table_name = "Preference_common"
                If uDef_Preference_common.Length = 0 Then
                    Memory_define_Preference_common()
                End If
                uOp.Subr = .Subr

                ' Re-sizing clears all values, so only Value(2) and Value(3) carry data; Id and
                ' Test_field stay Nothing.
                ReDim uDef_Preference_common.Value(uDef_Preference_common.Length)
                uDef_Preference_common.Value(2) = Today
                ' Trim turns the time of day into a string before it is stored.
                uDef_Preference_common.Value(3) = Trim(TimeOfDay)

                Sql_builder_update(uMemory_ProgFiles, uDef_Preference_common, "", "", "")
                uOp.Subr = .Subr
                If uOp.Success = False Then

                    Stop
                    .Error_count += 1
                    .Status = "Failed"
                    .Success = udtBoolean_extended.False_

                Else

                    .Success = udtBoolean_extended.True_
                    ' Partial state on the ProgFiles record is cleared only after a successful
                    ' update.
                    Database_clear_partial(uMemory_ProgFiles, False)
                    uOp.Subr = .Subr

                End If 'uOp.Success

            End If

            ' Shared error or termination state overrides a local success.
            If uOp.Event_ = "" Or .Error_count <> 0 _
                   Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                .Success = udtBoolean_extended.False_
            End If

        End With 'uLocals

        uOp.Subr = ""

        ' Maps the three-state result to uOp.Success, with Null counted as False.
        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

#End Region 'Preferences

#Region "Insert"
    ''' <summary>
    ''' Logs start and end and reports to the diagnostic box; the outcome depends only on the shared
    ''' uOp, uError and uApp state, because Success is set True_ before the tail checks. tChanged is
    ''' never assigned.
    ''' </summary>
    Public Sub Insert_sample_data(ByRef tChanged As Boolean)
        '----------------------------------------------------------------
        Dim uLocals As udtLocals
        '----------------------------------------------------------
        With uLocals
            .Subr = "Insert sample data"
            .Status = "Initiation"
            Log_write(uLocals, 0, False)
            uOp.Subr = uLocals.Subr
            uApp.Progressbar_steps_total += 1

            ' Null marks "not decided yet" until the True_ set below.
            .Success = udtBoolean_extended.Null
            .Status = ""

            .Action = "Insert sample data"
            frmMain.txtDiagnostic_result_append(.Subr & ": " & LCase(.Action) & ". ")

            .Action = "Sql build insert"
            '=====================================================
            .Success = udtBoolean_extended.True_

            '-------------------------------------------------------
            If .Status = "Cancelled" Or .Status = "Failed" Then
                .Status = "Failed"
                .Success = udtBoolean_extended.False_
            Else
                .Status = "Completion"
            End If
            ' Any shared failure, such as an empty uOp.Event_ or a nonzero uError.Number, turns
            ' the local True_ into False_.
            If .Error_count > 0 Or .Status = "Cancelled" _
                    Or .Status = "Failed" Or .Success = udtBoolean_extended.False_ _
                    Or uOp.Event_ = "" _
                    Or uError.Number <> 0 Or uApp.Terminating > 0 Then

                .Success = udtBoolean_extended.False_
                frmMain.txtDiagnostic_result_append(.Subr & " check failed.")
            Else
                .Success = udtBoolean_extended.True_
                frmMain.txtDiagnostic_result_append(.Subr & " check completion." & vbNewLine)
            End If
            Log_write(uLocals, 0, False)
            ' Reads uOp.Success before the reset below; setting Status to "Failed" here does not
            ' change the Success already decided.
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                .Status = "Failed"
            End If
            ' Cleared first, then rebuilt from the local result.
            uOp.Success = False
            uOp.Subr = ""

            If .Success = udtBoolean_extended.True_ Then
                uOp.Success = True
            Else
                uOp.Success = False
            End If

        End With 'uLocals
    End Sub

#End Region 'Insert

#Region "Country"
    ''' <summary>
    ''' Looks up one International row by two-letter code or by country name, using a separate
    ''' connection record on the ProgFiles database, and returns its columns through the ByRef
    ''' arguments. A runtime error leads to a handler that closes the connection, runs diagnostics
    ''' and calls Country_detect_from_uMemory_ProgFiles with the same arguments.
    ''' </summary>
    Public Sub Country_detect_from_uMemory_ProgFiles_2(ByRef tCountry As String, ByRef tName_two_letter As String, ByRef tISOCurrencySymbol As String, ByRef tCurrency_format As String, ByRef tCurrencySymbol As String, ByRef tTelephone_code As String, ByRef tNote As String)
        '---------------------------------------------------------------------------

        Stop
        Dim uMemory As udtDatabase_oledb
        Dim uLocals As udtLocals
        Stop
        ' A separate udtDatabase_oledb record, so this query and its dataset do not use
        ' uMemory_ProgFiles' own fields.
        uMemory = New udtDatabase_oledb

        Dim uSearch As udtSearch
        '------------------------------------------
        With uLocals
            .Subr = "Country detect from uMemory_ProgFiles"
            .Action = "Initiation"
            uOp.Subr = .Subr
            ' From here any runtime error jumps to L0, where Err is read and handled.
            On Error GoTo L0
            ' Outputs start empty so fields the row lacks, or a failed lookup, come back as "";
            ' tCountry keeps its input value.
            tCurrency_format = ""
            tCurrencySymbol = ""
            tISOCurrencySymbol = ""
            tName_two_letter = ""
            tTelephone_code = ""
            tNote = ""

            ' Create temporary connection
            '----------------------------------
            uMemory.Database = uMemory_ProgFiles.Database
            Database_instantiate(uMemory)
            uOp.Subr = "Database instantiate local"
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                .Error_count += 1
                .Status = "Failed"
                .Success = udtBoolean_extended.False_
            Else
                uOp.Success = False
                .Action = "Detect values stored in uMemory_ProgFiles"

                ' Select
                '----------------------------------
                .Action = "Sql build select"
                uMemory.Table_name = "International"
                uMemory.Cmd_str = "SELECT * FROM " & uMemory.Table_name & " WHERE "
                ' A two-character input matches Two_letter, anything else matches Country_name.
                ' Quotes are doubled, so Cote d'Ivoire becomes Country_name='Cote d''Ivoire'.
                If Len(tCountry) = 2 Then
                    uMemory.Cmd_str = uMemory.Cmd_str & "Two_letter='" & Replace(tCountry, "'", "''") & "'"
                Else
                    uMemory.Cmd_str = uMemory.Cmd_str & "Country_name='" & Replace(tCountry, "'", "''") & "'"
                End If
                Database_general(uMemory)
                uOp.Subr = .Subr
                ' With no matching row the settings are scraped, but the query is not rerun; the
                ' reads below still use this same dataset.
                If uMemory.Rows_affected = 0 Then
                    Web_common.Country_settings_scrape()
                    uOp.Subr = .Subr
                End If

                .Action = "Dataset read"
                uSearch.Keyword = "Two_letter"
                ' Each column is copied only when it is not DBNull, so null columns leave the
                ' empty string set above.
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tName_two_letter = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Country_name"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tCountry = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Currency"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    ' Overwritten at the Currency_ISO_code step when that column is not null.
                    tISOCurrencySymbol = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Currency_format"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tCurrency_format = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Currency_symbol"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tCurrencySymbol = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Currency_ISO_code"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tISOCurrencySymbol = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Telephone_code"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tTelephone_code = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                uSearch.Keyword = "Note"
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then
                    tNote = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)
                End If

                ' Clears the temporary record's partial state once all columns are read.
                Database_clear_partial(uMemory, False)

            End If 'uOp.Success

            If uOp.Event_ = "" Or .Error_count <> 0 Or uError.Number <> 0 _
                                Or uApp.Terminating > 0 Then
                Stop
                .Success = udtBoolean_extended.False_
            End If
L0:
            ' Err values are captured before later calls can reset them.
            .Error_number = Err.Number
            .Error_description = Err.Description
            .Error_source = Err.Source
            If Err.Number <> 0 Then
                Stop
                .Error_count += 1
                .Success = udtBoolean_extended.False_
                uError.Count += 1
                If .Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                    Infinite_loop(uLocals)
                End If

                If uApp.Terminating = 0 Then
                    Select Case .Error_number
                        Case 0 'No error
                        Case Else
                            Database_error_handler(uLocals, uMemory)
                            ' Recovery runs only when an action was in progress or an upgrade
                            ' table is named on the record.
                            If .Action <> "" Or uMemory.Upgrade_table <> "" Then

                                ' The connection is closed before the diagnostic runs on this
                                ' record.
                                If uMemory.Conn.State = ConnectionState.Open Then
                                    uMemory.Conn.Close()
                                End If
                                Database_diagnostic_00(uMemory)
                                ' Marks the retry's caller; cleared below when uOp.Subr still
                                ' matches.
                                uOp.Called_from = uOp.Subr
                                ' The ByRef outputs are passed through, so whatever that routine
                                ' finds reaches this routine's caller.
                                Country_detect_from_uMemory_ProgFiles(tCountry, tName_two_letter, tISOCurrencySymbol, tCurrency_format, tCurrencySymbol, tTelephone_code, tNote)
                            End If 'uMemory
                    End Select
                End If
            End If 'Err.Number
            If uOp.Called_from = uOp.Subr Then
                uOp.Called_from = ""
            End If

        End With 'uLocals
        uOp.Subr = ""
    End Sub

#End Region 'Country detect from uMemory_ProgFiles

End Module 'Database_
