' Handles keyboard shortcuts for the main form and manages the top tab control, which shows either
' the first-run wizard page or tabMain, the page that hosts an in-form dialogue.
' Top_dialogue_preparation reads the shared uDialogue settings, sizes the split containers and
' calls tabControl_top_tabs_show to bring tabMain forward. It then sets up the prompt, response
' control, icon and buttons before marking the dialogue active. Selecting a top tab raises
' tabControl_top_SelectedIndexChanged, which removes tabMain while the wizard is shown and may
' start the wizard preparation. Callers and callees talk through shared uOp state: a callee may
' overwrite uOp.Subr and leaves its outcome in uOp.Success, so the caller restores uOp.Subr,
' checks the flags and clears uOp.Success before its next step.
Option Explicit On
Option Infer Off
Imports System.Data.OleDb
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Security.AccessControl
Imports System.Speech.Synthesis
Imports System.Object
Imports System.Text.RegularExpressions
Imports System.Management.ManagementObject
Imports System.Management


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    '*********************************************************************************************************************************

    Private Sub Key_press_handle(ByRef kp As System.Windows.Forms.KeyPressEventArgs)
        '   Decides when to do things to do with various keypresses.

        Dim Locals As udtLocals = Nothing
        Dim intTab As Int16 = Nothing, intNumPad_tab As Int16 = Nothing
        Dim ky As System.Windows.Forms.Keys = Nothing
        Dim char_ As Char = Nothing, character As Char = Nothing, character_d As Char = Nothing
        Dim str_selected_tabname As String = Nothing

        ' Ownership rule: uOp.Event_ is claimed for this sub only if no event owns it yet, and at
        ' Exit_ it is released only if this sub still holds it, so a keypress during a larger
        ' event leaves that event's marker alone.
        Locals.Subr = "Key handle"
        '----------------------------
        If uOp.Event_ = "" Then uOp.Event_ = Locals.Subr
        If uApp.Debug Then Locals.Msg = kp.ToString : Locals.Msg = kp.KeyChar
        '----------------------------

        If kp.Handled = True Then GoTo Exit_

        ' ModifierKeys reads the modifier state at the moment of the call. The Select Case True
        ' takes the first branch that matches, so Shift alone and Alt alone land in empty branches
        ' and are ignored. Ctrl together with another modifier, such as Ctrl+Shift, equals none of
        ' the first three values and goes to Case Else.
        ky = System.Windows.Forms.Control.ModifierKeys


        Select Case True

            Case ky = Keys.Shift

            Case ky = Keys.ControlKey, ky = Keys.Control
                '---------------------
                '  Ctl.
                '---------------------
                char_ = kp.KeyChar
                Select Case char_
                    Case System.Windows.Forms.Keys.Tab.ToString
                    Case System.Windows.Forms.Keys.D1.ToString, System.Windows.Forms.Keys.D2.ToString, System.Windows.Forms.Keys.D3.ToString, System.Windows.Forms.Keys.D4.ToString, System.Windows.Forms.Keys.D5.ToString, System.Windows.Forms.Keys.D6.ToString, System.Windows.Forms.Keys.D7.ToString, System.Windows.Forms.Keys.D8.ToString, System.Windows.Forms.Keys.D9.ToString
                        '---------------
                        '   Ctl-[Tab_number] 
                        '----------------
                        character = kp.KeyChar
                        intTab = character.ToString - 48
                        '------------------
                        Select Case True
                            ' intTab is treated as a 1-based tab number. Zero or less picks the
                            ' first tab, 9 always picks the last tab whatever the count, and any
                            ' other number up to TabCount becomes index intTab - 1. For example,
                            ' with five tabs, 3 selects index 2 and 9 selects index 4.
                            Case intTab <= 0
                                tabControl_main.SelectTab(0)

                            Case intTab = 9
                                tabControl_main.SelectTab(tabControl_main.TabCount - 1)

                            Case intTab <= tabControl_main.TabCount
                                tabControl_main.SelectTab(intTab - 1)

                            Case Else
                                tabControl_main.SelectTab(tabControl_main.TabCount)

                        End Select
                        '   Do not reuse the key press:
                        kp.Handled = True

                    Case System.Windows.Forms.Keys.NumPad1.ToString, System.Windows.Forms.Keys.NumPad2.ToString, System.Windows.Forms.Keys.NumPad3.ToString, System.Windows.Forms.Keys.NumPad4.ToString, System.Windows.Forms.Keys.NumPad5.ToString, System.Windows.Forms.Keys.NumPad6.ToString, System.Windows.Forms.Keys.NumPad7.ToString, System.Windows.Forms.Keys.NumPad8.ToString, System.Windows.Forms.Keys.NumPad9.ToString
                        '----------------
                        '   Ctl-[NumPad#] 
                        '----------------
                        character_d = kp.KeyChar
                        intNumPad_tab = character_d.ToString - 96
                        '---------------------
                        Select Case True
                            ' The same 1-based mapping as for the digit keys is applied here to
                            ' intNumPad_tab, so with five tabs a value of 2 selects index 1.
                            Case intNumPad_tab <= 0
                                tabControl_main.SelectTab(0)

                            Case intNumPad_tab = 9
                                tabControl_main.SelectTab(tabControl_main.TabCount - 1)

                            Case intNumPad_tab <= tabControl_main.TabCount
                                tabControl_main.SelectTab(intNumPad_tab - 1)

                            Case Else
                                tabControl_main.SelectTab(tabControl_main.TabCount)

                        End Select
                        '   Do not reuse the key press:
                        kp.Handled = True


                    Case System.Windows.Forms.Keys.Prior.ToString
                        '-----------------------------
                        '   Ctl-PageUp steps the tab index up.
                        '-----------------------------
                        If tabControl_main.SelectedIndex = tabControl_main.TabCount Then
                            ' When SelectedIndex equals TabCount, the index goes back round to 1
                            ' instead of growing further.
                            tabControl_main.SelectedIndex = 1
                        Else
                            tabControl_main.SelectedIndex = tabControl_main.SelectedIndex + 1
                        End If
                        kp.Handled = True

                    Case System.Windows.Forms.Keys.Next.ToString
                        '-----------------------------
                        '   Ctl-PageDown steps the tab index down.
                        '-----------------------------
                        If tabControl_main.SelectedIndex = 1 Then
                            ' At index 1 the index goes round to TabCount instead of stepping
                            ' lower.
                            tabControl_main.SelectedIndex = tabControl_main.TabCount
                        Else
                            tabControl_main.SelectedIndex = tabControl_main.SelectedIndex - 1
                        End If
                        kp.Handled = True

                End Select


            Case ky = Keys.Alt

            Case Else

                char_ = kp.KeyChar
                Select Case char_

                    Case System.Windows.Forms.Keys.Escape.ToString
                        '------------------------------
                        '   Esc on the active tab.
                        '------------------------------
                        str_selected_tabname = tabControl_main.SelectedTab.Name
                        Stop
                        '------------------------------
                        '   Do not reuse the key press:
                        kp.Handled = True

                    Case System.Windows.Forms.Keys.F1.ToString
                        '------------------------------
                        '   F1 shows the default help.
                        '------------------------------
                        txtCon_help.Text = uCon_help.F1_default
                        '   Do not reuse the key press:
                        kp.Handled = True

                    Case System.Windows.Forms.Keys.F5.ToString
                        '------------------------------
                        '   F5 Refreshes the form.
                        '------------------------------
                        Form_refresh(True)
                        '   Do not reuse the key press:
                        kp.Handled = True

                    Case Else


                End Select

        End Select


