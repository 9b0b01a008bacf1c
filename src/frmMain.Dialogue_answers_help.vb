' Closes the shared top dialogue on frmMain, manages the context-sensitive help box, and prepares
' the first-run wizard tab. When OK or Cancel is pressed, the handler records the result in
' uDialogue, hides the dialogue panel, shows the help panel again, then picks a follow-up step by
' matching uDialogue.Called_from. Branches either call a follow-up routine, raise
' uApp.Terminating, or close the form. Afterwards the dialogue is cleared, changed preferences are
' written, and startup resumes in frmMain_Load_part_02 unless termination was requested. Help
' handlers swap txtCon_help text on hover and restore the tab's default text on leave.
Option Explicit On

Imports System.Security.AccessControl

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has no Handles clause, so it runs only when other code calls it. Active is set to False
    ''' before the follow-up routines run, so a routine that opens a new dialogue sets it True
    ''' again; the GoTo Exit_sub checks use that to leave the new dialogue in place.
    ''' </summary>
    Sub Top_dialogue_okay_button_Click_handler()

        'Called from any dialogue's okay button
        Dim uLoc As New udtLocals
        uLoc.Subr = "Top dialogue_okay_button_Click_handler"
        uOp.Subr = uLoc.Subr
        uLoc.Success = udtBoolean_extended.False_

        uDialogue.Active = False
        uDialogue.Dialogue_result = DialogResult.OK

        Select Case uDialogue.Dialogue_type
            Case udtDialogue_types.Combo_box
                ' Both the trimmed text and the list index are kept; an index of -1 means no list
                ' item is selected.
                uDialogue.Response_str = Trim(Top_dialogue_cboResponse.Text)
                uDialogue.Response_num = Top_dialogue_cboResponse.SelectedIndex
                If uDialogue.Response_str = "" Or uDialogue.Response_num = -1 Then
                    'Should not be possible.
                    Stop
                End If
            Case udtDialogue_types.Memory_query
                uDialogue.Response_str = Nothing 'No response
            Case udtDialogue_types.Password
                uDialogue.Response_str = Nothing 'No response
            Case udtDialogue_types.ProgressBar
                'Response in class variables.
            Case udtDialogue_types.Text_box
                uDialogue.Response_str = Trim(Top_dialogue_txtResponse.Text)
            Case udtDialogue_types.Okay_only, udtDialogue_types.Okay_cancel, udtDialogue_types.Yes_no
                ' The answer is the button itself: OK (Yes) here, Cancel (No) in the Cancel handler.
            Case Else
                Stop
        End Select

        uLoc.Action = "Hide top dialogue"
        ' Collapsing Panel1 hides the dialogue and expanding Panel2 shows the help, so the
        ' help-size rule called below uses its dialogue-hidden threshold of 700 characters.
        top_split_container.Panel1Collapsed = True
        ' The help panel shows, as in First_run_wizard_set.
        top_split_container.Panel2Collapsed = False
        tabControl_main.Enabled = True
        uDialogue.Active = False

        btnContext_more.Visible = True
        Context_sensitive_help_set()

        uOp.Subr = uLoc.Subr

        uLoc.Action = "Some question"
        ' Called_from must match the caller's string exactly, or the Else branch is taken.
        Select Case uDialogue.Called_from
            Case "Detect operating system"
                ' Terminating is a counter, not a flag: any value above zero makes the end of this
                ' method close the form instead of resuming startup.
                uApp.Terminating += 1 '0.1.0.6

            Case "App_revision upgrade" '0.0.3.1
                Stop 'NOTE: Why is this needed?

            Case "Check run count"

                Run_count_check_after_dialogue_tab()

            Case "Check run count local"
                Run_count_check_local_after_dialogue_tab()

            Case "Database general" '0.0.3.1
                uApp.Terminating += 1 'NOTE: Is this necessary

            Case "Environment dump"
                'Nothing to do.

            Case "Error display" '0.0.3.9
                uApp.Terminating += 1

            Case "First run check resources"

                uApp.Terminating += 1 '0.0.4.1

            Case "First run make folders"
                uApp.Terminating += 1

            Case "Preferences load" 'Check call - load_preferences
                ' InStr returns 0 when the phrase is absent, so only the not-latest-version prompt
                ' leads to termination here.
                If InStr(uDialogue.Prompt, "This is not the latest version of ") > 0 Then
                    uApp.Terminating += 1
                Else
                    Stop
                End If

            Case "Registration"
                uReg.Message_reported = True
                ' If Register opened another dialogue, Active is True again and the jump skips
                ' Dialogue_clear and the startup resumption so that dialogue stays open.
                Register(uDialogue.Response_str)
                If uDialogue.Active Then GoTo Exit_sub

            Case "Register"
                'Register called from Register and Registration.
                uReg.Message_reported = True

            Case "Registration request email"
                'Nothing to do.
            Case "Registration validate email"
                ' Terminates when the prompt holds both invalid-email phrases, or when the entered
                ' address is empty; otherwise the address is stored and a registration request is
                ' sent.
                If (InStr(uDialogue.Prompt, "The submitted email") > 0 And InStr(uDialogue.Prompt, "was determined to be invalid.") > 0) Or _
                    uDialogue.Response_str = "" Then
                    uApp.Terminating += 1 '0.0.9.6
                Else
                    uReg.Email_address = uDialogue.Response_str
                    Registration_request()
                    uOp.Subr = uLoc.Subr
                    If uDialogue.Active Then GoTo Exit_sub

                End If

            Case "Version check"

                Version_check_after_dialogue_tab()

            Case "Enter registration code"

                uReg.Message_reported = True
                Register(uDialogue.Response_str)
                ' As after "Registration": a dialogue opened by Register keeps its state.
                If uDialogue.Active Then GoTo Exit_sub

            Case "Form load"
                uApp.Terminating += 1 'Form Load failed. Terminate.

            Case Else
                ' A prompt with this placeholder text closes the form at once; any other unknown
                ' caller name is kept in uLoc.Msg and, if not empty, copied to the clipboard.
                If uDialogue.Prompt = "Please ensure that uDialogue.Called_from is set." Then
                    uApp.Terminating += 1
                    Close()
                Else
                    uLoc.Msg = uDialogue.Called_from
                End If
                If Not uDialogue.Called_from = "" Then Clipboard_copy_to(uDialogue.Called_from)

                Stop
        End Select

        ' Runs only after the dispatch above, because several branches still read uDialogue.Prompt
        ' and Response_str.
        Dialogue_clear(False)
        If uUser.Preferences_changed Then Preferences_write()

        uOp.Subr = uLoc.Subr

        ' With no termination requested, three progress steps are added and startup resumes, with
        ' uOp.Called_from naming this handler as the caller.
        If uApp.Terminating = 0 Then
            uApp.Progressbar_steps_total += 3
            uOp.Called_from = uLoc.Subr
            frmMain_Load_part_02()
            uOp.Subr = uLoc.Subr
        Else
            Close()
        End If

' Reached directly when a follow-up opened a new dialogue; uOp.Subr always ends empty.
Exit_sub:
        uOp.Subr = uLoc.Subr
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Follows the same steps as the okay handler, but the response is always Nothing and any
    ''' caller name not listed closes the form.
    ''' </summary>
    Sub Top_dialogue_cancel_button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cancel_button.Click
        Dim uLoc As New udtLocals
        uOp.Event_ = "Top dialogue_cancel_button_Click"
        uLoc.Subr = uOp.Event_
        uOp.Subr = uLoc.Subr

        uDialogue.Active = False
        uDialogue.Dialogue_result = DialogResult.Cancel
        uDialogue.Response_str = Nothing

        top_split_container.Panel1Collapsed = True
        top_split_container.Panel2Collapsed = False
        tabControl_main.Enabled = True
        Context_sensitive_help_set()

        uOp.Subr = uLoc.Subr
        uDialogue.Active = False

        uLoc.Action = "Do something..."
        Select Case uDialogue.Called_from
            Case "Detect environment"

                'Unable to go online (kill switch).
                If uDialogue.Alert = udtAlert_types.Critical Then uApp.Terminating += 1 '0.0.4.7

            Case "Check run count"
                Run_count_check_after_dialogue_tab()
            Case "Check run count local"
                Run_count_check_local_after_dialogue_tab()
            Case "Error display"
                'Nothing to do.
            Case "Registration"
                uReg.Message_reported = True
                ' Closes once the trial start date is 30 or more days before today: 30 days back
                ' gives 30 and closes, 29 days back gives 29 and keeps the form open.
                If DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, System.DateTime.Today) >= 30 Then Close()
            Case "Enter registration code"
                uReg.Message_reported = True
            Case "Registration validate email"
                Close()
            Case Else
                uLoc.Msg = uDialogue.Called_from
                Close()
        End Select

        Dialogue_clear(False)
        If uUser.Preferences_changed Then Preferences_write()

        uOp.Subr = uLoc.Subr

        If uApp.Terminating = 0 Then
            uApp.Progressbar_steps_total += 3
            uOp.Called_from = uLoc.Subr
            frmMain_Load_part_02()
        Else
            Close()
        End If
        uOp.Subr = uLoc.Subr

        uOp.Subr = uLoc.Subr
        ' Both trace fields are emptied so the next handler starts with no leftover names.
        uOp.Subr = ""
        uOp.Event_ = ""

    End Sub
    Private Sub Top_dialogue_cancel_button_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cancel_button.MouseHover
        ' MouseLeave restores the tab's default text through Context_sensitive_help_set.
        txtCon_help.Text = "Click the Cancel button to cancel this choice."
    End Sub

    Private Sub Top_dialogue_cancel_button_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cancel_button.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub grpCon_help_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpCon_help.MouseHover
        ' Hovering the help group or its text box shows the general default text rather than the
        ' tab's text.
        txtCon_help.Text = uCon_help.Default_
    End Sub

    Private Sub grpCon_help_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpCon_help.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub txtCon_help_MouseHover(sender As Object, e As System.EventArgs) Handles txtCon_help.MouseHover
        txtCon_help.Text = uCon_help.Default_
    End Sub

    Private Sub txtCon_help_MouseLeave(sender As Object, e As System.EventArgs) Handles txtCon_help.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub txtCon_help_MouseWheel(sender As Object, e As MouseEventArgs) Handles txtCon_help.MouseWheel
        Try
            ' Math.Sign turns any wheel delta into one point up or down, and Int drops fractions,
            ' so 9.75 scrolled up becomes 10. Shrinking from size 1 gives 0, which the Font
            ' constructor rejects; the empty Catch then leaves the font unchanged.
            txtCon_help.Font = New Font(txtCon_help.Font.Name, Int(txtCon_help.Font.Size + Math.Sign(e.Delta)))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called_from is set before the shared routine runs, so that routine can tell a button click
    ''' started it.
    ''' </summary>
    Private Sub btnContext_more_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContext_more.Click
        'Purpose: These steps add 'common code' functionality to the sub as it uses:
        '   Called_from objects
        '   'Flow control'
        uOp.Called_from = "btnContext_more_Click"
        '<Flow control>
        Context_more_click()
        '</Flow control>
    End Sub

    Private Sub btnContext_more_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContext_more.MouseHover
        txtCon_help.Text = "Expand the context sensitive help window to show more information."
    End Sub

    Private Sub btnContext_more_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContext_more.MouseLeave
        Context_sensitive_help_set()
    End Sub

#Region "Context sensitive help"
    ''' <summary>
    ''' Returns early when no tab is selected or the app or form is still initialising. Otherwise it
    ''' maps the selected tab to its default help text and then widens the help area if the text is
    ''' long.
    ''' </summary>
    Sub Context_sensitive_help_set()
        Dim uLoc As New udtLocals
        If tabControl_main.SelectedIndex = -1 Then
            'Form has been prepared. Do nothing.
            Exit Sub
        End If
        If uApp.Debug Then uLoc.Msg = tabControl_main.SelectedTab.Name

        If IsNothing(tabControl_main.SelectedTab.Name) Then Exit Sub

        If uApp.Initialising Or uOp.Form_initialising Then Exit Sub

        uLoc.Subr = "Context sensitive help set"
        ' Cleared first so the Music and Play tabs, which have no help text, show an empty box.
        txtCon_help.Text = ""

        Select Case tabControl_main.SelectedTab.Name
            Case tabHome.Name
                txtCon_help.Text = uCon_help.Home_default
            Case tabAbout.Name
                txtCon_help.Text = uCon_help.About_default
            Case tabDiagnostic.Name
                txtCon_help.Text = uCon_help.Diagnostic_default
            Case tabPassword.Name
                txtCon_help.Text = uCon_help.Password_default
            Case tabMemory_query.Name
                txtCon_help.Text = uCon_help.Memory_query_default
            Case tabSettings.Name
                txtCon_help.Text = uCon_help.Settings_default
            Case tabSystem_information.Name
                txtCon_help.Text = uCon_help.System_information_default
            Case tabMusic.Name
            Case tabPlay.Name
            Case Else
                uLoc.Msg = tabControl_main.SelectedTab.Name
                Stop
                uLoc.Error_count += 1
                uLoc.Status = "Failed"
                uLoc.Success = udtBoolean_extended.False_
        End Select


        'Adjust size of context sensitive help textbox (grpCon_help).
        If top_split_container.Panel1Collapsed Then
            ' Example: with the dialogue hidden, 800 characters and a splitter at 120 move it to
            ' 165; with the dialogue shown, the threshold is 200 characters and the minimum is
            ' 150.
            If Len(txtCon_help.Text) > 700 Then
                If frmMain_splitcontainer.SplitterDistance < 165 Then frmMain_splitcontainer.SplitterDistance = 165
            End If
        Else
            If Len(txtCon_help.Text) > 200 Then
                If frmMain_splitcontainer.SplitterDistance < 150 Then frmMain_splitcontainer.SplitterDistance = 150
            End If
        End If

        uOp.Subr = ""
    End Sub

    Sub Context_more_click()
        Dim uLoc As New udtLocals

        uLoc.Msg = btnContext_more.Width
        uLoc.Msg = btnContext_more.Visible
        ' Does nothing while the more button is hidden, such as during a dialogue.
        If Not btnContext_more.Visible Then Exit Sub

        uLoc.Subr = "Context more click"
        Stop 'Check code (ported from Quick_start_more_click).
        uLoc.Msg = tabControl_main.SelectedTab.Name
        ' Known tabs have empty branches; a tab name not listed, including tabPlay, takes the Else
        ' branch and is marked as failed.
        Select Case tabControl_main.SelectedTab.Name
            Case tabHome.Name
            Case tabAbout.Name
            Case tabDiagnostic.Name
            Case tabPassword.Name
            Case tabMemory_query.Name
            Case tabSettings.Name
            Case tabSystem_information.Name
            Case tabMusic.Name
            Case Else
                uLoc.Msg = tabControl_main.SelectedTab.Name
                Stop
                uLoc.Error_count += 1
                uLoc.Status = "Failed"
                uLoc.Success = udtBoolean_extended.False_
        End Select
        uOp.Subr = ""
    End Sub
