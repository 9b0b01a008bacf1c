' Runs the events of two tabs of the main form: a memory query panel that reads the program's own
' log table, and a settings tab. Choosing a subroutine name fills the action list with that
' subroutine's distinct actions, and selecting the first action starts the action handler at once.
' That handler either lists dates and times through Database_common.Database_general or counts
' records through its own parameterised OleDb adapter. The handlers share the uOp, uUser, uApp,
' uReg and uMemory state: uOp.Event_ marks the outermost running event and is cleared only by the
' handler that set it, and uOp.Subr is set again after each outside call. On the settings tab,
' tabSettings_preparation copies the stored values into the controls, each MouseHover handler
' writes help text into txtCon_help, and each MouseLeave handler gives the help back to
' Context_sensitive_help_set.
Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Events"
#Region " Memory"
    ''' <summary>
    ''' Fills the action list with every distinct, non-empty Action logged for the chosen subroutine
    ''' name. After the query it reads the rows back from uMemory.Dataset, using
    ''' uMemory.Rows_affected as the row count.
    ''' </summary>
    Private Sub cboMemory_query_subr_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMemory_query_subr.SelectedIndexChanged
        ' Local and Search are scratch records for this call only; Local.Action and Local.Msg
        ' record progress and do not change the result.
        Dim Local As New udtLocals
        Dim Search As New udtSearch
        Dim Ndx As Integer

        Stop

        uOp.Subr = "cboMemory_query_subr_SelectedIndexChanged"
        ' A choice made by the user starts the event; Database_general fails without one.
        If uOp.Event_ = "" Then uOp.Event_ = uOp.Subr

        ' The old actions and the old result belonged to the previous subroutine, so both are
        ' cleared before the new query.
        cboMemory_query_action.Items.Clear()
        txtMemory_query_result.Text = ""

        ' uMemory carries the table name and command text into Database_general, and the Dataset
        ' and row count are read back from it afterwards.
        uMemory.Table_name = uTables.Log
        uMemory.Cmd_str = "SELECT DISTINCT Action " & vbCr
        uMemory.Cmd_str = uMemory.Cmd_str & "FROM " & uMemory.Table_name & vbCr
        ' A single quote in the name is doubled so that it stays inside the SQL literal, for
        ' example O'Neil becomes 'O''Neil'.
        uMemory.Cmd_str = uMemory.Cmd_str & "WHERE Subr='" & Replace(cboMemory_query_subr.Text, "'", "''") & "'" & vbCr
        ' DISTINCT gives each action once, and ORDER BY makes the list alphabetical, because items
        ' are added in row order.
        uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Action"
        Database_common.Database_general(uMemory)

        ' When no rows are found Rows_affected is 0, the loop does not run and the action list
        ' stays empty; 3 rows give Ndx 0, 1 and 2.
        For Ndx = 0 To uMemory.Rows_affected - 1
            Search.Keyword = "Action"
            If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword)) Then
                Local.Action = "Dataset read"
                ' Local.Msg is filled only in debug mode, so the value can be inspected; it is not
                ' used afterwards.
                If uApp.Debug Then Local.Msg = CStr(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword))
                If uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword) <> "" Then cboMemory_query_action.Items.Add(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword))
            End If
        Next Ndx

        ' Items.Clear left the index at -1, so selecting item 0 raises SelectedIndexChanged on the
        ' action list and runs the date query straight away. When no non-empty action was found
        ' the list is empty and nothing is selected.
        If cboMemory_query_action.Items.Count > 0 Then cboMemory_query_action.SelectedIndex = 0
        ' Focus moves to the action list so the user can pick another action straight away.
        cboMemory_query_action.Focus()
        ' The name is compared literally, so the marker is cleared only when this handler set it,
        ' and an outer event's marker survives.
        If uOp.Event_ = "cboMemory_query_subr_SelectedIndexChanged" Then uOp.Event_ = ""
    End Sub
    ''' <summary>
    ''' Shows either when a subroutine and action pair was logged or how many times it was logged,
    ''' depending on which radio button is checked. It also runs when the subroutine handler selects
    ''' item 0. Every path ends at Finished, which hides and resets the progress bar.
    ''' </summary>
    Private Sub cboMemory_query_action_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMemory_query_action.SelectedIndexChanged
        Dim Local As New udtLocals
        Dim Search As New udtSearch
        Dim Ndx As Integer

        Stop

        Local.Subr = "cboMemory_query_action_SelectedIndexChanged"
        If uOp.Event_ = "" Then uOp.Event_ = Local.Subr

        Local.Action = "Execute query"
        txtMemory_query_result.Text = ""

        uMemory.Table_name = uTables.Log
        If rdoMemory_query_when.Checked Then
            Local.Action = "Sql build select"
            ' The log table's columns are Date_ and Time_ (Memory_define_Log).
            uMemory.Cmd_str = "SELECT Date_, Time_ " & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "FROM " & uMemory.Table_name & " WHERE" & vbCr
            ' In this branch both names are placed in the SQL as literals with their single quotes
            ' doubled, as in the subroutine handler.
            uMemory.Cmd_str = uMemory.Cmd_str & "Subr  ='" & Replace(cboMemory_query_subr.Text, "'", "''") & "' AND" & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "Action='" & Replace(cboMemory_query_action.Text, "'", "''") & "'" & vbCr
            ' The time choice sets the sort order. First time sorts ascending so the earliest
            ' record heads the list, and Last time sorts descending so the latest does.
            If cboMemory_query_time.Text = "First time" Then
                uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Date_, Time_"
            ElseIf cboMemory_query_time.Text = "Last time" Then
                uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Date_ DESC, Time_ DESC"
            Else
                ' Any other text in the time list counts an error, marks the status Failed and
                ' skips the query.
                Stop
                Local.Error_count += 1
                Local.Status = "Failed"
                Local.Success = udtBoolean_extended.False_
                GoTo Finished
            End If
        ElseIf rdoMemory_query_how_many.Checked Then
            Local.Action = "Sql build count"
            uMemory.Cmd_str = "SELECT COUNT(*) AS Times " & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "FROM " & uMemory.Table_name & " WHERE" & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "Subr=? AND Action=?"
            ' The chosen names are parameters, bound by position to the ? marks.
            uMemory.Data_adapter = New OleDb.OleDbDataAdapter(uMemory.Cmd_str, uMemory.Conn_str)
            ' OleDb ignores the names @Subr and @Action, so the order of these two calls must
            ' match the order of the ? marks. Adding Action first would swap the two values.
            uMemory.Data_adapter.SelectCommand.Parameters.AddWithValue("@Subr", cboMemory_query_subr.Text)
            uMemory.Data_adapter.SelectCommand.Parameters.AddWithValue("@Action", cboMemory_query_action.Text)
            ' Fill adds rows to a table that already exists, so a new DataSet makes sure that row
            ' 0 is this count and not an older row.
            uMemory.Dataset = New DataSet
            Local.Action = "Dataset fill"
            ' COUNT(*) always returns exactly one row, with Times = 0 when nothing matches, so
            ' Rows(0) below exists even for an unused pair.
            uMemory.Data_adapter.Fill(uMemory.Dataset, uMemory.Table_name)

            ' The count is the number of records found, so status label 2 shows it too.
            uMemory.Rows_affected = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0)("Times")
            ' For example, 12 matching log records show "12 times."; no match shows "0 times.".
            txtMemory_query_result.Text = uMemory.Rows_affected & " times."
            Statuslabel2_set("", Nothing)
            Local.Success = udtBoolean_extended.True_
            ' The count branch skips Database_general and the date loop; because no error was
            ' counted, Finished keeps Success true.
            GoTo Finished
        Else
            Stop
        End If
        ' The shared query is never sent with an empty command text; in that case an error is
        ' counted and the handler goes to Finished.
        If uMemory.Cmd_str = "" Then
            Stop
            Local.Error_count += 1
            Local.Success = udtBoolean_extended.False_
            GoTo Finished
        End If
        Database_common.Database_general(uMemory)

        ' This handler's name is put back into uOp.Subr after the shared call, and uOp.Success is
        ' then read as that call's outcome.
        uOp.Subr = Local.Subr
        If Not uOp.Success Then
            Stop
            Local.Error_count += 1
            Local.Success = udtBoolean_extended.False_
            GoTo Finished
        End If

        ' uOp.Success is reset after it is read, so a later reader will not take this query's
        ' outcome for its own.
        uOp.Success = False

        Statuslabel2_set("", Nothing)
        uApp.Progressbar_show = True
        uApp.Progressbar_steps_total += uMemory.Rows_affected / 100
        For Ndx = 0 To uMemory.Rows_affected - 1
            Local.Action = "Dataset read"
            Search.Keyword = "Date_"
            ' A row whose Date_ is null is skipped whole, with its time. Each kept row adds one
            ' line of the form date, comma, time with surrounding spaces trimmed, full stop.
            If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword)) Then
                If uApp.Debug Then Local.Msg = CStr(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword))
                txtMemory_query_result.Text = txtMemory_query_result.Text & uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)(Search.Keyword) & ", "
                txtMemory_query_result.Text = txtMemory_query_result.Text & Trim(uMemory.Dataset.Tables(uMemory.Table_name).Rows(Ndx)("Time_")) & "."
                txtMemory_query_result.Text = txtMemory_query_result.Text & vbNewLine
            End If
            ' Ndx / 100 equals its Int only for multiples of 100, so the bar moves at rows 0, 100,
            ' 200 and so on, not on every row.
            If (Ndx / 100) = Int(Ndx / 100) Then ToolStripProgressBar1_set(True)
        Next Ndx

        ' The rows are already in the chosen order, so putting the caret near the start shows the
        ' earliest or the latest record first.
        If cboMemory_query_time.Text = "First time" Then
            txtMemory_query_result.SelectionStart = 1
        ElseIf cboMemory_query_time.Text = "Last time" Then
            Stop
            txtMemory_query_result.SelectionStart = 1
        Else
            Stop
        End If
        Local.Success = udtBoolean_extended.True_