' Also reached directly when earlier code has already marked the keypress as handled, so no
' shortcut runs twice for one key.
Exit_:
        '------------------------------------------------
        uOp.Subr = ""
        ' Releases uOp.Event_ only when this sub was the one that claimed it on entry.
        If uOp.Event_ = Locals.Subr Then uOp.Event_ = ""
        '------------------------------------------------
    End Sub

    ''' <summary>
    ''' Removing tabFirst_run_wizard may change the selection of tabControl_top and so raise its
    ''' SelectedIndexChanged handler. Success is set afterwards, so the caller sees this sub's own
    ''' result.
    ''' </summary>
    Private Sub tabControl_top_tabs_hide()
        '   Hide the top tabControls.

        '----------------------------
        uOp.Subr = "Hide tabControl_top tabs"
        '----------------------------

        tabControl_top.TabPages.Remove(tabFirst_run_wizard)

        '----------------------------
        uOp.Success = True
        uOp.Subr = ""
    End Sub


    ''' <summary>
    ''' Picks tabFirst_run_wizard while the wizard is requested or not yet completed, and otherwise
    ''' tabMain. A call from Top_dialogue_preparation always gets tabMain, so the dialogue has its
    ''' page.
    ''' </summary>
    Private Sub tabControl_top_tabs_show()
        '   Decide which tabControl_top form to display and show it.

        '---------------------------------------------------------
        Const STR_ERR As String = "TabControl_top tabs show"

        ' Locals gathers this call's name, current action, status, success and error details.
        ' Log_write, Error_display and Infinite_loop receive it whole.
        Dim Locals As udtLocals = Nothing

        Locals.Subr = STR_ERR
        '---------------------------------------------------------

        On Error GoTo Err_
        uOp.Subr = Locals.Subr
        ' Called_from is set only when it is empty, so a caller's name, such as
        ' Top_dialogue_preparation's, survives for the test below.
        If uOp.Called_from = "" Then uOp.Called_from = Locals.Subr

        '-------------------------------------------
        Locals.Action = "Main start"

        If (uUser.First_run_wizard Or Not uUser.First_run_wizard_completed) And Not uOp.Called_from = "Top dialogue preparation" Then
            '-------------------------------------------
            Locals.Action = "Show " & tabFirst_run_wizard.Name

            ' The top splitter is placed at two thirds of the container width; a 900-pixel wide
            ' container gives 600.
            top_split_container.SplitterDistance = top_split_container.Width * (2 / 3)

            ' Inserting at index TabCount appends the page at the end, and the Contains check
            ' keeps it from being inserted a second time.
            If Not tabControl_top.TabPages.Contains(tabFirst_run_wizard) Then
                ' Locals.Action is updated before each step, so a log entry or error display names
                ' the step that was running.
                Locals.Action = "Insert tabFirst_run_wizard"
                tabControl_top.TabPages.Insert(tabControl_top.TabCount, tabFirst_run_wizard)
            End If

            Locals.Action = "Select tabFirst_run_wizard"
            ' SelectTab raises tabControl_top_SelectedIndexChanged when the selection actually
            ' changes. That handler writes its own name to uOp.Subr and sets uOp.Success, so a
            ' changed uOp.Subr below shows that it ran and that its outcome must be checked.
            tabControl_top.SelectTab(tabFirst_run_wizard.Name)

            '---------------------------
            '-- Handle failure.
            If Not uOp.Subr = Locals.Subr Then
                ' On a failed nested handler this sub is cancelled and leaves through Exit_, which
                ' skips logging, and uOp.Success ends as False.
                If uOp.Event_ = "" Or Not uOp.Success Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Error_count += 1 : Locals.Status = "Cancelled" : Locals.Success = udtBoolean_extended.False_ : GoTo Exit_
            End If
            '---------------------------
            uOp.Success = False

        Else
            '-------------------------------------------
            Locals.Action = "Show " & tabMain.Name


            '   Insert it if it isn't there.
            If Not tabControl_top.TabPages.Contains(tabMain) Then
                Locals.Action = "Insert tabMain"
                tabControl_top.TabPages.Insert(tabControl_top.TabCount, tabMain)
            End If

            '---------------------------
            '   Activate if we are not already there.
            Locals.Action = "Select tabMain"
            ' Uses the same check for a nested SelectedIndexChanged run as the wizard branch.
            tabControl_top.SelectTab(tabMain.Name)

            '   Handle failures:
            If Not uOp.Subr = Locals.Subr Then
                If uOp.Event_ = "" Or Not uOp.Success Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Error_count += 1 : Locals.Status = "Cancelled" : Locals.Success = udtBoolean_extended.False_ : GoTo Exit_
            End If
            '---------------------------

        End If

        '-------------------------------------------
        uOp.Subr = Locals.Subr
        '------------------------------------------------------------
        '   If a dialogue task, exit the sub.
        If uDialogue.Active Then
            ' With a dialogue active the sub leaves without logging. Otherwise it falls through
            ' into Err_ even when no error occurred, so the completion is logged there.
            Locals.Success = True : GoTo Exit_
        End If
        '------------------------------------------------------------