#End Region

    Private Sub tabFirst_run_wizard_preparation()
        Dim uLoc As New udtLocals

        uLoc.Subr = "tabFirst_run_wizard preparation"
        uOp.Subr = uLoc.Subr

        uLoc.Status = "Initiation"
        Statuslabel1_set("Loading...", False)
        Form_minimum_size() 'NOTE: Using the form's Min* properties results in screen distorions
        uLoc.Status = ""

        uLoc.Action = "Main start"

        '      Main start
        '------------------------------------------

        txtFRW.Width = grpFRW.Width - 115
        ' The text box follows the group's current size with fixed margins of 115 pixels across
        ' and 21 down.
        txtFRW.Height = grpFRW.Height - 21

        btnFirst_run_back.Visible = True
        btnFirst_run_next.Visible = True
        btnFirst_run_cancel.Visible = True

        ' Set just before the tab handler runs, so the check below sees "First run wizard set"
        ' only if that handler, or something it calls, changed it.
        uOp.Called_from = uLoc.Subr

        tabControl_top_SelectedIndexChanged(Nothing, Nothing)

        If Not uOp.Called_from = "First run wizard set" Then
            ' Adds 39 progress steps for the wizard setup before it runs; a failure is an empty
            ' event name, a false success flag, a non-zero error number or a termination request.
            uApp.Progressbar_steps_total += 39
            First_run_wizard_set(True)
            If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                uLoc.Status = "Failed"
                uLoc.Success = udtBoolean_extended.False_
            End If
            ' Reset so the flag left by First_run_wizard_set cannot be taken as this method's own
            ' result, which is set below.
            uOp.Success = False
        End If

        If uLoc.Status = "Failed" Then
            uLoc.Success = udtBoolean_extended.False_
        Else
            uLoc.Success = udtBoolean_extended.True_
        End If

        uOp.Subr = ""

        ' The result goes back to the caller through uOp.Success, since this Sub returns nothing.
        If uLoc.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub


End Class