Finished:
        ' Every path reaches this point: any counted error or a Failed status forces Success
        ' false, and the progress bar is then hidden and refreshed.
        If Local.Error_count > 0 Or Local.Status = "Failed" Then
            Stop
            Local.Success = udtBoolean_extended.False_
        End If
        uApp.Progressbar_show = False
        ToolStripProgressBar1_set(True)
        If uOp.Event_ = Local.Subr Then uOp.Event_ = ""
    End Sub
    ''' <summary>
    ''' This handler and DateSelected both store the start of the calendar selection in uOp.Result
    ''' as text in the current culture's date format.
    ''' </summary>
    Private Sub MonthCalendar1_DateChanged(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        Stop
        uOp.Result = MonthCalendar1.SelectionRange.Start.ToString
    End Sub
    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Stop
        uOp.Result = MonthCalendar1.SelectionRange.Start.ToString
    End Sub
#End Region ' Memory

#Region " Settings"
    ''' <summary>
    ''' Loads the stored user, region and registration values into the settings controls, and sets
    ''' the buttons and their visibility. It finishes by clearing uOp.Subr and setting uOp.Success
    ''' from Local.Success.
    ''' </summary>
    Private Sub tabSettings_preparation()
        Dim Local As New udtLocals

        Local.Subr = "tabSettings preparation"
        Local.Status = "Initiation"
        Statuslabel1_set("Loading...", False)
        Form_minimum_size()
        uOp.Subr = Local.Subr

        ' uUser.Cancel starts as False each time the tab is prepared.
        uUser.Cancel = False

        Local.Action = "Main start"

        Local.Action = "Set form common elements"
        txtCon_help.Text = "Please set your desired settings:"
        tabSettings.Text = uApp.Short_name & " Settings and Status"

        txtSettings_first_name.Text = uUser.First_name
        chkSettings_min_sys_tray.Checked = uUser.Min_sys_tray
        If Not uUser.Min_sys_tray Then chkSettings_min_sys_tray.ForeColor = uApp.Colours.Off_

        Local.Action = "Set settings common"
        Local.Action = "Set speech value"
        ' -1 (unset) is below the scrollbar's minimum, so it is left to the fallback below.
        If uUser.Speech <> -1 Then scrolSettings_speech.Value = uUser.Speech
        If uUser.Speech = -1 Then
            Stop
            ' The value 2 is the Verbose level in the Scroll handler.
            scrolSettings_speech.Value = 2
        End If
        ' Setting Value in code does not raise Scroll, so the handler is called directly to bring
        ' the level label up to date.
        scrolSettings_speech_Scroll(Nothing, Nothing)

        uOp.Subr = Local.Subr
        Local.Action = "Set start home tab"
        ' A Null setting leaves the radio buttons as the designer set them; On and Off each set
        ' both buttons, so exactly one is checked.
        If uUser.Start_home_tab = udtStandard_off_on.Null Then
            ' Do not change the radio buttons value.
        ElseIf uUser.Start_home_tab = udtStandard_off_on.On_ Then
            rdoSettings_start_home_tab.Checked = True
            rdoSettings_start_last_tab.Checked = False
        ElseIf uUser.Start_home_tab = udtStandard_off_on.Off Then
            rdoSettings_start_home_tab.Checked = False
            rdoSettings_start_last_tab.Checked = True
        End If

        Local.Action = "Set error reporting"
        ' This box shows whether email sending works, not a stored choice. Its colour is set here
        ' because CheckedChanged fires only on a change.
        chkSettings_error_reporting.Checked = uApp.Email_udt.Smtp_working
        If uApp.Email_udt.Smtp_working Then
            chkSettings_error_reporting.ForeColor = uApp.Colours.On_
        Else
            chkSettings_error_reporting.ForeColor = uApp.Colours.Off_
        End If

        Local.Action = "Set regional settings:"

        Local.Action = "Operating system values:"
        ' These two labels show the operating system's region and short date pattern, for
        ' comparison with the user's values below.
        lblSettings_system_country_value.Text = RegionInfo.CurrentRegion.DisplayName & "."
        lblSettings_system_date_format_value.Text = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        Local.Action = "User set values:"
        ' The country is added only while the list is empty, so later visits reuse it. Detection
        ' runs only when the country, currency symbol or currency format is missing.
        If cboSettings_country.Items.Count = 0 Then
            If uActive.Country = "" Or uActive.Currency_symbol = "" Or uActive.Currency_format = "" Then Kernel_common.Country_detect(uActive.Country, True)
            uOp.Subr = Local.Subr
            cboSettings_country.Items.Add(uActive.Country)
        End If
        cboSettings_country.Text = uActive.Country

        txtSettings_currency_symbol.Text = uActive.Currency_symbol
        txtSettings_currency_format.Text = uActive.Currency_format

        ' The patterns use .NET custom format letters: yyyy is the year, MM the month (mm would
        ' mean minutes) and dd the day.
        cboSettings_date_format.Items.Add("yyyy.MM.dd")
        cboSettings_date_format.Items.Add("yyyy/MM/dd")
        cboSettings_date_format.Items.Add("dd.MM.yyyy")
        cboSettings_date_format.Items.Add("dd-MM-yyyy")
        ' Useful for UK, USA.
        cboSettings_date_format.Items.Add("dd/MM/yyyy")
        cboSettings_date_format.Items.Add("MM/dd/yyyy")
        ' The list shows the system's current short date pattern, even when that pattern is not
        ' one of the listed items.
        cboSettings_date_format.Text = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        Local.Action = "Set theme"
        ' All three buttons are cleared first so that at most one ends up checked. Each change
        ' also runs that button's handler, which applies the theme.
        rdoSettings_theme_light.Checked = False
        rdoSettings_theme_dark.Checked = False
        rdoSettings_theme_system.Checked = False
        If uUser.Theme = udtTheme.Null Then
            ' Do nothing, they have not chosen a theme.
        ElseIf uUser.Theme = udtTheme.Light Then
            rdoSettings_theme_light.Checked = True
        ElseIf uUser.Theme = udtTheme.Dark Then
            rdoSettings_theme_dark.Checked = True
        ElseIf uUser.Theme = udtTheme.System Then
            rdoSettings_theme_system.Checked = True
        Else
            ' Local.Msg keeps the numeric value of a theme that matches none of the four known
            ' values, so it can be inspected.
            Local.Msg = CInt(uUser.Theme)
            Stop
        End If
        ' Settings_theme_set is called here only if uOp.Subr still holds this method's name; in
        ' either case uOp.Subr is then set back to it.
        If uOp.Subr = Local.Subr Then Settings_theme_set()
        uOp.Subr = Local.Subr

        Local.Action = "Set application specific settings"

        Local.Action = "Set registration status"
        lblSettings_registration_status.Text = "Registration status: "
        ' The checks run in order: a particular free app name, then registered, then trial (the
        ' flag or a kept start date), then not registered; the first match decides the text.
        If uApp.App_name = "Seer" Then
            lblSettings_registration_status.Text &= "Seer is free. No registration is required."
        ElseIf uReg.Registered Then
            lblSettings_registration_status.Text &= uApp.App_name & " is registered with GalnoTor Systems."
        ElseIf uReg.Trial_30_day Or uReg.Trial_30_day_from_date <> Nothing Then
            ' As in Registration, a kept trial start date is a trial. DateValue drops the time part,
            ' leaving only the trial start date.
            lblSettings_registration_status.Text &= "This is a trial. You have 30 days from " & CStr(DateValue(CStr(uReg.Trial_30_day_from_date)))
            lblSettings_registration_status.Text &= " to register " & uApp.App_name & " with GalnoTor Systems."
        Else
            lblSettings_registration_status.Text &= "This copy of " & uApp.App_name & " is not registered with GalnoTor Systems."
        End If
        ' The request button is only ever disabled here, while the enter-code button is enabled
        ' exactly when the copy is not registered.
        If uReg.Registered Or uApp.App_name = "Seer" Then
            btnSettings_request_registration.Enabled = False
        End If
        btnSettings_enter_registration_code.Enabled = Not uReg.Registered

        ' Both buttons are shown for an administrator, a development or testing machine, or one
        ' particular app name. They are never hidden here.
        If uOp.Administer Or uMachine.Development_machine Or uMachine.Testing_machine Or uApp.App_name = "Template" Then
            btnSettings_diagnostic.Visible = True
        End If

        If uOp.Administer Or uMachine.Development_machine Or uMachine.Testing_machine Or uApp.App_name = "Template" Then
            btnSettings_write_config.Visible = True
        End If

        ' The & makes D the Alt key shortcut for this button.
        btnSettings_diagnostic.Text = "&Diagnostics."

        btnSettings_okay.BackColor = uApp.Colours.Okay
        btnSettings_cancel.BackColor = uApp.Colours.Cancel
        ' AcceptButton and CancelButton belong to the whole form, so from now on Enter and Esc
        ' press Okay and Cancel.
        AcceptButton = btnSettings_okay
        CancelButton = btnSettings_cancel

        txtSettings_first_name.SelectAll()
        txtSettings_first_name.Focus()

        ' No step above sets failure, so this method always ends with uOp.Success True.
        Local.Success = udtBoolean_extended.True_

        uOp.Subr = ""
        If Local.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
    ''' <summary>
    ''' Each MouseHover handler writes help for its own control into txtCon_help, and the matching
    ''' MouseLeave handler restores the general help through Context_sensitive_help_set.
    ''' </summary>
    Private Sub lblSettings_first_name_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles lblSettings_first_name.MouseHover

        txtCon_help.Text = uApp.Short_name & " will address you by name. Enter your desired name here."

    End Sub
    Private Sub lblSettings_first_name_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblSettings_first_name.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub txtSettings_first_name_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles txtSettings_first_name.MouseHover

        txtCon_help.Text = uApp.Short_name & " will address you by name. Enter your desired name here."

    End Sub
    Private Sub txtSettings_first_name_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtSettings_first_name.MouseLeave
        Context_sensitive_help_set()
    End Sub
    ''' <summary>
    ''' The colour follows the box on every change: On colour when checked, Off colour when not.
    ''' </summary>
    Private Sub chkSettings_min_sys_tray_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_min_sys_tray.CheckedChanged
        If chkSettings_min_sys_tray.Checked Then
            chkSettings_min_sys_tray.ForeColor = uApp.Colours.On_
        Else
            chkSettings_min_sys_tray.ForeColor = uApp.Colours.Off_
        End If
    End Sub
    Private Sub chkSettings_min_sys_tray_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_min_sys_tray.MouseHover

        txtCon_help.Text = "When this is selected, and you click or tap the application minimise button (in the top right corner), " &
          uApp.App_name & " will minimise to the System Tray (next to the clock)." & vbNewLine
        txtCon_help.Text &= "When this is not selected, and you click or tap the application minimise button " &
          uApp.App_name & " will minimise to the Task Bar." & vbNewLine

    End Sub
    Private Sub chkSettings_min_sys_tray_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_min_sys_tray.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub grpSettings_speech_level_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles grpSettings_speech_level.MouseHover

        ' The level count is Maximum + 1, the number of values from 0 to Maximum; a Maximum of 2
        ' gives 3.
        txtCon_help.Text = uApp.Short_name & " has three " & CStr(scrolSettings_speech.Maximum + 1) & " levels of speech available; mute, some speech, or verbose." & vbNewLine
        txtCon_help.Text &= "The voice you hear is set in Windows Settings: Time and Language: Speech."

    End Sub
    Private Sub grpSettings_speech_level_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles grpSettings_speech_level.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub scrolSettings_speech_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles scrolSettings_speech.MouseHover

        txtCon_help.Text = uApp.Short_name & " has three " & CStr(scrolSettings_speech.Maximum + 1) & " levels of speech available; mute, some speech, or verbose." & vbNewLine
        txtCon_help.Text &= "The voice you hear is set in Windows Settings: Time and Language: Speech."

    End Sub
    Private Sub scrolSettings_speech_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles scrolSettings_speech.MouseLeave
        Context_sensitive_help_set()
    End Sub
    ''' <summary>
    ''' Values 0, 1 and 2 map to Mute, Some speech and Verbose; no other value has a label.
    ''' </summary>
    Private Sub scrolSettings_speech_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles scrolSettings_speech.Scroll
        Select Case scrolSettings_speech.Value
            Case 0
                lblSettings_speech_level_result.Text = "Mute."
            Case 1
                lblSettings_speech_level_result.Text = "Some speech."
            Case 2
                lblSettings_speech_level_result.Text = "Verbose."
            Case Else
                Stop
        End Select
    End Sub

    Private Sub lblSettings_speech_level_result_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles lblSettings_speech_level_result.MouseHover

        txtCon_help.Text = uApp.Short_name & " has three " & CStr(scrolSettings_speech.Maximum + 1) & " levels of speech available; mute, some speech, or verbose." & vbNewLine
        txtCon_help.Text &= "The voice you hear is set in Windows Settings: Time and Language: Speech."

    End Sub
    Private Sub lblSettings_speech_level_result_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblSettings_speech_level_result.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub grpSettings_start_home_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles grpSettings_start_home.MouseHover

        txtCon_help.Text = "When " & uApp.Short_name & " runs, I can start with the Home tab displayed, or I can return you to the last tab you used."

    End Sub
    Private Sub grpSettings_start_home_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles grpSettings_start_home.MouseLeave
        Context_sensitive_help_set()
    End Sub
    ''' <summary>
    ''' Same colour rule as the tray box, but for the error reporting box.
    ''' </summary>
    Private Sub chkSettings_error_reporting_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_error_reporting.CheckedChanged
        If chkSettings_error_reporting.Checked Then
            chkSettings_error_reporting.ForeColor = uApp.Colours.On_
        Else
            chkSettings_error_reporting.ForeColor = uApp.Colours.Off_
        End If
    End Sub
    Private Sub chkSettings_error_reporting_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_error_reporting.MouseHover

        txtCon_help.Text = "If an programme error occurs, it can be reported to GalnoTor Systems Limited, at your discretion."

    End Sub
    Private Sub chkSettings_error_reporting_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles chkSettings_error_reporting.MouseLeave
        Context_sensitive_help_set()
    End Sub
    ''' <summary>
    ''' The chosen country text is kept in uOp.Result.
    ''' </summary>
    Private Sub cboSettings_country_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSettings_country.SelectedIndexChanged
        uOp.Result = cboSettings_country.Text
        If Not uOp.Form_updating Then Stop
    End Sub
    ''' <summary>
    ''' Writes the chosen pattern as the user's short date format in the Windows registry, then
    ''' reports success only if the current culture now gives the same pattern. Fb is never
    ''' assigned, so the success message gets the default Color.
    ''' </summary>
    Private Sub cboSettings_date_format_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSettings_date_format.SelectedIndexChanged
        Dim Fb As Color

        ' While the form is initialising or updating, changes made in code return here and never
        ' write to the registry.
        If uOp.Form_initialising Or uOp.Form_updating Then Exit Sub
        Registry.SetValue("HKEY_CURRENT_USER\Control Panel\International", "sShortDate", cboSettings_date_format.Text)
        If cboSettings_date_format.Text = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern Then
            Statuslabel2_set("Set locale date format success.", Fb)
        Else
            Statuslabel2_set("Set locale date format failure.", Color.Red)
        End If
    End Sub
    Private Sub rdoSettings_theme_light_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoSettings_theme_light.CheckedChanged
        If rdoSettings_theme_light.Checked Then
            ' Unchecking the other two buttons raises their CheckedChanged handlers as well, and
            ' each of those calls Settings_theme_set.
            rdoSettings_theme_dark.Checked = False
            rdoSettings_theme_system.Checked = False
        End If
        ' This runs for unchecking as well as checking, so switching from one theme to another
        ' applies the theme twice. It only shows the theme: Okay takes it into uUser.Theme, and
        ' Cancel leaves uUser.Theme as it was.
        Settings_theme_set()
    End Sub
    Private Sub rdoSettings_theme_dark_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoSettings_theme_dark.CheckedChanged
        If rdoSettings_theme_dark.Checked Then
            rdoSettings_theme_light.Checked = False
            rdoSettings_theme_system.Checked = False
        End If
        Settings_theme_set()
    End Sub
    Private Sub rdoSettings_theme_system_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoSettings_theme_system.CheckedChanged
        If rdoSettings_theme_system.Checked Then
            rdoSettings_theme_light.Checked = False
            rdoSettings_theme_dark.Checked = False
        End If
        Settings_theme_set()
    End Sub
    ''' <summary>
    ''' Restarts the first run wizard at step 1 and marks the preferences as changed, so
    ''' Preferences_write saves the flag before the wizard tab is prepared.
    ''' </summary>
    Private Sub btnSettings_first_run_wizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSettings_first_run_wizard.Click
        uOp.Event_ = "btnSettings_first_run_wizard_Click"
        uOp.Subr = uOp.Event_

        uUser.First_run_wizard = True
        uUser.First_run_wizard_step = 1

        uUser.Preferences_changed = True
        Database_common.Preferences_write()

        ' uOp.Subr is set back to the event name after each outside call, before both markers are
        ' cleared at the end.
        uOp.Subr = uOp.Event_
        tabFirst_run_wizard_preparation()

        uOp.Subr = uOp.Event_

        uOp.Subr = ""
        uOp.Event_ = ""
    End Sub
    Private Sub btnSettings_first_run_wizard_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings_first_run_wizard.MouseHover

        txtCon_help.Text = "You can run the First Run Wizard again to review the theory given there, and how to use " & uApp.Short_name & "." & vbNewLine
        txtCon_help.Text &= "Running the First Run Wizard again will not change any of the information you have entered into " & uApp.Short_name & "."

    End Sub
    Private Sub btnSettings_first_run_wizard_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings_first_run_wizard.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub btnSettings_request_registration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_request_registration.Click
        uOp.Event_ = "btnSettings_request_registration_Click"
        ' As Register does for "request": a request the user asks for is sent again, even when one
        ' was sent before.
        uReg.Code_sent = False
        Kernel_common.Registration_request()
        uOp.Event_ = ""
    End Sub
    Private Sub btnSettings_request_registration_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_request_registration.MouseHover
        txtCon_help.Text = "You may request a registration code from GalnoTor Systems Limited."
    End Sub
    Private Sub btnSettings_request_registration_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_request_registration.MouseLeave
        Context_sensitive_help_set()
    End Sub
    ''' <summary>
    ''' Asks for a code in a dialogue at the bottom right of the settings tab. An empty reply skips
    ''' Register, so cancelling changes nothing.
    ''' </summary>
    Private Sub btnSettings_enter_registration_code_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_enter_registration_code.Click
        Dim Local As New udtLocals

        ' The event marker here is a fixed text that differs from the method name; it is cleared
        ' at the end.
        uOp.Event_ = "btnSettings_register_Click"
        Local.Subr = uOp.Event_
        Local.Msg = "Please enter a registration code."
        Local.Response = Kernel_common.Inputbox_LIS(Local.Msg, "", tabSettings, udtDialogue_position.Bottom_right)
        If Local.Response <> "" Then Kernel_common.Register(Local.Response)
        uOp.Event_ = ""
    End Sub
    Private Sub btnSettings_enter_registration_code_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_enter_registration_code.MouseHover
        txtCon_help.Text = "When you receive a registration code back from GalnoTor Systems Limited by email, enter it here."
    End Sub
    Private Sub btnSettings_enter_registration_code_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_enter_registration_code.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub btnSettings_update_me_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_update_me.Click

        uOp.Event_ = "btnSettings_update_me_Click"
        ' uOp.Event_ marks this update as the running event while Me_update runs.
        Kernel_common.Me_update()
        uOp.Event_ = ""

    End Sub
    Private Sub btnSettings_update_me_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_update_me.MouseHover

        txtCon_help.Text = "Live updates are not implemented yet."

    End Sub
    Private Sub btnSettings_update_me_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_update_me.MouseLeave
        Context_sensitive_help_set()
    End Sub

    ''' <summary>
    ''' Adds the diagnostic tab after the last tab only when it is missing, so repeated clicks never
    ''' add it twice, and then shows it.
    ''' </summary>
    Private Sub btnSettings_diagnostic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_diagnostic.Click
        uOp.Event_ = "btnSettings_diagnostic_Click"
        uOp.Subr = uOp.Event_

        If Not tabControl_main.TabPages.Contains(tabDiagnostic) Then tabControl_main.TabPages.Insert(tabControl_main.TabCount, tabDiagnostic)
        tabControl_main.SelectTab(tabDiagnostic)

        uOp.Subr = uOp.Event_
        uOp.Subr = ""

        ' Status label 1 is cleared once the diagnostic tab is showing.
        Statuslabel1_set("", False)
        uOp.Event_ = ""
    End Sub
    Private Sub btnSettings_diagnostic_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_diagnostic.MouseHover

        txtCon_help.Text = uApp.Short_name & " can check a number of internal things, in particular, do a detailed check of my own memory. This will open a new tab."

    End Sub
    Private Sub btnSettings_diagnostic_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_diagnostic.MouseLeave
        Context_sensitive_help_set()
    End Sub

    ''' <summary>
    ''' Unlike the other buttons, this one sets no uOp.Event_ marker before calling
    ''' Config_xml_create.
    ''' </summary>
    Private Sub btnSettings_write_config_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSettings_write_config.Click
        Kernel_common.Config_xml_create()
    End Sub
#End Region ' Settings
#End Region ' Events
End Class
