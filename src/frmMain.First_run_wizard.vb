' Runs the first run wizard on the main form. First_run_wizard_set draws the step held in
' uUser.First_run_wizard_step into txtFRW and sets the layout and buttons to match. The Back and
' Next handlers move that step down or up, save it at once with Preferences_write_one, then redraw
' it. Next also ends the wizard when its caption reads Start, and Cancel either leaves the wizard
' or closes the form. Calls report back through uOp: a callee sets uOp.Success True as it exits,
' and the caller checks it straight away and resets it to False. An empty uOp.Event_ counts as a
' failure, so these methods expect to run under an event handler that has set it.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic.ControlChars

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " First run wizard_set "
    ''' <summary>
    ''' Shows the wizard page for the current step when tShow is True, or collapses the wizard panel
    ''' when False. It reports its result through uOp.Success, which is True only if no error count,
    ''' error number or termination flag was seen.
    ''' </summary>
    Public Sub First_run_wizard_set(Optional ByVal tShow As Boolean = True)
        Dim uLocals As New udtLocals : uLocals.Subr = "First run wizard set"

        ' While the app is terminating, all drawing is skipped and the result is still reported as
        ' success, so callers do not count an error.
        If uApp.Terminating <> 0 Then uLocals.Success = udtBoolean_extended.True_ : GoTo exitnow
        uOp.Subr = uLocals.Subr
        uLocals.Action = "Initiation"
        ' Called_from is claimed only when it is empty, and it is released at exitnow only if this
        ' method claimed it.
        If uOp.Called_from = "" Then uOp.Called_from = uLocals.Subr
        Statuslabel1_set("Loading...", False)

        uLocals.Success = udtBoolean_extended.Null
        uLocals.Action = "Main start"

        uLocals.Action = "Set defaults"
        If tShow Then
            top_split_container.Enabled = True : top_split_container.Panel1Collapsed = False
            tabFirst_run_wizard.Enabled = True

            grpFRW.Enabled = True
            uLocals.Action = "Test uUser.First_run_wizard, or another wizard"
            ' The wizard shows while it is switched on or has never been completed, so a
            ' first-time user always gets it.
            If uUser.First_run_wizard Or Not uUser.First_run_wizard_completed Then ' Show this form as the first run wizard
                Statuslabel1_set("", False)

                If uUser.First_run_wizard_step > 1 Then btnFirst_run_back.Visible = True

                btnFirst_run_next.Enabled = True
                btnFirst_run_next.BackColor = uApp.Colours.Okay
                btnFirst_run_next.Text = "&Next"
                btnFirst_run_cancel.BackColor = uApp.Colours.Cancel

                txtFRW.Dock = DockStyle.None
                txtFRW.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right

                ' The box gets a fixed 21-pixel margin below the group's height, and anchoring on
                ' all four sides keeps that margin as the group resizes.
                txtFRW.Height = grpFRW.Height - 21

                ' The loading flag stays set until exitnow clears it, including on the failure
                ' paths that jump to completion.
                uUser.First_run_wizard_loading = True

                grpFRW.Text = "First Run Wizard:"
                ' The wizard tab is added back at the end of the tab control if an earlier step
                ' removed it.
                If Not tabControl_top.TabPages.Contains(tabFirst_run_wizard) Then tabControl_top.TabPages.Insert(tabControl_top.TabCount, tabFirst_run_wizard)
                tabControl_top.SelectedTab = tabFirst_run_wizard

                ' uOp.Subr was set to this method's name above, so a difference here means a call
                ' in between changed it; that call's result is checked and then cleared.
                If uOp.Subr <> uLocals.Subr Then
                    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion
                    uOp.Success = False
                End If

                uOp.Subr = uLocals.Subr

                ' Step 1 uses the full width for the wizard text. Later steps show the second
                ' panel and give the wizard two thirds of the width, e.g. 900 pixels wide gives a
                ' splitter at 600.
                If uUser.First_run_wizard_step <= 1 Then
                    top_split_container.Panel2Collapsed = True
                Else
                    top_split_container.Panel2Collapsed = False : top_split_container.SplitterDistance = CInt(top_split_container.Width * 2 / 3)
                End If

                Statuslabel1_set("", False)

                ' Str puts a leading space before non-negative numbers, so step 2 with a maximum
                ' of 5 gives "First run wizard step 2 of 5." with no doubled spaces.
                txtFRW.Text = "First run wizard step" & Str(uUser.First_run_wizard_step) & " of" & Str(uUser.First_run_wizard_max) & "." & CR & LF

                uLocals.Action = "Set defaults"
                ' Enter triggers Next and Escape triggers Cancel while the wizard is shown.
                Me.AcceptButton = btnFirst_run_next
                Me.CancelButton = btnFirst_run_cancel

                btnFirst_run_next.Focus()

                ' Each case adds its step's text after the header line and may widen the left
                ' splitter to a minimum width. Any step above 5 is treated as a failure.
                Select Case uUser.First_run_wizard_step
                    Case Is <= 1
                        ' Zero or a negative step is clamped to 1, so the saved preference
                        ' recovers from an out-of-range value.
                        If uUser.First_run_wizard_step < 1 Then uUser.First_run_wizard_step = 1
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        If frmMain_splitcontainer.SplitterDistance < 220 Then frmMain_splitcontainer.SplitterDistance = 220

                        ' tabControl_main_tabs_hide clears uOp.Subr as it exits, so it is set back
                        ' before the handshake check.
                        tabControl_main_tabs_hide()
                        uOp.Subr = uLocals.Subr
                        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion
                        uOp.Success = False

                        btnFirst_run_back.Visible = False
                        txtFRW.Text = txtFRW.Text & "Step 1, initial introduction to " & uApp.App_name & "."
                    Case 2
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        If frmMain_splitcontainer.SplitterDistance < 155 Then frmMain_splitcontainer.SplitterDistance = 155
                        txtFRW.Text = txtFRW.Text & "Introduction to Context Sensitive Help." & CR & LF
                        txtFRW.Text = txtFRW.Text & CR & LF
                        txtFRW.Text = txtFRW.Text & "The text box to my right is context-sensitive help. The help shown there depends on what you point to, or what you select." & CR & LF
                        txtFRW.Text = txtFRW.Text & "As you go through the rest of the first run wizard, keep pointing to items in the window to get information about what you're pointing to." & CR & LF
                        txtFRW.Text = txtFRW.Text & "You can also use a mouse scroll wheel, or two fingers on a track-pad, to change the context-sensitive help box text size." & CR & LF
                        ' This appends to the default help text each time step 2 is drawn, so
                        ' going back and forward adds it again.
                        uCon_help.Default_ &= "Try pointing to the items in this window, to see."
                        btnFirst_run_next.Focus()
                    Case 3
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        txtFRW.Text = txtFRW.Text & "Step 3."
                    Case 4
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        top_split_container.Panel2Collapsed = False : top_split_container.SplitterDistance = CInt(top_split_container.Width * 2 / 3)
                        txtFRW.Text = txtFRW.Text & "First run wizard step " & CStr(uUser.First_run_wizard_step) & " text."
                        ' The Next handler checks for this caption and, instead of redrawing,
                        ' calls Form_minimum_size and changes the caption to Start.
                        btnFirst_run_next.Text = "&Show me"
                    Case 5
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        If frmMain_splitcontainer.SplitterDistance < 155 Then frmMain_splitcontainer.SplitterDistance = 155
                        top_split_container.Panel2Collapsed = False : top_split_container.SplitterDistance = CInt(top_split_container.Width * 2 / 3)
                        txtFRW.Text = txtFRW.Text & CR & LF
                        txtFRW.Text = txtFRW.Text & "That's the end of the First Run Wizard." & CR & LF
                        txtFRW.Text = txtFRW.Text & "You can view the first run wizard again at any time by selecting the First Run Wizard button in " & tabSettings.Text & ", in the Edit menu." & CR & LF
                        txtFRW.Text = txtFRW.Text & "Click the Start button to close the First Run Wizard, and start using " & uApp.Short_name & "." & CR & LF
                        ' The Next handler checks for the Start caption to finish the wizard and
                        ' return to normal use.
                        btnFirst_run_next.Text = "&Start"

                    Case Else
                        uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
                        Stop
                        uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion
                End Select
            Else
                ' Reached when the wizard is switched off and was already completed: the wizard is
                ' marked finished at its last step and its panel is collapsed.
                uLocals.Action = "Another wizard is true"
                uUser.First_run_wizard = False
                uUser.First_run_wizard_step = uUser.First_run_wizard_max
                top_split_container.Panel1Collapsed = True
                Stop

                uLocals.Action = "Check what has focus"
                uLocals.Msg = Me.ActiveControl.Name
            End If

            ' Long wizard text, over 700 characters, makes the left splitter at least 165 pixels
            ' wide.
            If Len(txtFRW.Text) > 700 Then
                If frmMain_splitcontainer.SplitterDistance < 165 Then frmMain_splitcontainer.SplitterDistance = 165
            End If
        Else
            top_split_container.Panel1Collapsed = True
            ' The help panel shows, as Windows Forms shows the other panel; Mono's SplitContainer
            ' only hides the one collapsed, which step 1 may have left beside a collapsed Panel2.
            top_split_container.Panel2Collapsed = False
        End If
' Every path lands here except the early termination exit. It logs the outcome and sets
' uLocals.Success from the error counters and the shared flags.
completion:
        If uOp.Event_ = "" Or uLocals.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Success = udtBoolean_extended.False_ : uError.Count += 1
            ' Infinite_loop is called once either the local or the global error count reaches
            ' udtError.Infinite_loop_limit.
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)
        End If
        If uUser.First_run_wizard Then uLocals.Action = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) Else uLocals.Action = "Completion"

        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If
        If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then uLocals.Success = udtBoolean_extended.False_ Else uLocals.Success = udtBoolean_extended.True_
        Log_write(uLocals, 0, False)

        uOp.Subr = uLocals.Subr
        ' uOp.Success is read as the result of the last call made, and is reset to False only when
        ' that call succeeded.
        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Success = udtBoolean_extended.False_ Else uOp.Success = False

' Shared cleanup that runs on every exit: clears the loading flag, the status labels and uOp.Subr,
' then publishes this method's result.
exitnow:
        uUser.First_run_wizard_loading = False

        If uOp.Called_from = uLocals.Subr Then uOp.Called_from = ""

        uOp.Subr = ""
        Statuslabel1_set("", False)
        Statuslabel2_set("", Nothing)

        If uLocals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

    Private Sub grpFRW_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpFRW.MouseHover
        txtCon_help.Text = "That group box shows the First Run Wizard guide. Stepping through the guide lets you learn how to use " & uApp.App_name & "."
    End Sub

    Private Sub grpFRW_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpFRW.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub txtFRW_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFRW.MouseHover
        txtCon_help.Text = "That text box shows the First Run Wizard guide. Stepping through the guide lets you learn how to use " & uApp.App_name & "."
    End Sub

    Private Sub txtFRW_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFRW.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub txtFRW_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtFRW.MouseWheel
        Try
            ' Each wheel event changes the size by one point in the wheel's direction and then
            ' truncates it. For example, 9.75 goes up to 10 and down to 8. A size that Font
            ' rejects, such as zero, is caught and ignored, which leaves the font unchanged.
            txtFRW.Font = New Font(txtFRW.Font.Name, Int(txtFRW.Font.Size + Math.Sign(e.Delta)))
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "First run wizard back button event handlers"
    Private Sub btnFirst_run_back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_back.Click
        ' uOp.Event_ is set first so that First_run_wizard_set and the checks see a live event; it
        ' is cleared at the end of the handler.
        Dim uLocals As New udtLocals : uOp.Event_ = "btnFirst_run_back_Click" : uLocals.Subr = uOp.Event_

        uOp.Subr = uLocals.Subr : uOp.Called_from = uLocals.Subr

        If True Then
            ' The step has no lower bound here; First_run_wizard_set clamps anything below 1, and
            ' step 1 hides the Back button.
            uUser.First_run_wizard_step -= 1S : uUser.Preferences_changed = True
            Preferences_write_one("First_run_wizard_step", uUser.First_run_wizard_step) ' In case the program crashes during the FRW

            uOp.Subr = uLocals.Subr
            First_run_wizard_set(True)
        Else
        End If

        uOp.Subr = ""
        Statuslabel1_set("", False)
        Statuslabel2_set("", Nothing)
        uOp.Event_ = ""
    End Sub

    Private Sub btnFirst_run_back_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_back.MouseHover
        txtCon_help.Text = "Move back to the previous step of the first run wizard."
    End Sub

    Private Sub btnFirst_run_back_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_back.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

#Region "First run wizard next button event handlers"

    Private Sub btnFirst_run_next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_next.Click
        Dim uLocals As New udtLocals : uOp.Event_ = "btnFirst_run_next_Click" : uLocals.Subr = uOp.Event_
        uOp.Subr = uLocals.Subr : uOp.Called_from = uLocals.Subr : uLocals.Action = "Main start"
        Dim tButton As String

        ' Only Ctrl alone or Shift alone matches, since ModifierKeys must equal one key exactly.
        ' Relabelling the button as Start makes the code below finish the wizard at once.
        If (ModifierKeys = Keys.Control Or ModifierKeys = Keys.Shift) And uUser.First_run_wizard_completed Then ' Skip through the FRW, but only if it has previously been completed
            btnFirst_run_next.Text = "&Start"
        End If

        If True Then
            ' The step is saved before the redraw, so a crash during the redraw resumes at the new
            ' step.
            uUser.First_run_wizard_step += 1S : uUser.Preferences_changed = True
            Preferences_write_one("First_run_wizard_step", uUser.First_run_wizard_step) ' In case the program crashes during the FRW

            uOp.Subr = uLocals.Subr
            ' Preferences_write_one is expected to set uOp.Success; a missing report sends the
            ' handler to completion as a failure.
            If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion Else uOp.Success = False

            ' The action comes from the caption set by the current step, not from the step number.
            tButton = btnFirst_run_next.Text
            If tButton = "&Show me" Then
                Form_minimum_size()
                uOp.Subr = uLocals.Subr
                btnFirst_run_next.Text = "&Start"
            Else
                ' Finishing leaves the step at the maximum and marks the wizard completed, so the
                ' next launch skips it. All preferences are then saved with Preferences_write.
                If tButton = "&Start" Then
                    uLocals.Action = "Reset any variables from first run wizard mode to normal operation"
                    top_split_container.Panel1Collapsed = True
                    uUser.First_run_wizard_step = uUser.First_run_wizard_max
                    uUser.First_run_wizard = False
                    uUser.First_run_wizard_completed = True
                    uUser.Preferences_changed = True
                    Preferences_write()

                    uOp.Subr = uLocals.Subr
                    If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion Else uOp.Success = False

                    uLocals.Action = "Hide sample data, and load real data"
                    uOp.Subr = uLocals.Subr
                    uUser.Tab_last = tabHome.Name
                    tabControl_main.SelectedTab = tabHome
                    ' Setting SelectedTab does not raise SelectedIndexChanged when Home is already
                    ' selected. The handler is called directly only while uOp.Subr still holds
                    ' this handler's name.
                    If uOp.Subr = uLocals.Subr Then
                        tabControl_main_SelectedIndexChanged(Nothing, Nothing)
                        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion Else uOp.Success = False
                    Else
                    End If
                Else
                    uLocals.Action = "Button text is &Next as normal"
                    ' With Next, the step that was just incremented is redrawn.
                    First_run_wizard_set(True)
                    If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion Else uOp.Success = False
                End If
            End If
        Else
            Stop : uLocals.Error_count += 1 : uLocals.Status = "Failed" : uLocals.Success = udtBoolean_extended.False_ : GoTo completion

        End If
completion:
        If uLocals.Error_count <> 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Success = udtBoolean_extended.False_ : uError.Count += 1
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)
        End If

        uOp.Subr = ""
        Statuslabel1_set("", False)
        Statuslabel2_set("", Nothing)
        uOp.Event_ = ""

    End Sub

    Private Sub btnFirst_run_next_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_next.MouseHover
        txtCon_help.Text = "Move to the next step of the first run wizard." & CR & LF
        If uUser.First_run_wizard_completed Then txtCon_help.Text &= "Since you have completed the First Run Wizard at least once, you may shift-click, or control-click the Next button, to complete the wizard and return to normal."
    End Sub

    Private Sub btnFirst_run_next_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_next.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

#Region "First run wizard cancel button event handlers"
    Private Sub btnFirst_run_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_cancel.Click
        uOp.Event_ = "btnFirst_run_cancel_Click"
        ' A user who has never completed the wizard cannot skip it: Cancel closes the form
        ' instead.
        If uUser.First_run_wizard_completed Then ' If the first time the program has been run, then don't let them skip the first run wizard
            uUser.First_run_wizard = False
            uUser.First_run_wizard_step = uUser.First_run_wizard_max
            uUser.Preferences_changed = True
            Preferences_write()
            ' Passing False collapses the wizard panel and shows the help panel, without drawing
            ' any step.
            First_run_wizard_set(False)
        Else
            Me.Close()
        End If
    End Sub


    Private Sub btnFirst_run_cancel_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_cancel.MouseHover
        txtCon_help.Text = "Quit " & uApp.App_name & "."
    End Sub

    Private Sub btnFirst_run_cancel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst_run_cancel.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

#Region " Hide tabControl_main tabs "

    ''' <summary>
    ''' Records and logs a step named for hiding tabs, and reports success through uOp.Success.
    ''' </summary>
    Private Sub tabControl_main_tabs_hide()
        Dim uLocals As New udtLocals : uLocals.Subr = "Hide tabControl_main tabs"

        uLocals.Action = "Hide common tabs"

        uLocals.Action = "Hide application specific tabs"

        ' Success is set outright, so the log entry and uOp.Success report success unless the
        ' status is Failed.
        uLocals.Success = udtBoolean_extended.True_

        ' Nothing is logged while the form is still initialising.
        If uOp.Form_initialising = False Then
            If uLocals.Status <> "Cancelled" And uLocals.Status <> "Failed" Then uLocals.Status = "Completion"
            Log_write(uLocals, 0, False)
        End If

        ' uOp.Subr is cleared on exit, so callers such as First_run_wizard_set set it again after
        ' calling this.
        uOp.Subr = ""
        If uLocals.Status <> "Failed" Then uOp.Success = True Else uOp.Success = False : Stop
    End Sub

#End Region
End Class
