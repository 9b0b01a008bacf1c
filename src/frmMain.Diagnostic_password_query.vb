' Runs the diagnostic checks, the administrator login and logout tab, and the setup of the memory
' query tab, all on the main form. Each diagnostic handler claims the shared uOp.Event_ token only
' when it is empty. It reports pass or fail through uOp.Success, which callers read and then reset
' to False. Check all calls the other diagnostic handlers in turn, so they find the token already
' held and leave the token and the diagnostics state for it to release. Diagnostics.In_progress
' must be True for anything to reach the results box. The memory query tab fills its lists from
' DISTINCT queries on the log table, run through Database_general.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Drawing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Diagnostic"

    ''' <summary>
    ''' Runs First_run and writes a pass or fail line to the results box. When nested under check
    ''' all, uOp.Event_ already names that handler, so this handler neither resets the progress step
    ''' nor releases the token or In_progress at the end.
    ''' </summary>
    Private Sub btnDiagnostic_first_run_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_first_run.Click
        Dim uLoc As New udtLocals

        ' Only the handler that finds the token empty owns the event. The progress step is reset
        ' only for the owner, so a nested call continues the caller's count.
        If uOp.Event_ = "" Then
            uOp.Event_ = "btnDiagnostic_first_run_Click"
            uApp.Progressbar_step = 0
        End If

        uLoc.Subr = "Diagnostic first run"
        uLoc.Status = "Initiation"
        Log_write(uLoc, 2, False)
        uLoc.Continue_ = True
        uLoc.Error_count = 0
        uLoc.Success = udtBoolean_extended.Null
        uOp.Diagnostics.In_progress = True
        ' Cleared before First_run, so the label set on success shows only what this run leaves in
        ' the field.
        uApp.First_run_completed_date = udtuStandard_texts.Date_null
        uApp.Progressbar_show = True
        ' A total that is already set is kept, so a caller's progress total is not overwritten
        ' here.
        If uApp.Progressbar_steps_total = 0 Then uApp.Progressbar_steps_total = 6
        uLoc.Status = ""
        uLoc.Action = "Main start"

        txtDiagnostic_result.Focus()
        ' The append takes effect only because In_progress was set to True above.
        txtDiagnostic_result_append(vbCrLf)

        uLoc.Action = "Call First run"
        First_run()
        uOp.Subr = uLoc.Subr
        ' Failure means any of these: the event token was lost, First_run reported failure through
        ' uOp.Success, a global error number is set, or the application is terminating. Any one of
        ' them counts an error and marks the status Failed.
        If uOp.Event_ = "" Or (Not uOp.Success) Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Error_count = uLoc.Error_count + 1
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            lblDiagnostic_first_run.Text = Date_format_fn(uApp.First_run_completed_date, False)

        End If

        ' The test repeats with the local error count. The block above makes that count nonzero
        ' whenever it failed, so this step only confirms False_.
        If uOp.Event_ = "" Or uLoc.Error_count <> 0 Or uError.Number <> 0 Or _
        uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Success = udtBoolean_extended.False_
        End If

        ' Cancelled is folded into Failed. Any other status, including the empty one set before
        ' the call, becomes Completion.
        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            uLoc.Status = "Completion"
        End If

        ' The final verdict is False_ if any failure sign remains, otherwise True_. Only this
        ' verdict decides the text written to the results box and the value of uOp.Success.
        If uLoc.Error_count > 0 Or (uLoc.Status = "Cancelled" Or uLoc.Status = "Failed") _
        Or uLoc.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or _
        uError.Number <> 0 Or uApp.Terminating > 0 Then
            uLoc.Success = udtBoolean_extended.False_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check failed.")
        Else
            uLoc.Success = udtBoolean_extended.True_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check completion." & vbCrLf)
        End If
        Log_write(uLoc, 2, False)
        uOp.Subr = uLoc.Subr
        uOp.Called_from = ""
        Statuslabel1_set("", False)
        uApp.Progressbar_show = False
        ToolStripProgressBar1_set(True)
        uOp.Subr = ""
        ' uOp.Success is the result that callers such as check all read after this handler
        ' returns.
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
        ' Only the owner ends the diagnostics. When nested, In_progress stays True, so the outer
        ' handler's later lines still reach the results box.
        If uOp.Event_ = "btnDiagnostic_first_run_Click" Then
            uOp.Diagnostics.In_progress = False
            uOp.Event_ = ""
        End If

    End Sub
    Private Sub btnDiagnostic_first_run_MouseHover(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_first_run.MouseHover

        txtCon_help.Text = "When " & uApp.Short_name & _
        " first runs, I will check that I am fully installed, such as, that files needed exist," & _
        " and in the right place. You can re-check this here."

    End Sub
    ''' <summary>
    ''' Context_sensitive_help_set replaces the hover text shown while the pointer was over the
    ''' button.
    ''' </summary>
    Private Sub btnDiagnostic_first_run_MouseLeave(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_first_run.MouseLeave

        Context_sensitive_help_set()

    End Sub
    ''' <summary>
    ''' Runs Diagnostic_all_tables over a 46-step progress bar. On success it stamps the memory
    ''' check date, shows it on the label and marks the user preferences as changed.
    ''' </summary>
    Private Sub btnDiagnostic_check_memory_structure_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_memory_structure.Click
        Dim uLoc As New udtLocals()

        If uOp.Event_ = "" Then
            uOp.Event_ = "btnDiagnostic_check_memory_structure_Click"
            uApp.Progressbar_step = 0
        End If

        uLoc.Subr = "Diagnostic check memory structure"
        uLoc.Status = "Initiation"
        Statuslabel1_set("Running system wide memory diagnostic tests.", Drawing.Color.Red, Drawing.FontStyle.Bold)
        Log_write(uLoc, 2, False)
        uLoc.Continue_ = True
        uLoc.Msg = ""
        uLoc.Error_count = 0
        uLoc.Success = udtBoolean_extended.Null
        uApp.Progressbar_show = True
        ' Unlike the first-run handler, the total and the step are always overwritten. When nested
        ' under check all, the progress count restarts at 0 of 46.
        uApp.Progressbar_steps_total = 46
        uApp.Progressbar_step = 0
        uOp.Diagnostics.In_progress = True
        txtDiagnostic_result_append("Running system wide memory diagnostic tests." & vbCrLf & vbCrLf)
        uLoc.Action = "Main start"

        ' Both table flags are set before the call and are cleared only by the owner of the event
        ' at the end.
        uOp.Diagnostics.All_tables_in_progress = True
        uOp.Diagnostics.All_tables_done = False

        txtDiagnostic_result.Focus()

        uLoc.Action = "Call Diagnostic all tables"
        Diagnostic_all_tables("")
        uOp.Subr = uLoc.Subr
        ' Error_count is still 0 here, so this test is decided by the token, by uOp.Success from
        ' Diagnostic_all_tables, by the error number and by termination.
        If uOp.Event_ = "" Or uLoc.Error_count > 0 Or (Not uOp.Success) Or uError.Number <> 0 Or _
        uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Error_count = uLoc.Error_count + 1
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            ' uOp.Success is reset right after it is read, so a True left by the called routine
            ' cannot be mistaken for this handler's result. The handler's own value is set near
            ' the end.
            uOp.Success = False
            ' Date.Today carries no time of day. The label shows it through Date_format_fn.
            uApp.Memory_check_completed_date = Date.Today
            uUser.Preferences_changed = True
            lblDiagnostic_memory_check.Text = Date_format_fn(uApp.Memory_check_completed_date, False)
        End If

        If uOp.Event_ = "" Or uLoc.Error_count <> 0 Or uError.Number <> 0 Or _
        uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Success = udtBoolean_extended.False_
        End If

        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            uLoc.Status = "Completion"
        End If

        If uLoc.Error_count > 0 Or (uLoc.Status = "Cancelled" Or uLoc.Status = "Failed") _
        Or uLoc.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or _
        uError.Number <> 0 Or uApp.Terminating > 0 Then
            uLoc.Success = udtBoolean_extended.False_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check failed." & vbCrLf)
        Else
            uLoc.Success = udtBoolean_extended.True_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check completion." & vbCrLf)
        End If
        Log_write(uLoc, 2, False)
        ' uOp.Subr is set only when a caller name is recorded, and it is emptied again a few lines
        ' further down.
        If uOp.Called_from <> "" Then uOp.Subr = uLoc.Subr
        uOp.Called_from = ""
        Statuslabel1_set("", False)
        uApp.Progressbar_show = False
        ToolStripProgressBar1_set(True)
        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
        If uOp.Event_ = "btnDiagnostic_check_memory_structure_Click" Then
            uOp.Diagnostics.All_tables_in_progress = False
            uOp.Diagnostics.In_progress = False
            uOp.Event_ = ""
        End If

    End Sub
    Private Sub btnDiagnostic_check_memory_structure_MouseHover(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_memory_structure.MouseHover

        txtCon_help.Text = uApp.Short_name & " can do a detailed check of my own" & _
        " memory; the structure, and the contents, such as the sample data; and" & _
        " repair these."

    End Sub
    Private Sub btnDiagnostic_check_memory_structure_MouseLeave(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_memory_structure.MouseLeave

        Context_sensitive_help_set()

    End Sub
    ''' <summary>
    ''' Runs three checks in a fixed order: environment dump, first run, then memory structure. Each
    ''' one runs only if the one before it succeeded. For example, if the first run fails, the
    ''' memory check never runs, Error_count ends at 1 and the result is "check failed."
    ''' </summary>
    Private Sub btnDiagnostic_check_all_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_all.Click
        Dim uLoc As New udtLocals()

        ' Claiming the token here means that each nested handler finds it non-empty. They then
        ' skip their own claim and their own release.
        If uOp.Event_ = "" Then
            uOp.Event_ = "btnDiagnostic_check_all_Click"
            uApp.Progressbar_step = 0
        End If

        uLoc.Subr = "Diagnostic check all"
        uLoc.Status = "Initiation"
        Log_write(uLoc, 2, False)
        uOp.Subr = uLoc.Subr
        uLoc.Continue_ = True
        uLoc.Error_count = 0
        uLoc.Success = udtBoolean_extended.Null
        uOp.Diagnostics.In_progress = True
        uApp.Progressbar_show = True
        ' This total holds only until the memory check runs, which sets 46 steps and restarts at
        ' step 0.
        uApp.Progressbar_steps_total = 6
        txtDiagnostic_result_append("Running system wide all diagnostic tests." & _
        vbCrLf & vbCrLf)
        uLoc.Status = ""
        uLoc.Action = "Main start"

        txtDiagnostic_result.Focus()

        uLoc.Action = "btnDiagnostic_environment_dump_Click"
        ' The handlers are called directly with Nothing for sender and event arguments.
        btnDiagnostic_environment_dump_Click(Nothing, Nothing)
        uOp.Subr = uLoc.Subr
        If uOp.Event_ = "" Or uLoc.Error_count > 0 Or (Not uOp.Success) Or uError.Number <> 0 Or _
        uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Error_count = uLoc.Error_count + 1
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            ' After each step's result is read, uOp.Success is cleared, so the next step's result
            ' is its own.
            uOp.Success = False

            uLoc.Action = "btnDiagnostic_first_run_Click"
            btnDiagnostic_first_run_Click(Nothing, Nothing)
            uOp.Subr = uLoc.Subr
            If uOp.Event_ = "" Or uLoc.Error_count > 0 Or (Not uOp.Success) Or _
            uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                uLoc.Error_count = uLoc.Error_count + 1
                uLoc.Status = "Failed"
                uLoc.Success = udtBoolean_extended.False_
            Else
                uOp.Success = False

                uLoc.Action = "btnDiagnostic_check_memory_structure_Click"
                btnDiagnostic_check_memory_structure_Click(Nothing, Nothing)
                uOp.Subr = uLoc.Subr
                If uOp.Event_ = "" Or uLoc.Error_count > 0 Or (Not uOp.Success) Or _
                uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Debugger.Break()
                    uLoc.Error_count = uLoc.Error_count + 1
                    uLoc.Status = "Failed"
                    uLoc.Success = udtBoolean_extended.False_
                Else
                    uOp.Success = False
                End If
            End If
        End If

        ' Once any nested step has failed, Error_count is at least 1, so the result is forced to
        ' False_ here.
        If uLoc.Error_count <> 0 Or uOp.Event_ = "" Or uError.Number <> 0 Or _
        uApp.Terminating > 0 Then
            Debugger.Break()
            uLoc.Success = udtBoolean_extended.False_
        End If
        uLoc.Action = uLoc.Subr

        If uLoc.Status = "Cancelled" Or uLoc.Status = "Failed" Then
            uLoc.Status = "Failed"
            uLoc.Success = udtBoolean_extended.False_
        Else
            uLoc.Status = "Completion"
        End If

        If uLoc.Error_count > 0 Or (uLoc.Status = "Cancelled" Or uLoc.Status = "Failed") _
        Or uLoc.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or _
        uError.Number <> 0 Or uApp.Terminating > 0 Then
            uLoc.Success = udtBoolean_extended.False_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check failed.")
        Else
            uLoc.Success = udtBoolean_extended.True_
            txtDiagnostic_result_append(uLoc.Subr & Space(1) & "check completion." & vbCrLf)
        End If
        Log_write(uLoc, 2, False)
        uOp.Subr = uLoc.Subr
        uOp.Called_from = ""
        uOp.Subr = ""
        Statuslabel1_set("", False)
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
        ' The progress bar is hidden only by the owner. A nested call leaves it to the outer
        ' event.
        If uOp.Event_ = "btnDiagnostic_check_all_Click" Then
            uApp.Progressbar_show = False
            uOp.Diagnostics.In_progress = False
            uOp.Event_ = ""
        End If

    End Sub
    Private Sub btnDiagnostic_check_all_MouseHover(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_all.MouseHover

        txtCon_help.Text = uApp.Short_name & " will each of the three above checks."

    End Sub
    Private Sub btnDiagnostic_check_all_MouseLeave(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_check_all.MouseLeave

        Context_sensitive_help_set()

    End Sub
    Private Sub btnDiagnostic_clear_results_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_clear_results.Click

        txtDiagnostic_result.Clear()

    End Sub
    Private Sub btnDiagnostic_clear_results_MouseHover(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_clear_results.MouseHover

        txtCon_help.Text = "Clear the results box."

    End Sub
    Private Sub btnDiagnostic_clear_results_MouseLeave(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnDiagnostic_clear_results.MouseLeave

        Context_sensitive_help_set()

    End Sub
    ''' <summary>
    ''' Appends only while diagnostics are in progress. The caret moves to the end and the box
    ''' scrolls there so the newest line is visible. Me.Refresh runs even when nothing is appended,
    ''' so the form repaints during a long run that blocks the message loop.
    ''' </summary>
    Public Sub txtDiagnostic_result_append(ByVal tString As String)

        If uOp.Diagnostics.In_progress = True Then
            txtDiagnostic_result.Text = txtDiagnostic_result.Text & tString
            txtDiagnostic_result.Select(txtDiagnostic_result.Text.Length, 0)
            txtDiagnostic_result.ScrollToCaret()
        End If
        Me.Refresh()

    End Sub
#End Region

#Region "tabPassword"

    ''' <summary>
    ''' Resets the login fields and leaves OK disabled until one of the LostFocus handlers below
    ''' enables it. The result is always reported as success.
    ''' </summary>
    Private Sub tabPassword_preparation()
        Dim uLoc As New udtLocals

        uLoc.Subr = "tabPassword preparation"
        uLoc.Status = "Initiation"

        Statuslabel1_set("Loading...", False)
        Form_minimum_size()
        uOp.Subr = uLoc.Subr

        '-----------------
        '   Preparation
        '-----------------
        uUser.Cancel = False

        '-----------------
        '   Main start
        '-----------------
        uLoc.Action = "Main start"

        '-----------------
        '   Set form elements
        '-----------------
        uLoc.Action = "Set form elements"
        txtPw_username.Enabled = True
        txtPw_username.Text = ""
        txtPw_password.Enabled = True
        txtPw_password.Text = ""
        btnPw_okay.BackColor = uApp.Colours.Okay
        btnPw_okay.Enabled = False
        btnPw_cancel.BackColor = uApp.Colours.Cancel
        txtPw_username.Focus()

        uLoc.Success = udtBoolean_extended.True_
        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
    ''' <summary>
    ''' The username "." or "logout" (in any letter case) enables OK at once, with no password
    ''' needed. It also clears administrator mode on leaving the box, before OK is pressed.
    ''' </summary>
    Private Sub txtPw_username_LostFocus(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtPw_username.LostFocus

        If txtPw_username.Text <> "" Then
            txtPw_password.Enabled = True

            '------------------------
            '   Effect a logout
            '------------------------
            If txtPw_username.Text = "." Or LCase(txtPw_username.Text) = "logout" Then
                btnPw_okay.Enabled = True
                btnPw_okay.Focus()
                uOp.Administer = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Any non-empty password enables OK. Whether the login is accepted is decided only when OK is
    ''' clicked.
    ''' </summary>
    Private Sub txtPw_password_LostFocus(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtPw_password.LostFocus

        If txtPw_password.Text <> "" Then
            btnPw_okay.Enabled = True
            btnPw_okay.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Compares the typed username and password with values produced by Encrypt_it_fn. A match
    ''' turns on administrator mode and shows the extra tabs, menu item and controls. Anything else
    ''' hides them, and it either logs out or reports a failed attempt. Either way the fields are
    ''' cleared and the last tab is selected again.
    ''' </summary>
    Private Sub btnPw_okay_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnPw_okay.Click
        Dim uLoc As New udtLocals
        Dim encrypted_username As String
        Dim encrypted_password As String

        uLoc.Subr = "btnPw_okay_Click"
        uOp.Event_ = uLoc.Subr

        uLoc.Msg = "admin@support.example"
        uLoc.Msg = uLIS.Support_email
        uLoc.Msg = "<ENCRYPTED_ADMIN_USERNAME>"
        encrypted_username = clsEncrypt.Encrypt_it_fn(uLoc.Msg, False, 0)
        ' After each Encrypt_it_fn call, uOp.Success is reset, so a value from that call is not
        ' read later as this click's result.
        uOp.Subr = uLoc.Subr
        uOp.Success = False
        uLoc.Msg = "<ADMIN_PASSWORD>"
        uLoc.Msg = "<ENCRYPTED_ADMIN_PASSWORD>"
        encrypted_password = clsEncrypt.Encrypt_it_fn(uLoc.Msg, False, 0)
        uOp.Subr = uLoc.Subr
        uOp.Success = False

        ' Typed text is compared with the Encrypt_it_fn output for both values. Both must match
        ' for administrator mode; any other input takes the hide path. A value that does not
        ' decrypt is "", which no login matches.
        If encrypted_username <> "" And txtPw_username.Text = encrypted_username And txtPw_password.Text = _
        encrypted_password Then
            ' Administrator mode is recorded in uOp.Administer, and uOp.Called_from names this
            ' click before the tabs are shown.
            uLoc.Action = "Enable administrator priveledges"
            uOp.Administer = True
            uOp.Called_from = uLoc.Subr

            uLoc.Action = "Show all menu items"
            EnterRegistrationCodeToolStripMenuItem.Visible = True

            uLoc.Action = "Show tabs"
            tabControl_main_tabs_show()
            uOp.Subr = uLoc.Subr
            uOp.Success = False

            uLoc.Action = "Show form elements"
            ' The help box is narrowed to make room for the More button. For example, a form 800
            ' wide with a 75-wide button gives 800 - 75 - 30 = 695.
            txtCon_help.Width = Me.Width - btnContext_more.Width - 30
            btnContext_more.Visible = True
            btnSettings_diagnostic.Visible = True

            uLoc.Msg = "Administrator successfully logged in."
        Else
            uLoc.Action = "Hide all menu items"
            ' Outside administrator mode, the registration menu item stays visible only while the
            ' copy is unregistered.
            EnterRegistrationCodeToolStripMenuItem.Visible = Not _
            uReg.Registered

            uLoc.Action = "Hide form elements"
            btnSettings_diagnostic.Visible = False

            uLoc.Action = "Hide tabs"
            tabControl_main_tabs_hide()
            uOp.Subr = uLoc.Subr
            uOp.Success = False

            ' A logout takes this same branch. Only a login that does not match and is not "." or
            ' "logout" gives a beep and the failure message.
            If txtPw_username.Text = "." Or LCase(txtPw_username.Text) = "logout" Then
                uLoc.Msg = "Administrator successfully logged out."
            Else
                Beep()
                uLoc.Msg = "Administration login attempt failed."
            End If
            uOp.Administer = False
        End If

        ' The fields are cleared in both branches, so typed credentials do not stay in the boxes.
        txtPw_username.Text = ""
        txtPw_password.Text = ""

        uLoc.Action = "Return to previous tab"
        ' With no last tab recorded, the password tab stays selected.
        If uUser.Tab_last <> "" Then tabControl_main.SelectTab(uUser.Tab_last)

        ' Shown after the return, as the tab change resets the status.
        If uLoc.Msg <> "" Then
            Statuslabel1_set(uLoc.Msg, False)
        End If
        uOp.Success = False
        uOp.Event_ = ""

    End Sub
    ''' <summary>
    ''' Cancel leaves uOp.Administer as it is. It only flags the cancel, clears the fields and
    ''' returns to the last tab.
    ''' </summary>
    Private Sub btnPw_cancel_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles btnPw_cancel.Click

        uUser.Cancel = True

        txtPw_username.Text = ""
        txtPw_password.Text = ""

        If uUser.Tab_last <> "" Then tabControl_main.SelectTab(uUser.Tab_last)

    End Sub
#End Region

#Region "tabMemory_query"
    ''' <summary>
    ''' Fills the time, sub-routine and action lists, but only a list that is still empty, so
    ''' calling this again does not duplicate entries. The sub-routine and action lists come from
    ''' SELECT DISTINCT queries on the log table, run through Database_general, which fills
    ''' uMemory.Dataset and Rows_affected. If a query fails, control jumps straight to the result
    ''' step at finished.
    ''' </summary>
    Private Sub tabMemory_query_preparation()
        Dim uLoc As New udtLocals
        Dim i As Integer, j As Integer

        uLoc.Subr = "tabMemory_query preparation"
        uOp.Subr = uLoc.Subr
        uOp.Called_from = uLoc.Subr
        Statuslabel1_set("Loading...", False)
        Stop
        uLoc.Error_count = 0
        uOp.Subr = uLoc.Subr

        uLoc.Action = "Main start"

        uLoc.Action = "Set form elements"
        '   Time
        If cboMemory_query_time.Items.Count = 0 Then
            cboMemory_query_time.Items.Add("First time")
            cboMemory_query_time.Items.Add("Last time")
        End If

        '   Subr
        If cboMemory_query_subr.Items.Count = 0 Then
            uMemory.Table_name = uTables.Log
            uMemory.Cmd_str = "SELECT DISTINCT Subr FROM " & uMemory.Table_name

            Database_general(uMemory)
            uOp.Subr = uLoc.Subr
            ' A failed query counts an error and skips the remaining lists, including the default
            ' time selection.
            If Not uOp.Success Then
                Debugger.Break()
                uLoc.Error_count = uLoc.Error_count + 1
                uLoc.Success = udtBoolean_extended.False_
                GoTo finished
            End If
            uOp.Success = False

            ' When no rows come back, Rows_affected is 0 and the loop does not run. AndAlso stops
            ' a NULL from reaching the empty-string comparison. Both NULL and empty values are
            ' left out of the list.
            For i = 0 To uMemory.Rows_affected - 1
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(i)("Subr")) _
                AndAlso uMemory.Dataset.Tables(uMemory.Table_name).Rows(i)("Subr") _
                <> "" Then _
                cboMemory_query_subr.Items.Add(uMemory.Dataset.Tables( _
                uMemory.Table_name).Rows(i)("Subr"))
            Next i
        End If

        '   Action
        If cboMemory_query_action.Items.Count = 0 Then
            uMemory.Table_name = uTables.Log
            uMemory.Cmd_str = "SELECT DISTINCT Action FROM " & uMemory.Table_name

            Database_general(uMemory)
            uOp.Subr = uLoc.Subr
            If Not uOp.Success Then
                Debugger.Break()
                uLoc.Error_count = uLoc.Error_count + 1
                uLoc.Success = udtBoolean_extended.False_
                GoTo finished
            End If
            uOp.Success = False

            For j = 0 To uMemory.Rows_affected - 1
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(j)("Action")) _
                AndAlso uMemory.Dataset.Tables(uMemory.Table_name).Rows(j)("Action") _
                <> "" Then _
                cboMemory_query_action.Items.Add(uMemory.Dataset.Tables( _
                uMemory.Table_name).Rows(j)("Action"))
            Next j
        End If

        '   Time
        If cboMemory_query_time.Items.Count > 0 Then
            ' Choosing the first entry, "First time", can raise SelectedIndexChanged. That handler
            ' forwards to the action list's handler.
            cboMemory_query_time.SelectedIndex = 0
        End If

finished:
        ' Success also needs a non-empty uOp.Event_. This routine does not set it, so it depends
        ' on an event already held by its caller.
        If uOp.Event_ = "" Or uLoc.Error_count <> 0 Or uError.Number <> 0 Or _
        uApp.Terminating <> 0 Then
            Debugger.Break()
            uLoc.Success = udtBoolean_extended.False_
        Else
            uLoc.Success = udtBoolean_extended.True_
        End If

        uOp.Subr = ""
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
    ''' <summary>
    ''' Does nothing while uApp.App_name is empty. Otherwise it sets uOp.Subr and clears it again.
    ''' </summary>
    Private Sub rdoMemory_query_when_CheckedChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles rdoMemory_query_when.CheckedChanged

        If uApp.App_name = "" Then Return

        uOp.Subr = "Memory query"

        uOp.Subr = ""
    End Sub
    Private Sub rdoMemory_query_when_KeyUp(ByVal sender As Object, _
    ByVal k As System.Windows.Forms.KeyEventArgs) _
    Handles rdoMemory_query_when.KeyUp

        Stop
        Key_handle(k)
    End Sub
    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so the work runs only when the button
    ''' becomes checked. It enables the time list and reloads the sub-routine list, sorted.
    ''' </summary>
    Private Sub rdoMemory_query_how_many_CheckedChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles rdoMemory_query_how_many.CheckedChanged
        Dim i As Integer
        Dim uLoc As New udtLocals
        Stop
        Dim uSearch As New udtSearch
        Stop

        If rdoMemory_query_how_many.Checked Then
            uLoc.Subr = "rdoMemory_query_how_many_CheckedChanged"
            ' Takes the event token only if it is free, and gives it back at the end only if this
            ' handler took it.
            If uOp.Event_ = "" Then uOp.Event_ = uLoc.Subr
            cboMemory_query_time.Enabled = True
            ' The list is loaded afresh, so the sub-routines from the preparation are not doubled.
            cboMemory_query_subr.Items.Clear()

            uMemory.Table_name = uTables.Log
            ' The vbCr characters act as whitespace between the SQL clauses.
            uMemory.Cmd_str = "SELECT DISTINCT Subr" & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "FROM " & uMemory.Table_name & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Subr"
            Database_general(uMemory)

            For i = 0 To uMemory.Rows_affected - 1
                uSearch.Keyword = "Subr"
                ' Only NULL is skipped here. Unlike the preparation routine, empty strings are
                ' added to the list.
                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(i) _
                (uSearch.Keyword)) Then
                    uLoc.Action = "Dataset read"
                    If uApp.Debug Then _
                    uLoc.Msg = CStr(uMemory.Dataset.Tables( _
                    uMemory.Table_name).Rows(i)(uSearch.Keyword))
                    cboMemory_query_subr.Items.Add(uMemory.Dataset.Tables( _
                    uMemory.Table_name).Rows(i)(uSearch.Keyword))
                End If
            Next i
            If uOp.Event_ = uLoc.Subr Then uOp.Event_ = ""
        End If
    End Sub
    ''' <summary>
    ''' Changing the time selection reruns the action list's handler with the same sender and event
    ''' arguments.
    ''' </summary>
    Private Sub cboMemory_query_time_SelectedIndexChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles cboMemory_query_time.SelectedIndexChanged

        cboMemory_query_action_SelectedIndexChanged(sender, e)

    End Sub
#End Region

End Class