Err_:
        '   Capture the details of the error, and keep this inside the function.
        Locals.Error_number = Err.Number
        ' Err_ also runs on the normal path. Err.Number is then 0, so the error branch is skipped
        ' and only status, success and the log entry are produced.
        Locals.Error_description = Err.Description
        Locals.Error_source = Err.Source

        If Err.Number Then
            Stop : Locals.Error_count += 1 : Locals.Success = udtBoolean_extended.False_ : uError.Count += 1
            ' Either this sub's own count or the global uError.Count reaching
            ' udtError.Infinite_loop_limit hands control to Infinite_loop.
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)
            ' The Else belongs to the inner If, so Error_display runs only when the app is not
            ' terminating and a nonzero error number was recorded.
            If uApp.Terminating = 0 Then If Locals.Error_number = 0 Then Stop Else Stop : Error_display(Locals)
        End If

        ' A status other than Cancelled or Failed is rewritten to Completion. The next line still
        ' downgrades success on any error count, missing event owner, pending global error or
        ' termination.
        If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then Locals.Success = udtBoolean_extended.False_ Else Locals.Status = "Completion"
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Locals.Success = udtBoolean_extended.False_ Else Locals.Success = udtBoolean_extended.True_
        Log_write(Locals, 0, False)

Exit_:
        uOp.Subr = ""
        ' udtBoolean_extended is folded into the plain uOp.Success flag; only True_ counts as
        ' success.
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub


    ''' <summary>
    ''' Reacts to a change of the top tab. It logs the activation, then keeps tabMain out while the
    ''' wizard page is selected, and prepares the wizard unless the change came from the wizard's
    ''' own routines.
    ''' </summary>
    Private Sub tabControl_top_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabControl_top.SelectedIndexChanged
        '   Handle the selection of a tabControl_top.

        Dim STR_CALLED_FROM As String = uOp.Called_from
        ' STR_CALLED_FROM is read on entry, before any nested call can change uOp.Called_from.
        Dim Locals As udtLocals = Nothing

        Locals.Subr = "TabControl_top_SelectedIndexChanged"
        '---------------------------------------------------------------------------------------------
        If uOp.Event_ = "" Then uOp.Event_ = Locals.Subr
        ' Writing uOp.Subr here is what lets a caller that selected a tab notice that this handler
        ' ran.
        uOp.Subr = Locals.Subr
        '---------------------------------------------------------------------------------------------
        Locals.Action = "Main start"
        '---------------------------------------------

        If IsNothing(tabControl_top.SelectedTab()) Then tabControl_top.TabPages.Insert(tabControl_top.TabCount, tabMain)

        '-------------------------------------------
        Locals.Action = "Activate " & tabControl_top.SelectedTab.Name
        Locals.Success = True
        ' The activation is logged as successful before the checks below run.
        Log_write(Locals, 0, False)
        '-------------------------------------------

        uOp.Subr = Locals.Subr
        ' Standard guard: the handler fails when no event owns the operation, the previous step
        ' reported failure, a global error is pending or the app is terminating. Otherwise
        ' uOp.Success is cleared, so the next step must set it again.
        If uOp.Event_ = "" Or Not uOp.Success Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Error_count += 1 : Locals.Status = "Failed" : Locals.Success = udtBoolean_extended.False_ : GoTo Exit_
        uOp.Success = False

        '----------------------------
        Locals.Msg = frmMain_splitcontainer.SplitterDistance

        ' Any tab name other than tabMain or tabFirst_run_wizard is counted as a failure.
        Select Case tabControl_top.SelectedTab.Name
            Case tabMain.Name
                '   Nothing to do.

            Case tabFirst_run_wizard.Name
                '   tabMain is not allowed if tabFirst_run_wizard (wizard) is active.
                tabControl_top.TabPages.Remove(tabMain)

                ' The preparation is skipped when the change came from tabFirst_run_wizard
                ' preparation or First run wizard set. This keeps those routines from starting
                ' themselves again through this handler.
                If Not STR_CALLED_FROM = "tabFirst_run_wizard preparation" And Not STR_CALLED_FROM = "First run wizard set" Then
                    tabFirst_run_wizard_preparation()

                    uOp.Subr = Locals.Subr
                    If uOp.Event_ = "" Or Not uOp.Success Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Error_count += 1 : Locals.Status = "Failed" : Locals.Success = udtBoolean_extended.False_ : GoTo Exit_
                    uOp.Success = False
                End If

            Case Else
                Stop
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo Exit_

        End Select

Exit_:
        If uOp.Event_ = "" Or Not Locals.Error_count = 0 Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Success = udtBoolean_extended.False_

        ' Success is recomputed from the error count, the status and the shared flags, so a branch
        ' that reached here with none of them set ends as True_.
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Locals.Success = udtBoolean_extended.False_ Else Locals.Success = udtBoolean_extended.True_
        '------------------------------------------------
        uOp.Subr = ""
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
        ' Releases uOp.Event_ only if this handler claimed it on entry.
        If uOp.Event_ = Locals.Subr Then uOp.Event_ = ""

    End Sub


    ''' <summary>
    ''' Builds the in-form dialogue from uDialogue. It checks the required fields, sizes the split
    ''' panes, brings tabMain forward, sets the prompt, response control, icon and buttons, and
    ''' marks the dialogue active. The answer is not read here; uDialogue.Dialogue_result is only
    ''' reset to None.
    ''' </summary>
    Public Sub Top_dialogue_preparation()
        '   Prepare and display a dialogue generated by uDialogue.

        Dim intFrmMain_splitcontainer_y As Integer = Nothing
        Dim Locals As udtLocals = Nothing

        ' A dialogue that is already active is not rebuilt: control jumps to Clean_up, which only
        ' reports the outcome.
        Locals.Subr = "Top dialogue preparation"
        '-----------------------------------------------------------------
        If uDialogue.Active Then Stop : GoTo Clean_up

        ' Re-entry guard: while uOp.Called_from still names this sub, a second call only refreshes
        ' the form and reports at Exit_.
        If uOp.Called_from = Locals.Subr Then GoTo Exit_
        intFrmMain_splitcontainer_y = 0
        uOp.Subr = Locals.Subr
        ' Setting Called_from to this sub's name makes tabControl_top_tabs_show skip the wizard
        ' branch and show tabMain.
        uOp.Called_from = Locals.Subr
        uApp.Progressbar_steps_total += 2
        '-----------------------------------------------------------------
        Locals.Action = "Check, set basics"
        Locals.Response = Nothing

        ' Each missing field swaps in a critical, okay-only prompt that names it. The checks run
        ' in order and each one overwrites Prompt, so the last missing field wins: with both Alert
        ' and Called_from unset, the prompt asks for Called_from.
        If uDialogue.Alert = udtAlert_types.Null Then Stop : uDialogue.Prompt = "Please ensure that uDialogue.Alert is set." : uDialogue.Alert = udtAlert_types.Critical : uDialogue.Dialogue_type = udtDialogue_types.Okay_only
        If uDialogue.Called_from = vbNullString Then Stop : uDialogue.Prompt = "Please ensure that uDialogue.Called_from is set." : uDialogue.Alert = udtAlert_types.Critical : uDialogue.Dialogue_type = udtDialogue_types.Okay_only
        If uDialogue.Dialogue_type = Nothing Then Stop : uDialogue.Prompt = "Please ensure that uDialogue.Dialogue_type is set." : uDialogue.Alert = udtAlert_types.Critical : uDialogue.Dialogue_type = udtDialogue_types.Okay_only

        ' Reset to None so that a result left by an earlier dialogue is not taken as this one's
        ' answer.
        uDialogue.Dialogue_result = System.Windows.Forms.DialogResult.None


        Locals.Action = "Set form items"
        '   Can be overwritten by insertion of toggle item.
        tabControl_main.Enabled = 0

        ' 0 converts to False, so the upper panel is shown. The integer 0 and 1 assignments
        ' throughout this sub act as False and True.
        top_split_container.Panel1Collapsed = 0

        ' The lower splitter distance starts at half the top container's width and is then
        ' replaced. A prompt of up to 170 characters with a half-width under 160 gets 160, a
        ' prompt of up to 265 with a half-width under 180 gets 180, and anything else gets 190.
        ' For example, width 340 gives 170, and with a 100-character prompt that fails the first
        ' test and becomes 180. Any half-width of 180 or more always ends as 190.
        intFrmMain_splitcontainer_y = top_split_container.Width / 2
        Select Case True
            Case Len(uDialogue.Prompt) <= 170 And intFrmMain_splitcontainer_y < 160
                intFrmMain_splitcontainer_y = 160
            Case Len(uDialogue.Prompt) <= 265 And intFrmMain_splitcontainer_y < 180
                intFrmMain_splitcontainer_y = 180
            Case Else
                intFrmMain_splitcontainer_y = 190
        End Select
        frmMain_splitcontainer.SplitterDistance = intFrmMain_splitcontainer_y
        ' The top splitter is held at no less than 600.
        If top_split_container.SplitterDistance < 600 Then top_split_container.SplitterDistance = 600
        ' Because Called_from names this sub, this call shows tabMain. Its outcome is checked
        ' through uOp on the next lines.
        tabControl_top_tabs_show()

        uOp.Subr = Locals.Subr
        ' On failure the sub skips all control setup and goes to Result_check.
        If uOp.Event_ = "" Or Not uOp.Success Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Error_count += 1 : Locals.Status = "Failed" : Locals.Success = udtBoolean_extended.False_ : GoTo Result_check
        uOp.Success = False

        Top_dialogue_groupbox.Text = uApp.App_name & ": Dialogue:"
        Top_dialogue_txtPrompt.Text = uDialogue.Prompt

        ' Both response controls are hidden and the combo box is cleared first, so only the
        ' control that the dialogue type enables below ends up visible.
        Top_dialogue_txtResponse.Visible = 0
        Top_dialogue_cboResponse.Visible = 0
        '----------------------------------------------------------------
        '   Reset:
        Top_dialogue_cboResponse.SelectedIndex = -1
        Top_dialogue_cboResponse.Text = ""
        '----------------------------------------------------------------
        Top_dialogue_okay_button.Enabled = 1
        ' Okay and Cancel start enabled and visible; each dialogue type then hides or disables
        ' what it does not use.
        Top_dialogue_cancel_button.Visible = 1

        Locals.Action = "Apply dialogue type logo"
        Select Case uDialogue.Alert
            Case udtAlert_types.Critical
                Top_dialogue_PictureBox1.Image = My.Resources.Critical
                ' Critical alerts also sound, except when the dialogue was raised from Error
                ' display.
                If Not uDialogue.Called_from = "Error display" Then Sound_alert(True)
            Case udtAlert_types.Exclamation
                Top_dialogue_PictureBox1.Image = My.Resources.Exclamation
            Case Else
                Top_dialogue_PictureBox1.Image = My.Resources.Information
        End Select
        Top_dialogue_PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage

        Top_dialogue_okay_button.Text = "&Okay"
        Top_dialogue_cancel_button.Text = "&Cancel"

        Select Case uDialogue.Dialogue_type
            ' Yes_no_cancel takes its answer through the combo box, and Okay stays disabled.
            Case udtDialogue_types.Yes_no_cancel
                Top_dialogue_cboResponse.Left = 21
                Top_dialogue_cboResponse.Enabled = 1
                Top_dialogue_cboResponse.Visible = 1
                Top_dialogue_okay_button.Enabled = 0
                Top_dialogue_cboResponse.Focus()
            ' Okay_only hides Cancel, so the user can only acknowledge the prompt.
            Case udtDialogue_types.Okay_only
                Top_dialogue_txtResponse.Width = Top_dialogue_txtPrompt.Width
                Top_dialogue_cancel_button.Visible = 0
                Top_dialogue_okay_button.Focus()
            Case udtDialogue_types.Okay_cancel
                Top_dialogue_txtResponse.Width = Top_dialogue_txtPrompt.Width
                Top_dialogue_okay_button.Focus()
            ' Yes_no reuses the Okay and Cancel buttons, relabelled Yes and No.
            Case udtDialogue_types.Yes_no
                '   MessageBox style dialogue.
                Top_dialogue_txtResponse.Visible = 0
                Top_dialogue_okay_button.Text = "&Yes"
                Top_dialogue_cancel_button.Text = "&No"
            ' Free_text shows the text box pre-filled with uDialogue.Response_str as a suggested
            ' answer.
            Case udtDialogue_types.Free_text
                Top_dialogue_txtResponse.Width = Top_dialogue_txtPrompt.Width
                Top_dialogue_txtResponse.Enabled = 1
                Top_dialogue_txtResponse.Visible = 1
                Top_dialogue_txtResponse.Text = uDialogue.Response_str
                Top_dialogue_txtResponse.Focus()
            Case Else
                Locals.Msg = uDialogue.Dialogue_type
                Stop
        End Select

        Top_dialogue_okay_button.BackColor = uApp.Colours.Okay
        Top_dialogue_cancel_button.BackColor = uApp.Colours.Cancel
        ' While this form has focus, Enter presses the Okay (or Yes) button and Esc presses Cancel
        ' (or No).
        Me.AcceptButton = Me.Top_dialogue_okay_button
        Me.CancelButton = Me.Top_dialogue_cancel_button

        btnContext_more.Visible = 0

        tabControl_main.Enabled = 0

        ' Marked active last, so the Active checks here and in tabControl_top_tabs_show only see a
        ' fully set-up dialogue.
        uDialogue.Active = True

Result_check:
        ' Reached directly from the failed tab check as well as by falling through. A failure here
        ' adds to the global error count and can hand control to Infinite_loop.
        If Not Locals.Error_count = 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then Stop : Locals.Success = udtBoolean_extended.False_ : uError.Count += 1 : If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)

Exit_:
        Me.Refresh()
        ' Success is reported False when the prompt is the missing-Called_from message, or when an
        ' error, cancellation or failure was recorded. The other two substituted prompts still
        ' count as success.
        If uDialogue.Prompt = "Please ensure that uDialogue.Called_from is set." Or Not Locals.Error_count = 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then Stop : Locals.Success = udtBoolean_extended.False_ Else Locals.Success = udtBoolean_extended.True_
        '--------------------------------------------------------------------------------
Clean_up:
        uOp.Subr = ""
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub


    ''' <summary>
    ''' Hovering over a dialogue control puts a short explanation into txtCon_help. Each matching
    ''' MouseLeave handler calls Context_sensitive_help_set to put back the context help.
    ''' </summary>
    Private Sub Top_dialogue_PictureBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_PictureBox1.MouseHover
        txtCon_help.Text = "This is the type of dialogue; it can be Critical, Exclamation, or Information."
    End Sub

    Private Sub Top_dialogue_PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_PictureBox1.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub Top_dialogue_txtPrompt_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_txtPrompt.MouseHover
        txtCon_help.Text = "This is asking you a question."
    End Sub

    Private Sub Top_dialogue_txtPrompt_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_txtPrompt.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub Top_dialogue_txtResponse_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_txtResponse.MouseHover
        ' The help text depends on whether uDialogue.Response_str held a suggested answer when the
        ' dialogue was built.
        If uDialogue.Response_str = "" Then
            txtCon_help.Text = "Please enter a value or answer, and select Okay when you are ready."
        Else
            txtCon_help.Text = "This is a suggested response."
        End If
    End Sub

    Private Sub Top_dialogue_txtResponse_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_txtResponse.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub Top_dialogue_cboResponse_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cboResponse.MouseHover
        txtCon_help.Text = "Select from one of the available options."
    End Sub

    Private Sub Top_dialogue_cboResponse_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cboResponse.MouseLeave
        Context_sensitive_help_set()
    End Sub

    Private Sub Top_dialogue_cboResponse_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_cboResponse.SelectedIndexChanged
        Stop
    End Sub

    Private Sub Top_dialogue_okay_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Top_dialogue_okay_button.Click

        ' The click claims uOp.Event_ while the handler runs, so code it calls sees an event
        ' owner. The shared marker is cleared again once the handler returns.
        uOp.Event_ = "Top_dialogue_okay_button_Click"
        Top_dialogue_okay_button_Click_handler()
        uOp.Event_ = ""

    End Sub

    Private Sub Top_dialogue_okay_button_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Top_dialogue_okay_button.MouseHover
        txtCon_help.Text = "Click the Okay button when you are happy with your response."
    End Sub

    Private Sub Top_dialogue_okay_button_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Top_dialogue_okay_button.MouseLeave
        Context_sensitive_help_set()
    End Sub

End Class
