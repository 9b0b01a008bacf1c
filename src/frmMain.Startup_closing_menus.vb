' Runs the main form's start-up as a resumable sequence of steps and handles the closing, menu,
' tray icon, key and layout events. Each step runs only while uApp.Startup_sequence is below that
' step's value and raises it when done, so a call repeated after a top dialogue resumes at the
' first unfinished step. Most helper calls are followed by a check of the shared flags uOp.Event_,
' uOp.Success, uError.Number and uApp.Terminating, then a reset of uOp.Success. Both close
' handlers set uApp.Shutdown, dispose the tray icon, call End_game unless uOp.Called_from is "End
' game", and use End, which FormClosing skips on an ApplicationExitCall close.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The outcome goes back through uOp.Success, set from tLocals.Success at Get_out_2, not
    ''' through a return value. If a dialogue opens during a step, the jump to Get_out leaves
    ''' uApp.Initialising True, so the guard above lets the next call resume.
    ''' </summary>
    Public Sub frmMain_Load_part_02()
#Region "Dimensions"
        Dim tLocals As New udtLocals
        Dim tMsg As String = ""
#End Region

        ' Called again after the start has completed (after a top dialogue): nothing is left to do,
        ' and the status the dialogue's follow-up set is kept.
        If Not uApp.Initialising And uApp.Startup_sequence >= StartupSequenceType.StartupSequenceComplete Then Exit Sub
        ' Set here because every check below treats an empty uOp.Event_ as failure; a helper that
        ' clears it stops the start-up at Get_out_2.
        uOp.Event_ = "Form load"
        tLocals.Subr = "Form load, part 2"

        tLocals.Status = "Initiation" ' Do not log/Exit Sub after this point ' --------------------------------------------------
        uOp.Subr = tLocals.Subr

        ' From here any runtime error jumps to ErrorHandler_carry_on; a run that finishes normally
        ' also falls through to that label with Err.Number 0, where the error block is skipped.
        On Error GoTo ErrorHandler_carry_on
        tLocals.Status = "" ' Reset so that code hereafter can run
        tLocals.Action = "Main start"

        ' Step gate: with Startup_sequence already at Environment_determined or above, the step is
        ' skipped. When a dialogue opens inside Environment_determine, the jump to Get_out leaves
        ' the sequence value unchanged, so the next call runs Environment_determine again.
        If uApp.Startup_sequence < StartupSequenceType.Environment_determined Then ' 0. Sequence determined
            tLocals.Action = "Environment determine"
            Environment_determine()
            If uDialogue.Active Then GoTo Get_out
            ' Failure test repeated after the helpers: an empty event, a False uOp.Success, a
            ' non-zero uError.Number or a positive Terminating count jumps to Get_out_2, which
            ' skips logging, status and Ready and only sets uOp.Success to False.
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                tLocals.Error_count += 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
            End If
            ' Without this reset a True left by this helper would let the next helper's check pass
            ' even if that helper never set uOp.Success.
            uOp.Success = False ' Reset

            uApp.Startup_sequence = StartupSequenceType.Environment_determined
        End If

        If uApp.Startup_sequence < StartupSequenceType.Preset_form_elements Then ' 1. 
            tLocals.Action = "Set form elements"
            Me.Text = uApp.App_name
            Statuslabel1_set("", False)
            NotifyIcon1.Text = uApp.App_name
            NotifyIcon1.Visible = False
            ' txtCon_help is rebuilt from scratch here; MainMenu1_MouseHover later replaces this
            ' text while the pointer is over the menu bar.
            txtCon_help.Text = "Welcome to " & uApp.App_name & "™! The generic programme." & vbNewLine

            txtCon_help.Text = txtCon_help.Text & uCon_help.Home_default ' Must be set after uMachine is filled

            Statuslabel2_set("", Nothing)

            uApp.Startup_sequence = StartupSequenceType.Preset_form_elements
        End If

        If uApp.Startup_sequence < StartupSequenceType.Preset_form_locations Then ' 2.
            tLocals.Action = "Set form position"
            ' CInt rounds to the nearest integer and raises an overflow error, trapped above, for
            ' values outside the Integer range. All four at 0 means no layout was saved yet, and the
            ' designer's bounds stay.
            If uUser.Main_top = 0 And uUser.Main_left = 0 And uUser.Main_height = 0 And uUser.Main_width = 0 Then GoTo Maximise
            Me.Top = CInt(uUser.Main_top)
            ' Only a zero left edge is changed, and the new value is written back into
            ' uUser.Main_left, not just onto the form; a non-zero saved left is used as it is.
            If System.Environment.OSVersion.Version.Major >= 10 And uUser.Main_left = 0 Then uUser.Main_left = -8 ' Windows 10
            Me.Left = CInt(uUser.Main_left)
            Me.Height = CInt(uUser.Main_height)

            tLocals.Action = "Resize"
            Me.Width = CInt(uUser.Main_width)

' Reached directly when all four saved bounds are 0, so with Start_maximised False the form keeps
' its designer bounds; NotifyIcon1_DoubleClick, by contrast, always maximises on all-zero bounds.
Maximise:
            If uUser.Start_maximised Then
                WindowState = FormWindowState.Maximized
            End If
            ' Puts back the step's action name after the "Resize" sub-step, so tLocals.Action,
            ' logged at Get_out, names the step.
            tLocals.Action = "Set form position"

            uApp.Startup_sequence = StartupSequenceType.Preset_form_locations
        End If

        If uApp.Startup_sequence < StartupSequenceType.Set_or_hide_form_elements_part_2 Then ' 30.
            tLocals.Action = "Set or hide form elements, part 2"
            EnterRegistrationCodeToolStripMenuItem.Visible = Not uReg.Registered ' If not yet registered, show registration utility

            uApp.Startup_sequence = StartupSequenceType.Set_or_hide_form_elements_part_2
        End If

        If uApp.Startup_sequence < StartupSequenceType.Show_tabs Then ' 31. ' Note: Another form here when needed ------------------------
            tLocals.Action = "Show tabs"
            ' The top tabs are shown and checked first; only the main-tab call is followed by a
            ' dialogue check. If a dialogue opens there, Show_tabs is not recorded, so the next
            ' call runs both tab routines again.
            tabControl_top_tabs_show()
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                tLocals.Error_count += 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
            End If
            uOp.Success = False ' Reset

            tabControl_main_tabs_show()
            If uDialogue.Active Then GoTo Get_out
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                tLocals.Error_count += 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
            End If
            uOp.Success = False ' Reset

            uApp.Startup_sequence = StartupSequenceType.Show_tabs
        End If

        If uApp.Startup_sequence < StartupSequenceType.Speak_greeting Then ' 32
            tLocals.Action = "Speak greeting"
            Speak_greeting()
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                tLocals.Error_count += 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
            End If
            uOp.Success = False ' Reset

            ' Status label 1 is cleared after the greeting; the welcome text is put there by the
            ' next step.
            Statuslabel1_set("", False)

            uApp.Startup_sequence = StartupSequenceType.Speak_greeting
        End If

        If uApp.Startup_sequence < StartupSequenceType.Greeting_part_2 Then ' 33
            tLocals.Action = "Greeting, part 2"
            ' On an upgrade the message carries the formatted revision date, is spoken and is
            ' checked like the other helpers; otherwise it has the date converted by CStr and is
            ' not spoken here.
            If uApp.Upgraded Then
                tMsg = uApp.Short_name & " has been upgraded to version " & Date_format_fn(uApp.App_revision_date, True) & "."
                Speak_it(tLocals.Subr, tMsg, 2)
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Debugger.Break()
                    tLocals.Error_count += 1
                    tLocals.Status = "Failed"
                    tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
                End If
                uOp.Success = False ' Reset
            Else
                tMsg = uApp.Short_name & " version: " & CStr(uApp.App_revision_date) & "."
            End If
            ' Example: not upgraded, registered, a log location set, no speech error and SMTP
            ' working gives "Ready. <Short_name> version: <date>. <Short_name> is registered."
            tMsg = "Ready. " & tMsg
            If uApp.Log_loc = "" Then ' ... and we're caring about a memory log
                tMsg = tMsg & " Text memory is not available. Please restart this computer as soon as possible."
            End If
            If uReg.Registered Then
                tMsg = tMsg & " " & uApp.Short_name & " is registered."
            Else
                ' When not registered, a trial note is added only once the 20-day notice flag is
                ' set; otherwise the message says nothing about registration.
                If uReg.Trial_30_day_20_days_notified Then
                    tMsg = tMsg & " Your 30 day trial has nearly expired."
                End If
            End If
            If uError.Speech_error_reported Then
                tMsg = tMsg & " " & uUser.First_name & ", speech is unavailable."
            End If
            If Not uApp.Email_udt.Smtp_working Then
                tMsg = tMsg & " Email is unavailable."
            End If

            tLocals.Action = "Internet connection check"
            ' The connection check's outcome does not stop the start-up: uOp.Success is reset
            ' without being tested.
            Internet_connection_check(Nothing)
            uOp.Success = False ' Reset

            tLocals.Action = "Status welcome"
            ' tMsg is shown again at Get_out and passed to Ready; a call that resumes past this
            ' step still has tMsg empty there, so empty text is passed.
            Statuslabel1_set(tMsg, False)

            uApp.Startup_sequence = StartupSequenceType.Greeting_part_2
        End If

        If uApp.Startup_sequence < StartupSequenceType.Greeting_part_3 Then ' 34
            ' Moved to frmMain.Shown

            uApp.Startup_sequence = StartupSequenceType.Greeting_part_3
        End If

        If uApp.Startup_sequence < StartupSequenceType.Test_for_key_press Then ' 35
            tLocals.Action = "Test for key press"
            tLocals.Msg = CStr(Control.ModifierKeys)
            tLocals.Msg = CStr(My.Computer.Keyboard.CtrlKeyDown)
            tLocals.Msg = CStr(My.Computer.Keyboard.ShiftKeyDown)
            tLocals.Msg = CStr(My.Computer.Keyboard.AltKeyDown)

            tLocals.Msg = ""
            uApp.Startup_sequence = StartupSequenceType.Test_for_key_press
        End If

        If uApp.Startup_sequence < StartupSequenceType.Take_command_line_arguments Then ' 36
            tLocals.Action = "Take command line arguments"
            ' With no arguments the step only advances the sequence; with one or more, the count
            ' is logged, and a failed log write ends the start-up with status "Cancelled" instead
            ' of "Failed".
            Select Case My.Application.CommandLineArgs.Count ' Commandline arguments
                Case 0 ' No command line arguments.
                Case Else ' External call is coming in. payload is the external call.
                    tLocals.Action = "External call with " & CStr(My.Application.CommandLineArgs.Count) & " parameters."
                    Log_write(tLocals, 0, False)
                    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                        Debugger.Break()
                        tLocals.Error_count += 1
                        tLocals.Status = "Cancelled"
                        tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
                    End If
                    uOp.Success = False ' Reset

                    Debugger.Break()
                    For Each tArg As String In My.Application.CommandLineArgs
                        If tArg.Length >= 4 Then
                            tLocals.Msg = tArg.Chars(1)  ' Character selection is zero-based
                            tLocals.Msg = CStr(Val(tArg.Chars(1))) ' Werks
                            tLocals.Msg = tArg.Chars(2)  ' Character selection is zero-based ' Why did that not work?
                            tLocals.Msg = tArg.Chars(3)  ' the "/" is not recorded in tArg.Chars(0)
                        End If
                    Next
            End Select

            uApp.Startup_sequence = StartupSequenceType.Take_command_line_arguments
        End If

        If uApp.Startup_sequence < StartupSequenceType.Fill_details_controls Then ' 37. 
            ' Fills txtKernel_distribute only on the development machine and only while the box is
            ' empty, so the query is not repeated once the box holds text.
            If uMachine.Name = uMachine.Development_machine_name Then
                tLocals.Action = "Fill txtKernel_distribute.Text"
                If txtKernel_distribute.Text = "" Then
                    uMemory_ProgFiles.Table_name = "Preference_common"
                    uMemory_ProgFiles.Cmd_str = "SELECT * FROM " & uMemory_ProgFiles.Table_name
                    Database_general(uMemory_ProgFiles)
                    ' Unlike the other checks, this one also needs the query's own Success flag,
                    ' which is then reset before uMemory_ProgFiles is used again.
                    If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Or Not uMemory_ProgFiles.Success Then
                        Debugger.Break()
                        tLocals.Error_count += 1
                        tLocals.Status = "Failed"
                        tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2 ' This statement exits from the dataset checker
                    End If
                    uMemory_ProgFiles.Success = False ' Reset

                    tLocals.Msg = ""
                    uOp.Success = False ' Reset
                    ' Only the first row of Preference_common is read. A non-null
                    ' Kernel_distribute_date gives text such as "<date>, <time>"; a null one
                    ' leaves the box empty.
                    If uMemory_ProgFiles.Rows_affected > 0 Then
                        If Not IsDBNull(uMemory_ProgFiles.Dataset.Tables(uMemory_ProgFiles.Table_name).Rows(0).Item("Kernel_distribute_date")) Then
                            tLocals.Action = "Dataset read"
                            txtKernel_distribute.Text = CStr(uMemory_ProgFiles.Dataset.Tables(uMemory_ProgFiles.Table_name).Rows(0).Item("Kernel_distribute_date"))
                            txtKernel_distribute.Text = txtKernel_distribute.Text & ", "
                            txtKernel_distribute.Text = txtKernel_distribute.Text & uMemory_ProgFiles.Dataset.Tables(uMemory_ProgFiles.Table_name).Rows(0).Item("Kernel_distribute_time")
                        End If
                        tLocals.Action = "Fill txtKernel_distribute.Text"
                    End If
                End If
            End If

            uApp.Startup_sequence = StartupSequenceType.Fill_details_controls
        End If

        ' Last step: only after Template_testing passes the checks does Startup_sequence reach
        ' StartupSequenceComplete, which the top guard uses to ignore later calls once
        ' Initialising is off.
        If uApp.Startup_sequence < StartupSequenceType.StartupSequenceComplete Then ' 38.
            tLocals.Action = "Template testing"
            Template_testing()
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Debugger.Break()
                tLocals.Error_count += 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
            End If
            uOp.Success = False ' Reset

            uApp.Startup_sequence = StartupSequenceType.StartupSequenceComplete
        End If

' Normal completion falls through this label too; Err.Number is then 0 and only the three error
' fields are copied.
ErrorHandler_carry_on:
        tLocals.Error_number = Err.Number
        tLocals.Error_description = Err.Description
        tLocals.Error_source = Err.Source
        If Err.Number Then
            tLocals.Error_count += 1
            tLocals.Success = udtBoolean_extended.False_
            uError.Count += 1
            ' Both the local and the shared error count are tested, so repeated errors, in this
            ' call or across calls, hand over to Infinite_loop once either reaches
            ' udtError.Infinite_loop_limit.
            If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(tLocals)
            ' While the app is terminating, errors are only counted, not displayed or resumed.
            If uApp.Terminating = 0 Then
                Select Case tLocals.Error_number
                    Case 0 : Error_clear(tLocals, False) : Resume
                    ' Error 51 resumes at the statement after the failing one, inside the step;
                    ' any other error is displayed and control falls through to Get_out without
                    ' that step's sequence value being raised.
                    Case 51 : Debugger.Break() : Resume Next
                    Case Else : Debugger.Break() : Error_display(tLocals)
                End Select
            End If
        End If

Get_out:                                                      ' Normal end and error end go here
        uApp.Progressbar_show = False
        ToolStripProgressBar1_set(True)
        ' "Cancelled" and "Failed" are kept; any other status becomes "Completion", or "Dialogue
        ' active" while a dialogue is open, and Action takes that status only when Action is
        ' empty.
        If tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Then ' Keep value
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Status = "Completion"
            If uDialogue.Active Then
                tLocals.Status = "Dialogue active"
            End If
        End If
        If tLocals.Action = "" And tLocals.Status <> "Cancelled" And tLocals.Status <> "Failed" Then
            tLocals.Action = tLocals.Status
        End If

        ' Example: one trapped error leaves Error_count at 1 and gives False_; True_ needs no
        ' errors, no cancel or failure, a non-empty event, uError.Number 0 and no termination.
        If tLocals.Error_count > 0 Or tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Success = udtBoolean_extended.True_
        End If
        Log_write(tLocals, 0, False)
        uOp.Subr = tLocals.Subr

        ' Start-up is marked finished only when no dialogue is open; while one is, Initialising
        ' stays True so that the dialogue's follow-up can call this method again.
        If Not uDialogue.Active Then
            uApp.Initialising = False
            uOp.Form_initialising = False
            uOp.Form_loaded = True
            tLocals.Action = "Start-up sequence completion"
            ' Because Success is set to True_ here, uOp.Success ends True at Get_out_2 whenever
            ' this block runs, whatever was computed above.
            tLocals.Success = udtBoolean_extended.True_
            Log_write(tLocals, 0, False)
        End If

        Context_sensitive_help_set()

        uOp.Subr = tLocals.Subr

        Statuslabel1_set(tMsg, False)
        Statuslabel2_set("", Nothing)

        uOp.Subr = ""
        Ready(True, tMsg)

Get_out_2:
        ' After a call from either top dialogue button handler uOp.Event_ is cleared; on every
        ' path uOp.Success is then set from tLocals.Success for the caller.
        If uOp.Called_from = "Top dialogue_okay_button_Click_handler" Or uOp.Called_from = "Top dialogue_cancel_button_Click" Then uOp.Event_ = ""
        If tLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
#Region "Dimensions"
        Dim tLocals As New udtLocals
        tLocals.Subr = "frmMain_FormClosed"
#End Region

        uApp.Shutdown = True
        ToolStripStatusLabel1.Text = "Status: Shutting down."
        NotifyIcon1.Visible = False : NotifyIcon1.Dispose()
        uApp.Progressbar_step = 0
        uApp.Progressbar_steps_total = 0
        ' The total was just zeroed, so this always sets 6; frmMain_FormClosing uses 11, but only
        ' when no total is set yet.
        If uApp.Progressbar_steps_total = 0 Then uApp.Progressbar_steps_total = 6 ' shutdown steps in form closing
        uApp.Progressbar_show = True : ToolStripProgressBar1_set(True)
        ' When End_game started the close, uOp.Called_from is "End game" and End_game is not
        ' called again. The two version-check callers keep their Called_from value; any other
        ' caller is replaced with uOp.Subr first.
        If uOp.Called_from <> "End game" Then
            If uOp.Called_from = "Version check" Or uOp.Called_from = "Version check after dialogue tab" Then
            Else
                uOp.Called_from = uOp.Subr
            End If
            End_game()
        End If

        ' End stops the process at once; the Catch only records the exception message locally
        ' before leaving.
        Try
            End
        Catch ex As Exception
            Debugger.Break()
            tLocals.Error_description = ex.Message
            tLocals.Error_count += 1
            tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
        End Try

Get_out_2:
        Exit Sub

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
#Region "Dimensions"
        Dim tLocals As New udtLocals
        uOp.Event_ = "frmMain_FormClosing"
        tLocals.Subr = uOp.Event_
#End Region

        uApp.Shutdown = True
        ToolStripStatusLabel1.Text = "Status: Shutting down."

        ' The "begins" entry is logged only for an internal shutdown; when End_game started the
        ' close, only the completion entry below is written.
        If uOp.Called_from <> "End game" Then ' Internal shutdown
            tLocals.Action = "Shut-down sequence begins"
            tLocals.Success = udtBoolean_extended.True_
            Log_write(tLocals, 0, False)
        End If
        NotifyIcon1.Visible = False : NotifyIcon1.Dispose()
        ' The progress step is kept when End_game started the close, and 11 is used only if no
        ' total was set, so progress already running continues.
        If uOp.Called_from <> "End game" Then uApp.Progressbar_step = 0
        If uApp.Progressbar_steps_total = 0 Then uApp.Progressbar_steps_total = 11 ' shutdown steps in form closing
        uApp.Progressbar_show = True : ToolStripProgressBar1_set(True)
        If uOp.Called_from <> "End game" Then
            If uOp.Called_from = "Version check" Or uOp.Called_from = "Version check after dialogue tab" Then
            Else
                ' Called_from becomes "frmMain_FormClosing", the event name set at the top, unless
                ' a version check is the caller.
                uOp.Called_from = tLocals.Subr
            End If
            End_game()
        End If

        tLocals.Action = "Shut-down sequence completion"
        tLocals.Success = udtBoolean_extended.True_
        Log_write(tLocals, 0, False)

        ' With App_name empty, frmMain_Move and frmMain_Resize return at once, so layout events
        ' raised while closing skip Form_resize.
        uApp.App_name = "" ' External shutdown
        Try
            ' When End_game's Application.Exit raises this event again, under Mono it holds its lock
            ' on the open forms: End here would run the finalizers of the undisposed forms, which wait
            ' 40 s for that lock or fail the exit with code 255. End_game ends once they are disposed.
            If e.CloseReason <> CloseReason.ApplicationExitCall Then End
        Catch ex As Exception
            Debugger.Break()
            tLocals.Error_description = ex.Message
            tLocals.Error_count += 1
            tLocals.Success = udtBoolean_extended.False_ : GoTo Get_out_2
        End Try

Get_out_2:
        ' Reached on both the normal path and the exception path, so uOp.Event_ is cleared either
        ' way.
        uOp.Event_ = "" ' Reset uOp while not shutting down
        Exit Sub

    End Sub

    Private Sub frmMain_GotFocus(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.GotFocus
        ' With the first run wizard flag set, only Debugger.Break runs and focus is not moved;
        ' otherwise focus goes to tabHome.
        If uUser.First_run_wizard Then
            Debugger.Break()
        Else
            tabHome.Focus()
        End If
    End Sub

    Private Sub frmMain_KeyPress(sender As Object, kp As KeyPressEventArgs) Handles Me.KeyPress
        ' Each character typed while the form receives keys is passed to Key_press_handle.
        Key_press_handle(kp)

    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal k As KeyEventArgs) Handles Me.KeyDown
        ' On key down, so that Key_handle's k.Handled stops the tab control from also moving on
        ' Ctrl+PgUp/PgDn (under Mono, KeyPreview lets the form handle the key first).
        Key_handle(k)

    End Sub

    Private Sub frmMain_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' Unlike frmMain_Resize there is no Initialising check, so moving the form to its saved
        ' position during start-up already calls Form_resize; only an empty App_name stops it.
        If uApp.App_name = "" Then Exit Sub

        Form_resize()
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If uApp.App_name = "" Then Exit Sub
        ' Resize events during start-up, such as setting Height and Width from the saved bounds,
        ' are ignored until frmMain_Load_part_02 clears uApp.Initialising.
        If uApp.Initialising Then Exit Sub

        Form_resize()

    End Sub

    Private Sub MainMenu1_MouseHover(sender As Object, e As EventArgs) Handles MainMenu1.MouseHover
        ' Hovering replaces the whole help text; MainMenu1_MouseLeave then calls
        ' Context_sensitive_help_set to set the help again.
        txtCon_help.Text = "This is the Menu Bar." & vbNewLine
        txtCon_help.Text = txtCon_help.Text & ( _
            "Most of the functions of " & uApp.App_name & " are in the tabs you see below me. " & _
            "Some additional functions are available in the menus. One useful example is Settings, " & _
            "in the Edit Menu, where you can select your preferences.")

    End Sub

    Private Sub MainMenu1_MouseLeave(sender As Object, e As EventArgs) Handles MainMenu1.MouseLeave

        Context_sensitive_help_set()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        uOp.Subr = "ExitToolStripMenuItem_Click"
        ' Close raises frmMain_FormClosing, which starts the shutdown sequence and calls End_game.
        Me.Close()

    End Sub

    Public Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        ' Inserting at TabPages.Count appends the page at the end; Preferences_changed is set only
        ' when the page was newly added.
        If Not tabControl_main.TabPages.Contains(tabSettings) Then
            tabControl_main.TabPages.Insert(tabControl_main.TabPages.Count, tabSettings)
            uUser.Preferences_changed = True
        End If
        ' The current tab's name goes to Tab_last before Settings is selected, so the previous tab
        ' is still known afterwards.
        uUser.Tab_last = tabControl_main.SelectedTab.Name
        tabControl_main.SelectedIndex = tabControl_main.TabPages.IndexOf(tabSettings)

    End Sub

    Private Sub RefreshToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshToolStripMenuItem.Click
        uOp.Event_ = "RefreshToolStripMenuItem_Click"
        Form_refresh(True)
        uOp.Event_ = ""

    End Sub

    Private Sub FirstRunWizardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FirstRunWizardToolStripMenuItem.Click
        ' Forwards to the first-run wizard button's handler with no sender or arguments.
        btnSettings_first_run_wizard_Click(Nothing, Nothing)

    End Sub

    Private Sub SearchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SearchToolStripMenuItem.Click

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        uOp.Subr = "AboutToolStripMenuItem_Click"
        If Not tabControl_main.TabPages.Contains(tabAbout) Then
            ' Appended, flagged and selected the same way as the Settings page, with the previous
            ' tab stored in Tab_last.
            tabControl_main.TabPages.Insert(tabControl_main.TabPages.Count, tabAbout)
            uUser.Preferences_changed = True
        End If

        uUser.Tab_last = tabControl_main.SelectedTab.Name
        tabControl_main.SelectedIndex = tabControl_main.TabPages.IndexOf(tabAbout)
        uOp.Subr = ""

    End Sub

    Private Sub EnterRegistrationCodeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnterRegistrationCodeToolStripMenuItem.Click
        uOp.Subr = "EnterRegistrationCodeToolStripMenuItem_Click"
        Enter_registration_code()
        uOp.Subr = ""

    End Sub

    Public Sub Enter_registration_code_tool_strip_menu_item_visibility(tVisibility As Boolean)
        ' Lets other code show or hide the menu item that start-up sets from uReg.Registered.
        EnterRegistrationCodeToolStripMenuItem.Visible = tVisibility

    End Sub

    Public Sub Enter_registration_code()
#Region "Dimensions"
        uOp.Event_ = "Enter registration code"
        uOp.Subr = uOp.Event_
#End Region

        ' The prompt gets uOp.Subr as its caller name; uOp.Result is then cleared along with Subr
        ' and Event_, so nothing from the input box is read here.
        Inputbox_LIS_top("Please enter a registration code.", "", _
            uOp.Subr)
        uOp.Result = Nothing ' Reset
        uOp.Subr = ""
        uOp.Event_ = ""

    End Sub

    Private Sub AdministratorLoginToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AdministratorLoginToolStripMenuItem.Click
        If Not tabControl_main.TabPages.Contains(tabPassword) Then
            ' Appended and selected like Settings and About, but neither Preferences_changed nor
            ' Tab_last is changed.
            tabControl_main.TabPages.Insert(tabControl_main.TabCount, tabPassword)
        End If

        tabControl_main.SelectedIndex = tabControl_main.TabPages.IndexOf(tabPassword)
    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click
        ' A single click is handled exactly like a double click.
        NotifyIcon1_DoubleClick(sender, e)
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        uOp.Subr = "NotifyIcon1_DoubleClick"
        ' Restores the form from the tray: saved bounds all at 0 maximise it; otherwise
        ' Start_maximised decides, and a normal window gets the saved bounds through CInt, without
        ' the zero-left adjustment made at start-up.
        NotifyIcon1.Visible = False
        Show()
        If uUser.Main_top = 0 And uUser.Main_left = 0 And uUser.Main_height = 0 And uUser.Main_width = 0 Then
            WindowState = FormWindowState.Maximized
        Else
            If uUser.Start_maximised = True Then
                WindowState = FormWindowState.Maximized
            Else
                WindowState = FormWindowState.Normal
                Top = CInt(uUser.Main_top)
                Left = CInt(uUser.Main_left)
                Height = CInt(uUser.Main_height)
                Width = CInt(uUser.Main_width)
            End If
        End If

        uOp.Subr = ""

    End Sub
End Class
