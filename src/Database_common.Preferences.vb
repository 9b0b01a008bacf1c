' Loads and saves this application's row of the Preference table in the memory database through
' OLE DB, copying its columns into and out of the shared uApp, uActive, uUser and uReg records.
' Preferences_load selects the row, inserting a first row when there is none and deleting a
' duplicate through Preferences_duplicate_fix, then reads the latest environment-dump date and
' sets uApp.Preferences_loaded, which Preferences_write requires before it saves anything.
' Preferences_write rebuilds a full UPDATE from memory and Preferences_write_one sets a single
' column; both do nothing unless uUser.Preferences_changed is set. Every routine reports its
' outcome in uOp.Success, and callers restore uOp.Subr after each call because callees overwrite
' it.
Imports System.IO


Partial Module Database_common

    ''' <summary>
    ''' Reads the newest non-null Environment_dump_completed_date from every Preference row,
    ''' whatever its App_name, into uApp; with no such row uApp keeps its value. tDb must already
    ''' hold a connection string, and its Table_name, Cmd_str, Data_adapter, Dataset and
    ''' Rows_affected are overwritten, so the caller's dataset is replaced. There is no error
    ''' handler here, so a failed fill is raised into the caller's handler.
    ''' </summary>
    Public Sub Preferences_load_environment_dump_completed_date(ByRef tDb As udtDatabase_oledb)

        Dim uLoc As New udtLocals : uLoc.Subr = "Preferences load environment_dump completed date"
        Dim uSearch As New udtSearch

        ' Reset first so that a fill which throws leaves -1 and False, not the values of the
        ' caller's earlier query.
        tDb.Rows_affected = -1
        tDb.Success = False

        tDb.Table_name = "Preference"
        ' TOP 1 with the descending order picks the latest date, and the IS NOT NULL filter keeps
        ' rows without a date out of the ranking.
        tDb.Cmd_str = "SELECT TOP 1 Environment_dump_completed_date FROM " & tDb.Table_name & vbCrLf
        tDb.Cmd_str &= "WHERE Environment_dump_completed_date IS NOT NULL" & vbCrLf
        tDb.Cmd_str &= "ORDER BY Environment_dump_completed_date DESC" & vbCrLf
        Kernel_common.Sql_write(tDb.Cmd_str)

        tDb.Data_adapter = New OleDb.OleDbDataAdapter(tDb.Cmd_str, tDb.Conn_str)
        tDb.Dataset = New DataSet

        ' Success is set only once Fill has returned; an exception skips the assignment.
        uLoc.Action = "Dataset fill" : tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name) : tDb.Success = True

        uLoc.Action = "Dataset read"
        tDb.Rows_affected = tDb.Dataset.Tables(tDb.Table_name).Rows.Count

        ' Zero rows, as when no dump has ever been recorded, leave the date that Preferences_load
        ' read from the app's own row.
        If tDb.Success And tDb.Rows_affected > 0 Then
            uSearch.Keyword = "Environment_dump_completed_date"
            If Not IsDBNull(tDb.Dataset.Tables(tDb.Table_name).Rows(0).Item(uSearch.Keyword)) Then uApp.Environment_dump_completed_date = tDb.Dataset.Tables(tDb.Table_name).Rows(0).Item(uSearch.Keyword)
        End If

        ' Preferences_load checks this flag straight after the call.
        uOp.Success = True

    End Sub

#Region "Preferences load"

    ''' <summary>
    ''' Reads this app's Preference row (App_name = uApp.Name_for_preferences) into uApp, uActive,
    ''' uUser and uReg, with the field to column mapping of Preferences_write, plus
    ''' Reg_30_day_trial_from_date, which the trial check needs. A null column leaves the value in
    ''' memory as it is. A stored App_build or App_revision later than this build's opens the
    ''' Critical "This is not the latest version of" dialogue, whose OK ends the run (frmMain.Dialogue_answers_help.vb).
    ''' With no row, the first one is inserted through Preference_insert_first and read back. With
    ''' more than one, the first is read and Preferences_duplicate_fix removes the last. Then
    ''' Preferences_load_local and Preferences_load_environment_dump_completed_date run, and
    ''' uApp.Preferences_loaded lets Preferences_write save from then on.
    ''' tX False, the start-up call, loads them once. The outcome is in uOp.Success.
    ''' </summary>
    Public Sub Preferences_load(ByVal tX As Boolean)

        Dim uDb As New udtDatabase_oledb
        Dim uLoc As New udtLocals : uLoc.Subr = "Preferences load"
        Dim uSearch As New udtSearch
        Dim tRow As DataRow
        Dim tInserted As Boolean

        ' When no event is active this sub names one, so the later uOp.Event_ = "" checks do not
        ' mark it failed.
        If uOp.Event_ = "" Then uOp.Event_ = uLoc.Subr
        uOp.Subr = uLoc.Subr : uLoc.Status = "Initiation" : Kernel_common.Log_write(uLoc, 0) : uOp.Subr = uLoc.Subr
        uLoc.Status = ""

        ' tX True forces a reload; with tX False and the preferences already loaded, the sub logs
        ' "Already loaded" and exits with success.
        If uApp.Preferences_loaded And Not tX Then uLoc.Action = "Already loaded" : GoTo Exit_sub

        On Error GoTo Error_handler

        uLoc.Action = "Point to memory"
        ' uDb must come back pointed at the memory database, because its Conn_str feeds the
        ' adapter below; a False return ends the load as Failed.
        If Not (tDb_point_to_uMemory_fn(uDb)) Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
        uOp.Subr = uLoc.Subr
        ' Cleared so that later checks see only what the callees themselves report.
        uOp.Success = False

' Re-entered after the first row is inserted and after the level 05 repair, so every path reads
' the row through the same select.
Select_row:
        uLoc.Action = "Sql build select"
        uDb.Table_name = "Preference"
        ' ORDER BY Id makes Rows(0) the lowest Id, which is the row read and kept, while
        ' Preferences_duplicate_fix deletes the highest Id.
        uDb.Cmd_str = "SELECT * FROM " & uDb.Table_name & " WHERE App_name=? ORDER BY Id"
        Kernel_common.Sql_write(uDb.Cmd_str)

        ' OLE DB binds the ? placeholder by position.
        uDb.Data_adapter = New OleDb.OleDbDataAdapter(uDb.Cmd_str, uDb.Conn_str)
        ' A Nothing name is sent as an empty string, so the parameter always carries a value.
        uDb.Data_adapter.SelectCommand.Parameters.AddWithValue("@App_name", If(uApp.Name_for_preferences, ""))
        uDb.Dataset = New DataSet

        uLoc.Action = "Dataset fill" : uDb.Data_adapter.Fill(uDb.Dataset, uDb.Table_name)

        uLoc.Action = "Dataset read"
        uDb.Rows_affected = uDb.Dataset.Tables(uDb.Table_name).Rows.Count

        If uDb.Rows_affected = 0 Then

            ' tInserted stops an endless insert and select loop: an empty result after the insert
            ' fails the load.
            If tInserted Then Stop : uLoc.Action = "The first row was not inserted" : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub

            ' A new memory. The first row holds only App_name and App_revision, so
            ' First_run_completed_date stays #1/1/1904# and the caller runs First_run.
            uLoc.Action = "Call Preference insert first"
            Preference_insert_first(uDb)
            uOp.Subr = uLoc.Subr
            ' The insert reports back through uOp; a cleared event or a termination in progress
            ' ends the load as Failed.
            If uOp.Event_ = "" Or uApp.Terminating > 0 Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
            uOp.Success = False
            tInserted = True
            GoTo Select_row

        End If

        tRow = uDb.Dataset.Tables(uDb.Table_name).Rows(0)

        uLoc.Action = "Check version"
        ' AndAlso keeps a DBNull from reaching the comparison. For example, a stored App_build of
        ' 120 with this build at 118 opens the dialogue. The exit leaves uApp.Preferences_loaded
        ' False, so Preferences_write will not save over the newer row.
        If (Not IsDBNull(tRow.Item("App_build")) AndAlso tRow.Item("App_build") > uApp.App_build_number) Or (Not IsDBNull(tRow.Item("App_revision")) AndAlso tRow.Item("App_revision") > uApp.App_revision_date) Then
            uLoc.Msg = "This is not the latest version of " & uApp.App_name & ". Please install the latest version. " & uApp.App_name & " will now close."
            Msgbox_LIS_top(uLoc.Msg, udtAlert_types.Critical, udtDialogue_types.Okay_only, uLoc.Subr)
            uOp.Subr = uLoc.Subr
            GoTo Exit_sub
        End If

        uLoc.Action = "Dataset read"
        ' Each column is copied only when not null, so a null keeps the value already in memory;
        ' the column names must match those Preferences_write builds.
        uSearch.Keyword = "Environment_dump_emailed" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uApp.Environment_dump_emailed = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Environment_dump_completed_date" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uApp.Environment_dump_completed_date = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "First_run_completed_date" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uApp.First_run_completed_date = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Memory_check_completed_date" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uApp.Memory_check_completed_date = tRow.Item(uSearch.Keyword)

        uSearch.Keyword = "Country" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Country = tRow.Item(uSearch.Keyword)
        ' The Currency_ column, with its trailing underscore, holds uActive.Currency_tla.
        uSearch.Keyword = "Currency_" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Currency_tla = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Currency_format" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Currency_format = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Currency_symbol" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Currency_symbol = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Corporation" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Corporation_name = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Branch" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uActive.Branch_name = tRow.Item(uSearch.Keyword)

        uSearch.Keyword = "First_run_wizard" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.First_run_wizard = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "First_run_wizard_step" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.First_run_wizard_step = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "First_run_wizard_completed" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.First_run_wizard_completed = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Main_top" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Main_top = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Main_left" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Main_left = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Main_height" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Main_height = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Main_width" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Main_width = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Min_sys_tray" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Min_sys_tray = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Start_maximised" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Start_maximised = tRow.Item(uSearch.Keyword)
        ' Start_home_tab and Theme go through CInt; the other columns rely on the implicit
        ' conversion to the field's type.
        uSearch.Keyword = "Start_home_tab" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Start_home_tab = CInt(tRow.Item(uSearch.Keyword))
        uSearch.Keyword = "Tab_last" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Tab_last = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Theme" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.Theme = CInt(tRow.Item(uSearch.Keyword))
        uSearch.Keyword = "User_first_name" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uUser.First_name = tRow.Item(uSearch.Keyword)

        uSearch.Keyword = "Reg_30_day_trial" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Trial_30_day = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Reg_30_day_trial_from_date" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Trial_30_day_from_date = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Reg_30_day_trial_20_days_notified" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Trial_30_day_20_days_notified = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Reg_code" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Code = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Reg_code_sent" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Code_sent = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Reg_email" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Email_address = tRow.Item(uSearch.Keyword)
        uSearch.Keyword = "Registered" : If Not IsDBNull(tRow.Item(uSearch.Keyword)) Then uReg.Registered = tRow.Item(uSearch.Keyword)

        ' Runs after the fields are read, so memory holds the lowest-Id row; uDb still holds every
        ' selected row, which the fix scans for the highest Id.
        If uDb.Rows_affected > 1 Then
            uLoc.Action = "Call Preferences duplicate fix"
            Preferences_duplicate_fix(uDb)
            uOp.Subr = uLoc.Subr
            ' Cleared after each callee so that its outcome does not leak into the next check.
            uOp.Success = False
        End If

        uLoc.Action = "Call Preferences load local"
        Preferences_load_local(uDb)
        uOp.Subr = uLoc.Subr

        uLoc.Action = "Call Preferences load environment dump completed date"
        Preferences_load_environment_dump_completed_date(uDb)
        uOp.Subr = uLoc.Subr
        ' Only the environment-dump call's uOp.Success is checked before the load is marked
        ' complete.
        If uOp.Event_ = "" Or Not uOp.Success Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
        uOp.Success = False

        ' Reached only on the full path, which opens Preferences_write to later saves.
        uApp.Preferences_loaded = True
        GoTo Exit_sub

Error_handler:
        uLoc.Error_number = Err.Number : uLoc.Error_description = Err.Description : uLoc.Error_source = Err.Source

        If Err.Number Then
            Stop : uLoc.Error_count += 1 : uLoc.Success = udtBoolean_extended.False_ : uError.Count += 1
            ' Infinite_loop is called once this sub's count, or the global count, reaches
            ' udtError.Infinite_loop_limit.
            If uLoc.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLoc)
            ' During termination errors are counted but neither retried nor shown.
            If uApp.Terminating = 0 Then
                Select Case uLoc.Action
                    Case "Dataset fill"
                        ' "Retry" from Database_error_handler runs the fill again, up to three
                        ' times. A missing table or column is made by the level 05 diagnostic,
                        ' once, and the row is then selected again: the repair's own queries
                        ' leave the adapter made for the fill at Nothing. uDb.Attempt counts the
                        ' tries.
                        Database_error_handler(uLoc, uDb)
                        uOp.Subr = uLoc.Subr
                        ' Resume reruns the Fill statement itself; Error_count is lowered so that
                        ' a retry which succeeds does not leave the load marked failed. Attempt
                        ' goes 0 to 1, 1 to 2 and 2 to 3, and a failure at 3 falls through to the
                        ' display.
                        If uLoc.Action = "Retry" And uDb.Attempt < 3 Then uDb.Attempt += 1 : uLoc.Action = "Dataset fill" : uLoc.Error_count -= 1 : Resume
                        ' Attempt = 0 means the repair is tried only if no retry has yet been
                        ' used.
                        If (uLoc.Action = "Create" Or uLoc.Action = "Upgrade") And uDb.Attempt = 0 Then
                            uDb.Attempt += 1
                            Database_diagnostic_level_05(uDb)
                            uOp.Subr = uLoc.Subr
                            ' uOp.Success is cleared so the diagnostic's result is not read as the
                            ' load's.
                            If uOp.Success Then uLoc.Action = "Dataset fill" : uLoc.Error_count -= 1 : uOp.Success = False : Resume Select_row
                        End If
                        ' Unhandled fill errors are shown with the failing SQL in uError.Extra.
                        uError.Extra = uDb.Cmd_str : Stop : Error_display(uLoc)
                    Case Else
                        uError.Extra = uDb.Cmd_str : Stop : Error_display(uLoc)
                End Select
            End If
        End If
        ' Resume Exit_sub clears the error state before the status is computed.
        Resume Exit_sub

Exit_sub:
        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then uLoc.Success = udtBoolean_extended.False_ Else uLoc.Status = "Completion"
        If uLoc.Action = "" And uLoc.Status <> "Cancelled" And uLoc.Status <> "Failed" Then uLoc.Action = uLoc.Status
        If uLoc.Error_count > 0 Or uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> Nothing Or uApp.Terminating > 0 Then uLoc.Success = udtBoolean_extended.False_ Else uLoc.Success = udtBoolean_extended.True_

        Kernel_common.Log_write(uLoc, 0)
        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

#End Region

    ''' <summary>
    ''' Builds one UPDATE of this app's Preference row from uApp, uActive, uUser and uReg and runs
    ''' it on the memory database, clearing uUser.Preferences_changed when it succeeds. With no
    ''' matching row it inserts the first one and calls itself again, and a failed or flagged write
    ''' runs the level 05 diagnostic and then writes again.
    ''' </summary>
    Public Sub Preferences_write()

        Dim uDb As New udtDatabase_oledb
        Dim uFile As New udtFile
        Dim uLoc As New udtLocals : uLoc.Subr = "Preferences write"
        Dim Start_maximised As Boolean

        ' Nothing to write yet, or nothing changed, is no failure: the changes are written later.
        If Not uApp.Preferences_loaded Or Not uOp.Form_loaded Then uOp.Success = True : Exit Sub
        If Not (uUser.Preferences_changed) Then uOp.Success = True : Exit Sub
        ' Once the form has begun closing, the write is skipped and the sub goes straight to the
        ' exit checks.
        If uApp.Terminating >= ENUM_TERMINATING.Form_closing Then GoTo Exit_sub
        ' An error already recorded against this sub makes the write fail at once rather than try
        ' again.
        If uError.Last_error_sub = uLoc.Subr Then
            Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
        End If

        On Error GoTo Error_handler

        ' Adds one progress step while the main form is still initialising; the bar is updated at
        ' the end.
        If uOp.Form_initialising Then uApp.Progressbar_steps_total += 1
        uLoc.Status = "Initiation"

        ' Points the fresh uDb at the memory database when no database path is set.
        If uDb.Database = "" Then
            If Not (tDb_point_to_uMemory_fn(uDb)) Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
        End If

        uOp.Success = False
        uDb.Success = False

        ' When the database file is absent nothing is written, and the sub falls through to the
        ' exit checks.
        If File.Exists(uDb.Database) Then

            uLoc.Action = "Data conditioning"

            ' A wizard that is switched off or past its last step is not reopened at the next
            ' start: for example, with step 5 and a maximum of 5, a last tab of
            ' tabFirst_run_wizard becomes the Home tab.
            If (Not (uUser.First_run_wizard) Or uUser.First_run_wizard_step >= uUser.First_run_wizard_max) And uUser.Tab_last = "tabFirst_run_wizard" Then uUser.Tab_last = frmMain.tabHome.Name
            ' uLoc.Success serves here as a flag: it turns False if the country or any currency
            ' value is missing (a Country of the text "Null" counts as missing), and is reset to
            ' Null afterwards.
            uLoc.Success = udtBoolean_extended.Null
            If uActive.Country = "" Or uActive.Country = "Null" Then uLoc.Success = udtBoolean_extended.False_
            If uActive.Currency_tla = "" Then uLoc.Success = udtBoolean_extended.False_
            If uActive.Currency_symbol = "" Then uLoc.Success = udtBoolean_extended.False_
            If uActive.Currency_format = "" Then uLoc.Success = udtBoolean_extended.False_
            If uLoc.Success = udtBoolean_extended.False_ Then
                uLoc.Action = "Call Detect country"
                If uActive.Country = "" Then
                    ' With no country known, the current Windows region's display name seeds the
                    ' detection.
                    Country_detect(Globalization.RegionInfo.CurrentRegion.DisplayName, True)
                Else
                    Country_detect(uActive.Country, True)
                End If
            End If
            uLoc.Success = udtBoolean_extended.Null

            uLoc.Action = "Sql build update"

            uDb.Table_name = "Preference"
            ' String values are embedded as literals with single quotes doubled, so a name such as
            ' O'Brien becomes O''Brien in the SQL.
            uDb.Cmd_str = "UPDATE " & uDb.Table_name & " SET" & vbCr

            uLoc.Action = "uApp"
            uDb.Cmd_str &= "App_revision                     ='" & uApp.App_revision_date & "', " & vbCr
            uDb.Cmd_str &= "App_build                        =" & uApp.App_build_number & ", " & vbCr
            ' Written only when True, so a False in memory never clears a True already stored.
            If uApp.Environment_dump_emailed Then uDb.Cmd_str &= "Environment_dump_emailed         =" & uApp.Environment_dump_emailed & ", " & vbCr
            ' Dates are concatenated as text in the current culture's format.
            uDb.Cmd_str &= "Environment_dump_completed_date  ='" & uApp.Environment_dump_completed_date & "', " & vbCr
            uDb.Cmd_str &= "First_run_completed_date         ='" & uApp.First_run_completed_date & "', " & vbCr
            uDb.Cmd_str &= "Memory_check_completed_date      ='" & uApp.Memory_check_completed_date & "', " & vbCr

            uLoc.Action = "uActive"
            ' Empty uActive values are left out, so an empty field in memory never blanks a stored
            ' one.
            If uActive.Country <> "" Then uDb.Cmd_str &= "Country                          ='" & Replace(uActive.Country, "'", "''") & "', " & vbCr
            If uActive.Currency_tla <> "" Then uDb.Cmd_str &= "Currency_                        ='" & Replace(uActive.Currency_tla, "'", "''") & "', " & vbCr
            If uActive.Currency_format <> "" Then uDb.Cmd_str &= "Currency_format                  ='" & Replace(uActive.Currency_format, "'", "''") & "', " & vbCr
            If uActive.Currency_symbol <> "" Then uDb.Cmd_str &= "Currency_symbol                  ='" & Replace(uActive.Currency_symbol, "'", "''") & "', " & vbCr
            If uActive.Corporation_name <> "" Then uDb.Cmd_str &= "Corporation                      ='" & Replace(uActive.Corporation_name, "'", "''") & "', " & vbCr
            If uActive.Branch_name <> "" Then uDb.Cmd_str &= "Branch                           ='" & Replace(uActive.Branch_name, "'", "''") & "', " & vbCr

            uLoc.Action = "uUser"
            ' Booleans are concatenated as the words True or False.
            uDb.Cmd_str &= "First_run_wizard                 =" & uUser.First_run_wizard & ", " & vbCr
            uDb.Cmd_str &= "First_run_wizard_step            =" & uUser.First_run_wizard_step & ", " & vbCr
            uDb.Cmd_str &= "First_run_wizard_completed       =" & uUser.First_run_wizard_completed & ", " & vbCr
            ' CInt rounds the window geometry to whole numbers with banker's rounding, for example
            ' 10.5 to 10 and 11.5 to 12.
            uDb.Cmd_str &= "Main_top                         =" & CInt(uUser.Main_top) & ", " & vbCr
            uDb.Cmd_str &= "Main_left                        =" & CInt(uUser.Main_left) & ", " & vbCr
            uDb.Cmd_str &= "Main_height                      =" & CInt(uUser.Main_height) & ", " & vbCr
            uDb.Cmd_str &= "Main_width                       =" & CInt(uUser.Main_width) & ", " & vbCr
            uDb.Cmd_str &= "Min_sys_tray                     =" & uUser.Min_sys_tray & ", " & vbCr
            ' The stored flag comes from the window's actual state, not from
            ' uUser.Start_maximised.
            If frmMain.WindowState = FormWindowState.Maximized Then
                Start_maximised = True
            End If
            uDb.Cmd_str &= "Start_maximised                  =" & Start_maximised & ", " & vbCr
            uDb.Cmd_str &= "Start_home_tab                   =" & uUser.Start_home_tab & ", " & vbCr
            ' The About and Settings tabs are never stored as the last tab; Home is stored
            ' instead.
            If uUser.Tab_last = frmMain.tabAbout.Name Or uUser.Tab_last = frmMain.tabSettings.Name Then uUser.Tab_last = frmMain.tabHome.Name
            uDb.Cmd_str &= "Tab_last                         ='" & Replace(uUser.Tab_last, "'", "''") & "', " & vbCr
            uDb.Cmd_str &= "Theme                            =" & uUser.Theme & ", " & vbCr
            uDb.Cmd_str &= "User_first_name                  ='" & Replace(uUser.First_name, "'", "''") & "', " & vbCr

            uLoc.Action = "uReg"
            ' Trial and code columns are written only while unregistered, so registration freezes
            ' their stored values.
            If Not (uReg.Registered) Then
                uDb.Cmd_str &= "Reg_30_day_trial                 =" & uReg.Trial_30_day & ", " & vbCr
                uDb.Cmd_str &= "Reg_30_day_trial_20_days_notified=" & uReg.Trial_30_day_20_days_notified & ", " & vbCr
                uDb.Cmd_str &= "Reg_code                         ='" & Replace(uReg.Code, "'", "''") & "', " & vbCr
                uDb.Cmd_str &= "Reg_code_sent                    =" & uReg.Code_sent & ", " & vbCr
                If uReg.Email_address <> "" Then uDb.Cmd_str &= "Reg_email                        ='" & Replace(uReg.Email_address, "'", "''") & "', " & vbCr
            End If
            uDb.Cmd_str &= "Registered                       =" & uReg.Registered & ", " & vbCr
            ' Preferences_write_local receives the statement before the Updated column and the
            ' WHERE clause are added.
            Preferences_write_local(uDb.Cmd_str)
            ' Updated is the last column, so it carries no trailing comma before the WHERE clause.
            uDb.Cmd_str &= "Updated                          ='" & Date.Today & "'" & vbCr
            uDb.Cmd_str &= "WHERE App_name                   ='" & Replace(uApp.Name_for_preferences, "'", "''") & "'"
            Kernel_common.Sql_write(uDb.Cmd_str)

            uFile.Open_file = uDb.Database

            ' Opened only if not already open, and closed straight after the statement runs.
            If uDb.Conn.State <> ConnectionState.Open Then uDb.Conn.Open()

            uDb.Cmd.CommandText = uDb.Cmd_str

            uLoc.Action = "Sql write" : uDb.Rows_affected = uDb.Cmd.ExecuteNonQuery

            uDb.Conn.Close()

            ' Success is set only while Upgrade_table is still empty.
            If uDb.Upgrade_table = "" Then uDb.Success = True
            uFile.Open_file = ""

            ' Zero rows updated means there is no row for this app: the first row is inserted and
            ' the whole write runs again against it.
            If uDb.Rows_affected = 0 Then
                Preference_insert_first(uDb)
                Preferences_write()
            End If

            ' Preferences_changed is cleared only on success; otherwise the level 05 diagnostic
            ' runs and the write is repeated.
            If uDb.Success And uDb.Upgrade_table = "" Then
                uUser.Preferences_changed = False
            Else
                Stop
                Database_diagnostic_level_05(uDb)
                Preferences_write()
                uDb.Success = True
            End If

        End If

Exit_sub:
        ' Any counted error, cleared event, global error or termination past Form_unloading marks
        ' the write failed.
        If uOp.Event_ = "" Or uLoc.Error_count <> 0 Or uError.Number <> Nothing Or uApp.Terminating > ENUM_TERMINATING.Form_unloading Then Stop : uLoc.Success = udtBoolean_extended.False_
        GoTo Exit_function

Error_handler:
        uLoc.Error_number = Err.Number : uLoc.Error_description = Err.Description : uLoc.Error_source = Err.Source

        If Err.Number Then
            Stop : uLoc.Error_count += 1 : uLoc.Success = udtBoolean_extended.False_ : uError.Count += 1
            If uLoc.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLoc)
            ' While not terminating, Database_error_handler gets the error and a recursive write
            ' follows if it reports success; the handler then falls through to Exit_function.
            If uApp.Terminating = ENUM_TERMINATING.False_ Then
                Stop : Database_error_handler(uLoc, uDb)
                If uOp.Success Then Preferences_write()
            End If
        End If

        Exit_function:
        If uLoc.Status <> "Cancelled" And uLoc.Status <> "Failed" Then uLoc.Status = "Completion"
        If uLoc.Action = "" Then uLoc.Action = uLoc.Status
        If uOp.Event_ <> "" And uLoc.Error_count = 0 And uError.Number = Nothing Then uLoc.Success = udtBoolean_extended.True_
        Kernel_common.Log_write(uLoc, , False)
        ' This check also requires uOp.Success as left by the last nested call, so a nested
        ' failure turns the result False.
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> Nothing Or uApp.Terminating > ENUM_TERMINATING.Form_unloading Then Stop : uLoc.Success = udtBoolean_extended.False_
        frmMain.ToolStripProgressBar1_set(True)
        uFile.Open_file = ""
        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    ''' <summary>
    ''' Sets the single column tField to tValue in this app's Preference row and stamps Updated with
    ''' today's date. tField is placed in the SQL as it is, so it must be a real column name. A
    ''' write that succeeds clears uUser.Preferences_changed, except when uOp.Called_from is
    ''' Preferences load.
    ''' </summary>
    Public Sub Preferences_write_one(ByVal tField As String,
                                     ByVal tValue As Object)

        Dim uDb As New udtDatabase_oledb
        Dim uFile As New udtFile
        Dim uLoc As New udtLocals : uLoc.Subr = "Preferences write one"

        ' Returns without logging when nothing has changed, leaving uOp.Success as it was.
        If Not (uUser.Preferences_changed) Then Exit Sub

        On Error GoTo Error_handler

        uLoc.Action = "Main start"
        uDb.Database = uMemory.Database : uDb.Use_password = uMemory.Use_password
        If Not (tDb_point_to_uMemory_fn(uDb)) Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub

        uLoc.Action = "Sql build update"

        uDb.Table_name = "Preference"
        uDb.Cmd_str = "UPDATE " & uDb.Table_name & " SET " & vbCr

        ' The value type decides the quoting. Text such as "abc" gives Val 0 and is quoted, and so
        ' is a numeric 0, giving Field='0'. A non-zero number such as 5 gives Field=5. Text such
        ' as "12 Main St" gives Val 12 but is not numeric, so it falls to the quoted branch.
        If Val(tValue) = 0 Then
            uDb.Cmd_str &= tField & "='" & Replace(tValue, "'", "''") & "', " & vbCr
        ElseIf IsNumeric(tValue) Or tValue.GetType Is GetType(Boolean) Then
            uDb.Cmd_str &= tField & "=" & tValue & ", " & vbCr
        Else
            uDb.Cmd_str &= tField & "='" & Replace(tValue, "'", "''") & "', " & vbCr
        End If
        uDb.Cmd_str &= "Updated       ='" & Date.Today & "'" & vbCr
        uDb.Cmd_str &= "WHERE App_name='" & Replace(uApp.Name_for_preferences, "'", "''") & "'"
        Kernel_common.Sql_write(uDb.Cmd_str)

        uFile.Open_file = uDb.Database
        If uDb.Conn.State <> ConnectionState.Open Then uDb.Conn.Open()

        uLoc.Action = "Sql write" : uDb.Cmd.CommandText = uDb.Cmd_str : uDb.Rows_affected = uDb.Cmd.ExecuteNonQuery

        uDb.Conn.Close()

        ' Exactly one updated row is success; zero or several, with no upgrade flagged, end the
        ' write as Failed.
        If uDb.Upgrade_table = "" And uDb.Rows_affected = 1 Then
            uDb.Success = True
        ElseIf uDb.Upgrade_table = "" Then
            Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ : GoTo Exit_sub
        End If

        uFile.Open_file = ""

        ' A flagged Upgrade_table sends the write to the level 05 diagnostic and then to a full
        ' Preferences_write.
        If uDb.Success And uDb.Upgrade_table = "" Then
            ' During a load the flag is kept, so the next full write still saves every field.
            If uOp.Called_from <> "Preferences load" Then uUser.Preferences_changed = False
        Else
            Database_diagnostic_level_05(uDb)
            Preferences_write()
        End If

Exit_sub:
        ' Any termination beyond Form_loading counts as a failure here.
        If uOp.Event_ = "" Or uLoc.Error_count <> 0 Or uError.Number <> Nothing Or uApp.Terminating > ENUM_TERMINATING.Form_loading Then Stop : uLoc.Success = udtBoolean_extended.False_ : uError.Count += 1
        If uLoc.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLoc)
        GoTo Exit_sub_

Error_handler:
        uLoc.Error_number = Err.Number : uLoc.Error_description = Err.Description : uLoc.Error_source = Err.Source

        If Err.Number Then
            Stop : uLoc.Error_count += 1 : uLoc.Success = udtBoolean_extended.False_ : uError.Count += 1
            If uLoc.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLoc)
            If uApp.Terminating = ENUM_TERMINATING.False_ Then
                Select Case uLoc.Error_number
                    Case -2147217904
                        Select Case uLoc.Action
                            ' When this error number comes from the Sql write, the table is
                            ' recorded in Upgrade_table and Resume Next goes on to Conn.Close, so
                            ' the checks below take the diagnostic branch.
                            Case "Sql write" : uDb.Upgrade_table = uDb.Table_name : Resume Next
                        End Select
                        uError.Extra = uDb.Cmd_str : Stop : Error_display(uLoc)
                    Case 3704 : GoTo Exit_sub_ ' Prevent Closed recordset error.
                    ' Database_error_handler is given uMemory here rather than uDb; a Retry answer
                    ' reruns the failing statement.
                    Case Else : Database_error_handler(uLoc, uMemory)
                        If uLoc.Action = "Retry" Then Resume
                        Stop : Error_display(uLoc)
                End Select
            End If
        End If

Exit_sub_:
        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then uLoc.Success = udtBoolean_extended.False_ Else uLoc.Status = "Completion"
        If uLoc.Action = "" And uLoc.Status <> "Cancelled" And uLoc.Status <> "Failed" Then uLoc.Action = uLoc.Status
        ' Any termination at all, not just one past a threshold, makes the final result False.
        If uLoc.Error_count > 0 Or uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> Nothing Or uApp.Terminating > ENUM_TERMINATING.False_ Then uLoc.Success = udtBoolean_extended.False_ Else uLoc.Success = udtBoolean_extended.True_

        Kernel_common.Log_write(uLoc, , False)
        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    ''' <summary>
    ''' Deletes the highest-Id row among the rows in tDb's dataset that share this App_name, through
    ''' Database_general, and marks itself Failed if uOp.Success is not set afterwards. Only one row
    ''' goes per call: with Ids 1, 4 and 7, Id 7 is deleted, 4 stays until the next load, and 1, the
    ''' row that was read, is kept. Errors here are raised into Preferences_load's handler.
    ''' </summary>
    Private Sub Preferences_duplicate_fix(ByRef tDb As udtDatabase_oledb)

        Dim i As Int32
        Dim uLoc As New udtLocals : uLoc.Subr = "Preferences duplicate fix"
        Dim uSearch As New udtSearch
        Dim Id As Int32

        Stop

        uOp.Subr = uLoc.Subr : uLoc.Status = "Initiation" : Kernel_common.Log_write(uLoc, , False) : uOp.Subr = uLoc.Subr
        frmMain.Statuslabel1_set("", False)

        uOp.Subr = uLoc.Subr : uLoc.Action = "Main start"

        uLoc.Action = "Check id"
        ' tDb.Rows_affected, set by the caller's select, bounds the scan of the dataset rows.
        For i = 0 To tDb.Rows_affected - 1
            uLoc.Action = "Dataset read" : uSearch.Keyword = "Id"
            ' Null Ids are skipped; if every Id is null, Id stays 0 and the DELETE targets Id 0.
            If IsDBNull(tDb.Dataset.Tables(tDb.Table_name).Rows(i).Item(uSearch.Keyword)) Then Continue For
            If tDb.Dataset.Tables(tDb.Table_name).Rows(i).Item(uSearch.Keyword) > Id Then Id = tDb.Dataset.Tables(tDb.Table_name).Rows(i).Item(uSearch.Keyword)
        Next

        tDb.Cmd_str = "DELETE FROM " & tDb.Table_name & " WHERE" & vbCr
        tDb.Cmd_str &= "App_name='" & Replace(uApp.Name_for_preferences, "'", "''") & "' AND" & vbCrLf
        tDb.Cmd_str &= "Id      =" & Id
        ' Database_general runs the DELETE, and its outcome is read from uOp.Success below.
        Database_general(tDb)

        uOp.Subr = uLoc.Subr
        If uOp.Event_ = "" Or Not (uOp.Success) Or uApp.Terminating > ENUM_TERMINATING.False_ Then Stop : uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_
        uOp.Success = False

        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_ Else uLoc.Status = "Completion"

        ' The logged result is True only when no failure, error or termination was seen; the
        ' caller clears uOp.Success afterwards.
        If uLoc.Error_count > 0 Or uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Or uLoc.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> Nothing Or uApp.Terminating > ENUM_TERMINATING.False_ Then uLoc.Success = udtBoolean_extended.False_ Else uLoc.Success = udtBoolean_extended.True_

        Kernel_common.Log_write(uLoc, , False) : uOp.Subr = uLoc.Subr : uOp.Subr = ""
        frmMain.Statuslabel1_set("", False)

    End Sub


End Module
