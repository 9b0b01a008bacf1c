' Keeps the main form's window geometry, keyboard shortcuts and status strip in step with the
' shared application state in uApp, uOp and uUser. Resizing clamps a normal window to the screen
' and saves its position and size into uUser, while minimising may move the form to the system
' tray. Key handling maps Ctrl plus a digit or a Page key to tab selection, and F1, F5 and Escape
' to help, refresh and consumption, then clears the shared event name. The status label routines
' build their text from the shared state, step the progress bar on each Statuslabel1_set call, and
' repaint the form, while the hover and leave handlers swap the contents of the help text box.
Imports System
Imports System.Management
Imports Devart.Data.SQLite
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports System.Math
Imports System.IO.Ports
Imports System.Device.Location
Imports Template.Subroutines
Imports Template.Declarations
Imports Template.Declarations_common
Imports Template.Kernel_common
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '==========
    Sub Form_minimum_size()

        '----------
        'DESCRIPTION
        'Set the form minimum size according to the currently selected tab.
        '----------

        ' ReSharper disable once NotAccessedVariable
        Dim Form_height, Form_width As Int16

        Form_height = Me.MinimumSize.Height
        Form_width = Me.MinimumSize.Width

        'Set routine name
        uOp.Subr = "Me minimum size"
        ' Branches on the selected tab's Name; none of the listed tab cases sets a size, so
        ' MinimumSize is left as it was.
        Select Case tabControl_main.SelectedTab.Name
            Case tabHome.Name
            Case tabAbout.Name
            Case tabDiagnostic.Name
            Case tabPassword.Name
            Case tabMemory_query.Name
                Stop
            Case tabSettings.Name
            Case tabSystem_information.Name
            Case Else
                Stop
        End Select

        'Bye.
        uOp.Subr = ""

    End Sub

    '==========
    Private Sub Form_resize()

        ' Runs only after startup: it returns at once while App_name is empty or either
        ' initialising flag is set, so window moves made during startup are not saved into uUser
        ' as the user's geometry.
        Dim uL As udtLocals
        Dim Height_now, Left_now, Top_now, Width_now, WindowState_now As Integer

        'Initialize variables
        uL = New udtLocals

        'Set routine name
        If uApp.App_name = "" Or uApp.Initialising Or uOp.Form_initialising Then Exit Sub
        uL.Subr = "frmMain_Resize"

        'Get the screen resolution
        Dim intHeight As Integer = My.Computer.Screen.Bounds.Height
        Dim intWidth As Integer = My.Computer.Screen.Bounds.Width
        Dim intAvailableWidth As Integer = My.Computer.Screen.WorkingArea.Height
        Dim intAvailableHeight As Integer = My.Computer.Screen.WorkingArea.Width

        WindowState_now = CInt(Me.WindowState)
        Top_now = Me.Top
        Left_now = Me.Left
        Height_now = Me.Height
        Width_now = Me.Width

        '----------
        'DESCRIPTION
        ' When the form is resized, or moved, adjust the components
        'accordingly.
        '----------

        Select Case CInt(Me.WindowState)

            ' Minimising hides the form and shows the tray icon only when the user's Min_sys_tray
            ' setting is on; otherwise nothing else happens here.
            Case FormWindowState.Minimized

                'When closed, the form is minimised. For VOnDOS, we depart discrectly in the night.
                If uUser.Min_sys_tray Then
                    Me.Hide()
                    NotifyIcon1.Visible = True
                End If

            ' Maximising hides the tray icon, while restoring to Normal does not touch it.
            Case FormWindowState.Maximized

                NotifyIcon1.Visible = False

                If Me.Left < 10 Or Me.Left > My.Computer.Screen.Bounds.Width - 10 Then
                End If

            Case FormWindowState.Normal

                If uOp.Form_initialising Then
                    Me.Top = CInt(uUser.Main_top)
                    Me.Left = CInt(uUser.Main_left)
                    Me.Height = CInt(uUser.Main_height)
                    Me.Width = CInt(uUser.Main_width)
                Else

                    'Top
                    If Me.Top < uApp.Default_top + 10 Then
                        ' Top is snapped to Default_top whenever it lies less than 10 pixels below
                        ' it or anywhere above it: with Default_top 30, a Top of 35 or 0 becomes
                        ' 30, while 40 stays.
                        Me.Top = uApp.Default_top
                    End If
                    'Left
                    If Me.Left <= 2 Then
                        ' Left is snapped only when the form touches or passes the screen's left
                        ' edge, at 2 pixels or less.
                        Me.Left = uApp.Default_left
                    End If

                    'Height and width
                    If Me.Top + Me.Height > My.Computer.Screen.Bounds.Height - 10 Then
                        ' A bottom edge within 10 pixels of the screen bottom, or beyond it, is
                        ' trimmed to end exactly at the screen bottom: on a 1080 pixel screen, Top
                        ' 30 and Height 1045 put the bottom at 1075, which is above 1070, so
                        ' Height becomes 1050.
                        Me.Height = My.Computer.Screen.Bounds.Height - Me.Top
                    End If
                    If Me.Left + Me.Width > My.Computer.Screen.Bounds.Width - 10 And Me.Left + Me.Width < My.Computer.Screen.Bounds.Width + 20 Then
                        ' Width is trimmed only when the right edge lies between 10 pixels inside
                        ' and 20 pixels outside the screen's right side: on a 1920 pixel screen,
                        ' Left 100 and Width 1825 give 1925, so Width becomes 1820, while a right
                        ' edge at 2000 is left alone.
                        Me.Width = My.Computer.Screen.Bounds.Width - Me.Left
                    End If
                    If Me.Height > My.Computer.Screen.Bounds.Height - uApp.Default_top Then
                        ' Height is capped so the form fits below Default_top; with the numbers
                        ' above, 1080 - 30 = 1050, so the earlier trim already meets it.
                        Me.Height = My.Computer.Screen.Bounds.Height - uApp.Default_top
                    End If

                    ' The final geometry is stored in uUser as Short values, and CShort throws an
                    ' OverflowException for anything outside -32768 to 32767.
                    uUser.Main_top = CShort(Me.Top)
                    uUser.Main_left = CShort(Me.Left)
                    uUser.Main_height = CShort(Me.Height)
                    uUser.Main_width = CShort(Me.Width)

                End If

        End Select

        If uApp.Debug Then
            uL.Msg = NotifyIcon1.Visible
            WindowState_now = CInt(Me.WindowState)
            Top_now = Me.Top
            Left_now = Me.Left
            Height_now = Me.Height
            Width_now = Me.Width
        End If

        'All done
        uOp.Subr = ""

    End Sub

    '==========
    Private Sub Key_handle(ByRef k As KeyEventArgs)

        ' Handles a key event in a fixed order. It records itself as the current event unless
        ' another one is already recorded, and it acts only on keys not yet marked Handled. At the
        ' end it clears uOp.Subr and, if the event name is unchanged, resets status label 1 for a
        ' handled key and clears the event name.
        Dim uL As udtLocals
        Dim TabItem_number As Short
        Dim TabItem_number_dec As Short

        'Initialise variables
        uL = New udtLocals

        'Set routine name
        If uOp.Event_ = "" Then uOp.Event_ = "Key handle"
        ' uL.Subr copies whatever event name is current, so when a caller has already set
        ' uOp.Event_, this handler clears that name too, as long as nothing changes it meanwhile.
        uL.Subr = uOp.Event_

        'catch the various KeyEventArgs present in k on exit
        If uApp.Debug Then
            uL.Msg = k.ToString()
            uL.Msg = Chr(k.KeyCode)
            uL.Msg = k.KeyCode
            uL.Msg = k.KeyData
            uL.Msg = k.KeyValue
            uL.Msg = k.Modifiers
            uL.Msg = k.Shift
            uL.Msg = k.Control
            uL.Msg = k.Alt
        End If

        'Skip this if the keyevent was already handled
        If Not k.Handled Then

            '----------
            'DESCRIPTION
            'Handle certain desired keypresses, calling the appropriate subroutine for each.
            '----------

            '======================
            'ONLY CONTROL KEY PRESSED

            If k.Control And Not k.Shift And Not k.Alt Then

                ' KeyCode, not KeyValue: under Mono KeyValue also carries the modifier bits (Ctrl+3 gives
                ' 131123, not 51), so no case would match.
                Select Case k.KeyCode

                    ' Ctrl plus a digit picks a tab by its 1-based number: Ctrl+3 has KeyCode 51,
                    ' and 51 - 48 = 3 selects index 2. Ctrl+9 always selects the last tab, and a
                    ' number beyond TabCount also falls back to the last tab, so with four tabs
                    ' Ctrl+6 selects index 3.
                    Case Asc("1") To Asc("9")
                        TabItem_number = CShort(k.KeyCode) - Asc("0")
                        If TabItem_number <= 0 Then
                            tabControl_main.SelectTab(0)
                        ElseIf TabItem_number = 9 Then
                            tabControl_main.SelectTab(tabControl_main.TabCount - 1)
                        ElseIf TabItem_number <= tabControl_main.TabCount Then
                            tabControl_main.SelectTab(CInt(TabItem_number) - 1)
                        Else
                            tabControl_main.SelectTab(tabControl_main.TabCount - 1)
                        End If
                        k.Handled = True

                    ' Keypad digits follow the same rules, counting from Keys.NumPad0 (96), so
                    ' NumPad2 (98) selects index 1.
                    Case Keys.NumPad1 To Keys.NumPad9
                        'Select a tab by its number on the numeric keypad
                        TabItem_number_dec = CShort(k.KeyCode) - Keys.NumPad0
                        If TabItem_number_dec <= 0 Then
                            tabControl_main.SelectTab(0)
                        ElseIf TabItem_number_dec = 9 Then
                            tabControl_main.SelectTab(tabControl_main.TabCount - 1)
                        ElseIf TabItem_number_dec <= tabControl_main.TabCount Then
                            tabControl_main.SelectTab(CInt(TabItem_number_dec) - 1)
                        Else
                            tabControl_main.SelectTab(tabControl_main.TabCount - 1)
                        End If
                        k.Handled = True

                    ' KeyCode 33 is Keys.PageUp; it moves one tab to the right and wraps from the
                    ' last tab to index 0.
                    Case 33 'Page up
                        'Select the next tab
                        If tabControl_main.SelectedIndex >= tabControl_main.TabCount - 1 Then
                            tabControl_main.SelectedIndex = 0
                        Else
                            tabControl_main.SelectedIndex += 1
                        End If
                        k.Handled = True

                    ' KeyCode 34 is Keys.PageDown; it moves one tab to the left and wraps from
                    ' index 0 to the last tab.
                    Case 34 'Page down
                        'Select the previous tab
                        If tabControl_main.SelectedIndex <= 0 Then
                            tabControl_main.SelectedIndex = tabControl_main.TabCount - 1
                        Else
                            tabControl_main.SelectedIndex -= 1
                        End If
                        k.Handled = True

                End Select

                '======================
                'ONLY ALT KEY PRESSED	
            ElseIf k.Alt And Not k.Shift And Not k.Control Then
            Else
                'NOTHING OR ALL KEYS PRESSED

                Select Case k.KeyCode

                    ' Escape is marked handled on every tab, though no tab case acts on it.
                    Case Keys.Escape
                        Select Case tabControl_main.SelectedTab.Name
                            Case tabHome.Name
                        End Select
                        k.Handled = True

                    ' F1 puts the default F1 text back into the help box.
                    Case Keys.F1
                        txtCon_help.Text = uCon_help.F1_default
                        k.Handled = True

                    ' F5 refreshes the whole form, and uOp.Subr is set back to this handler's name
                    ' once Form_refresh returns.
                    Case Keys.F5
                        Form_refresh(True)
                        uOp.Subr = uL.Subr
                        k.Handled = True

                End Select

            End If

        End If

        'All done
        uOp.Subr = ""
        ' The event name is cleared only when it still matches the name taken at entry, so an
        ' event renamed during the handler is left for its new owner.
        If uOp.Event_ = uL.Subr Then
            ' A handled key may have changed the tab, which leaves "working..." in status label 1 for
            ' the owner of the event to reset, as other event handlers do.
            If k.Handled Then Statuslabel1_set("", False)
            uOp.Event_ = ""
        End If

    End Sub

    '==========
    Sub Statuslabel1_set(Optional tStatus As String = "", Optional tSilent As Boolean = False)

        '----------
        'DESCRIPTION
        'Set the status label 1.
        '----------

        Dim mSubr As String = "Set status label 1"

        ' Each call first restores black, regular text and steps the progress bar without
        ' repainting, so the single Me.Refresh at the end repaints once. With Progressbar_show on,
        ' every status update therefore advances the bar by one step.
        ToolStripStatusLabel1.ForeColor = Color.Black
        ToolStripStatusLabel1.Font = New Drawing.Font(ToolStripStatusLabel1.Font, FontStyle.Regular)
        ToolStripProgressBar1_set(False)

        ' Any text containing "Diagnostic" is shown exactly as given, with no name prefix and
        ' whatever the startup flags are.
        If InStr(tStatus, "Diagnostic") > 0 Then
            ToolStripStatusLabel1.Text = tStatus

        ElseIf uApp.Initialising Or uOp.Form_initialising Then
            ' During startup, development, testing, debug and administer sessions get detailed
            ' text, while other machines see only a starting-up message.
            If uMachine.Development_machine Or uMachine.Testing_machine Or uApp.Debug Or uOp.Administer Then
                If tStatus = "" Then
                    ' With no text and no current routine, a session that is not administering
                    ' sees "<name> is starting up..."; otherwise the current routine is shown, so
                    ' English_name "Foo" and Subr "Me minimum size" give "Foo: Me minimum size:
                    ' working...".
                    If uOp.Subr = "" And Not uOp.Administer Then
                        ToolStripStatusLabel1.Text = uApp.English_name & " is starting up..."
                    Else
                        ToolStripStatusLabel1.Text = uApp.English_name & ": " & uOp.Subr & ": working..."
                    End If
                Else
                    ' Given text gets the English name as a prefix only when that name is set, so
                    ' "Loading." becomes "Foo: Loading.".
                    If IsNothing(uApp.English_name) Or uApp.English_name = "" Then
                        ToolStripStatusLabel1.Text = tStatus
                    Else
                        ToolStripStatusLabel1.Text = uApp.English_name & ": " & tStatus
                    End If
                    If InStr(ToolStripStatusLabel1.Text, "working") > 0 Then ToolStripStatusLabel1.Text = ToolStripStatusLabel1.Text
                End If
            Else
                ' Ordinary machines never see the passed text during startup, only the generic
                ' message, with the name once it is known.
                If uApp.English_name = "" Then
                    ToolStripStatusLabel1.Text = "Starting up..."
                Else
                    ToolStripStatusLabel1.Text = uApp.English_name & " is starting up..."
                End If
            End If
        Else
            If tStatus = "" Then
                If uOp.Subr = "" Then
                    ' After startup, an empty status with no running routine is handed to Ready,
                    ' with tSilent inverted.
                    Ready(Not tSilent, "")
                Else
                    ToolStripStatusLabel1.Text = uApp.English_name & ": " & uOp.Subr & ": working..."
                End If
            Else
                If IsNothing(uApp.English_name) Or uApp.English_name = "" Then
                    ToolStripStatusLabel1.Text = tStatus
                Else
                    ToolStripStatusLabel1.Text = uApp.English_name & ": " & tStatus
                    If InStr(ToolStripStatusLabel1.Text, "working") > 0 Then ToolStripStatusLabel1.Text = ToolStripStatusLabel1.Text
                End If
            End If

        End If

        ' In debug runs the final text is also copied into uOp.Result.
        If uApp.Debug Then uOp.Result = ToolStripStatusLabel1.Text

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Sets label 1 with an explicit colour and style, and an empty text becomes
    ''' "&lt;Internal_name&gt; status: Ready.". tStyle defaults to Nothing, which is
    ''' FontStyle.Regular (0), and like the other overload this one steps the progress bar before
    ''' setting the text.
    ''' </summary>
    Sub Statuslabel1_set(tStatus1 As String, tColour As System.Drawing.Color, Optional ByRef tStyle As System.Drawing.FontStyle = Nothing)

        '----------
        'DESCRIPTION
        'Set the status line.
        '----------

        Dim mSubr As String = "Set status label 1"

        ToolStripProgressBar1_set(False)

        If tStatus1 = "" Then
            ToolStripStatusLabel1.Text = uApp.Internal_name & " status: Ready."
        Else
            ToolStripStatusLabel1.Text = tStatus1
        End If
        ToolStripStatusLabel1.ForeColor = tColour
        ToolStripStatusLabel1.Font = New Drawing.Font(ToolStripStatusLabel1.Font, tStyle)

        If uApp.Debug Then uOp.Result = ToolStripStatusLabel1.Text

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Shows a routine's failure in bold red, so tSubr "Backup" gives "Backup failed.".
    ''' </summary>
    Sub Statuslabel1_failed(tSubr As String)

        Statuslabel1_set(tSubr & " failed.", Color.Red, FontStyle.Bold)

    End Sub

    ''' <summary>
    ''' Advances or resets the shared progress counters in uApp. While Progressbar_show is on, each
    ''' call adds one step and shows the bar; when it is off, the counters are zeroed and the bar is
    ''' hidden.
    ''' </summary>
    Sub ToolStripProgressBar1_set(Optional tRefresh As Boolean = True)

        '----------
        'DESCRIPTION
        'Set ToolStripProgressBar1.
        ' -Once set, we will assume for the while the same step total.
        ' -If the step total changes, then call Estimate_expected again.
        '----------

        Dim mSubr As String = "ToolStripProgressBar1 set"

        If uApp.Progressbar_show Then
            uApp.Progressbar_step += 1
            If uApp.Progressbar_step > uApp.Progressbar_steps_total Then
                Stop
                ' A step past the total raises the total to that step, so Value never exceeds
                ' Maximum; with a total of 0, the first call makes both the step and the total 1.
                uApp.Progressbar_steps_total = uApp.Progressbar_step
            End If
            ToolStripProgressBar1.Enabled = True
            ToolStripProgressBar1.Visible = True
            ' Maximum is set only from a positive total, because a ProgressBar's Value must stay
            ' within Minimum and Maximum. For example, a total of 10 with step 3 becomes step 4,
            ' Maximum 10 and Value 4.
            If uApp.Progressbar_steps_total > 0 Then ToolStripProgressBar1.Maximum = uApp.Progressbar_steps_total
            ToolStripProgressBar1.Value = uApp.Progressbar_step
        Else
            uApp.Progressbar_step = 0
            uApp.Progressbar_steps_difference = 0
            uApp.Progressbar_steps_total = 0
            ToolStripProgressBar1.Enabled = False
            ToolStripProgressBar1.Visible = False
        End If
        ' The remaining-steps difference is recomputed after either branch: 10 - 4 = 6 in the
        ' example above, and 0 after a reset.
        uApp.Progressbar_steps_difference = uApp.Progressbar_steps_total - uApp.Progressbar_step

        ' The status label routines pass False here and repaint once themselves.
        If tRefresh Then Me.Refresh()

    End Sub

    ''' <summary>
    ''' Builds the text for status label 2 from a version line, the first run wizard state or the
    ''' current tab, then sizes the label to the text length and repaints. A passed colour replaces
    ''' black, and the font is rebuilt from label 1's font in regular style.
    ''' </summary>
    Sub Statuslabel2_set(Optional tStatus As String = "",
                         Optional tColour As System.Drawing.Color = Nothing)

        '----------
        'DESCRIPTION
        'Set the first status label.
        '----------
        Dim uL As udtLocals
        Dim Current_tab As String
        Dim Status_label1 As String

        'Initialise variables
        uL = New udtLocals

        Status_label1 = ""
        uL.Subr = "Set status label 2"

        ToolStripStatusLabel2.ForeColor = Color.Black
        ' An omitted tColour is Color.Empty, which equals Nothing here, so the label stays black.
        If tColour <> Nothing Then ToolStripStatusLabel2.ForeColor = tColour
        ToolStripStatusLabel2.Font = New Drawing.Font(ToolStripStatusLabel1.Font, FontStyle.Regular)

        Status_label1 = "Version " & Application.ProductVersion
        If uOp.Form_initialising Then
            If uApp.App_build_number > 0 Then
                Status_label1 = Status_label1 & ", build: " & uApp.App_build_number
            End If
        End If
        If uApp.App_revision_date <> Date.MinValue Then
            Status_label1 = Status_label1 & ", " & uApp.App_revision_date & "."
        End If
        If Strings.Right(Status_label1, 1) <> "." Then Status_label1 = Status_label1 & "."

        'Upgrading...
        If tStatus = "Upgrading..." Then
            'Initial execution
        ElseIf uOp.Form_initialising Then
            ' During startup the passed text is replaced by the version line, plus the wizard step
            ' when the wizard is on and no dialogue is active. "Upgrading..." is kept in every
            ' phase by the branch above.
            tStatus = Status_label1
            'Some sort of message wanted in status bar 2
            If uUser.First_run_wizard And Not uDialogue.Active Then
                tStatus = tStatus & " First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & "."
            End If
            'Calm after the storm...
        Else
            'Something should be displayed on status bar...
            If uUser.First_run_wizard Then
                ' After startup the wizard step goes in front of any passed text and the label
                ' turns red, giving "First run wizard step 2 of 5. " followed by the text.
                tStatus = "First run wizard step " & CStr(uUser.First_run_wizard_step) & " of " & CStr(uUser.First_run_wizard_max) & ". " & tStatus
                ToolStripStatusLabel2.ForeColor = Color.Red
            Else
                Current_tab = tabControl_main.SelectedTab.Name
                Select Case Current_tab
                    Case tabHome.Name
                        'About tab
                    Case tabAbout.Name
                    Case tabDiagnostic.Name
                    Case tabPassword.Name
                    Case tabMemory_query.Name
                        ' The memory query tab always shows the row count from uMemory in place of
                        ' any passed text, while the music tab uses gMusic.Message only when no
                        ' text was passed.
                        tStatus = "Records found: " & CStr(uMemory.Rows_affected) & "."
                    Case tabSettings.Name
                    Case tabSystem_information.Name
                    Case tabMusic.Name
                        If tStatus = "" And gMusic.Message <> "" Then tStatus = gMusic.Message
                    Case tabPlay.Name
                        'Do nothing
                    Case Else
                        uL.Msg = tabControl_main.SelectedTab.Name
                        Stop
                End Select
            End If
        End If

        ' An empty result falls back to the version line, so the label is never left blank.
        If tStatus = "" Then tStatus = Status_label1

        ToolStripStatusLabel2.Text = tStatus

        If uApp.Debug Then uL.Msg = Len(ToolStripStatusLabel2.Text)

        ' Width steps up with the text length in characters: 35 characters give 250 pixels and 65
        ' give 430.
        If Len(ToolStripStatusLabel2.Text) <= 30 Then
            ToolStripStatusLabel2.Width = 210
        ElseIf Len(ToolStripStatusLabel2.Text) <= 40 Then
            ToolStripStatusLabel2.Width = 250
        ElseIf Len(ToolStripStatusLabel2.Text) <= 60 Then
            ToolStripStatusLabel2.Width = 400
        ElseIf Len(ToolStripStatusLabel2.Text) <= 70 Then
            ToolStripStatusLabel2.Width = 430
        ElseIf Len(ToolStripStatusLabel2.Text) <= 80 Then
            ToolStripStatusLabel2.Width = 450
        ElseIf Len(ToolStripStatusLabel2.Text) <= 100 Then
            ToolStripStatusLabel2.Width = 490
        Else
            Stop
        End If

        If uApp.Debug Then uOp.Result = ToolStripStatusLabel2.Text

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Sets both labels in one call. Label 1 takes its text, colour and style from the first three
    ''' arguments, with an empty text becoming "&lt;App_name&gt; status: Ready.", while label 2 goes
    ''' through Statuslabel2_set and so still follows its version and tab text rules.
    ''' </summary>
    Public Sub Statusbar_set(tStatus1 As String, ByRef tColour1 As System.Drawing.Color, ByRef tStyle1 As System.Drawing.FontStyle, ByRef tStatus2 As String, ByRef tColour2 As System.Drawing.Color, ByRef tStyle2 As System.Drawing.FontStyle)

        '----------
        'DESCRIPTION
        'Set the status bar.
        '----------

        uOp.Subr = "Set statusbar"

        If tStatus1 = "" Then
            ToolStripStatusLabel1.Text = uApp.App_name & " status: Ready."
        Else
            ToolStripStatusLabel1.Text = tStatus1
        End If
        ToolStripStatusLabel1.ForeColor = tColour1
        ToolStripStatusLabel1.Font = New Drawing.Font(ToolStripStatusLabel2.Font, tStyle1)

        Statuslabel2_set(tStatus2, tColour2)
        ' Statuslabel2_set rebuilds label 2's font in regular style, so the requested style has to
        ' be applied after that call, not before it.
        ToolStripStatusLabel2.Font = New Drawing.Font(ToolStripStatusLabel2.Font, tStyle2)

        ' Unlike the label routines, this sets uOp.Result in every run, not only in debug runs.
        uOp.Result = ToolStripStatusLabel2.Text

        Me.Refresh()

        uOp.Subr = ""

    End Sub

    '==========
    Private Sub StatusStrip1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles staStatusStrip1.MouseHover

        'DESCRIPTION
        'If the status box is hovered on, display relevant information.
        txtCon_help.Text = "The Status Strip gives the current status of " & uApp.App_name & "." & vbCrLf
        ' The hover text ends with label 1's text as it stands at the moment of hovering.
        txtCon_help.Text = txtCon_help.Text & "The current status is:" & vbCrLf
        txtCon_help.Text = txtCon_help.Text & ToolStripStatusLabel1.Text

    End Sub
    ''' <summary>
    ''' Each MouseLeave handler here puts the default help text back through
    ''' Context_sensitive_help_set.
    ''' </summary>
    Private Sub StatusStrip1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles staStatusStrip1.MouseLeave

        'If the status box is moved away from, display default help information.
        Context_sensitive_help_set()

    End Sub
    ''' <summary>
    ''' Describes label 2 in the help box while the pointer rests on it.
    ''' </summary>
    Private Sub ToolStripStatusLabel2_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel2.MouseHover

        'If the status box is hovered on, display relevant information.
        txtCon_help.Text = "This section of the status bar shows the version of " & uApp.App_name & ", or something about the contents of the current tab."

    End Sub
    Private Sub ToolStripStatusLabel2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel2.MouseLeave

        'If the status box is moved away from, display default help information.
        Context_sensitive_help_set()

    End Sub
    ''' <summary>
    ''' Opens the address shown in label 3 and marks the link as visited, so it takes the visited
    ''' link colour.
    ''' </summary>
    Private Sub ToolStripStatusLabel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel3.Click

        'Call relevant URL.
        uOp.Subr = "ToolStripStatusLabel3_Click"
        Link_clicked(ToolStripStatusLabel3.Text)
        ToolStripStatusLabel3.LinkVisited = True
        uOp.Subr = ""

    End Sub
    ''' <summary>
    ''' Explains label 3 in the help box while the pointer rests on it.
    ''' </summary>
    Private Sub ToolStripStatusLabel3_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel3.MouseHover

        'If the status box is hovered on, display relevant information.
        txtCon_help.Text = "Click here to jump to the GalnoTor Systems web site."

    End Sub
    Private Sub ToolStripStatusLabel3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel3.MouseLeave

        'If the status box is moved away from, display default help information.
        Context_sensitive_help_set()

    End Sub
    Sub Link_clicked(tAddress As String)

        'Subroutine for clicked hyperlinks (not command buttons) in App.

        If tAddress.StartsWith("http") Or tAddress.StartsWith("www") Or LCase(tAddress).StartsWith("mailto") Then
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' Mono's shell execute finds xdg-open on PATH but never starts it (Win32Exception "Cannot
                ' find the specified file"), so the address is handed to xdg-open here, quoted as one argument.
                System.Diagnostics.Process.Start("xdg-open", """" & tAddress & """")
            Else
                ' On other platforms the address goes straight to Process.Start, which hands it to
                ' the shell's default handler.
                System.Diagnostics.Process.Start(tAddress)
            End If
        Else
            MessageBox.Show("Item clicked: " & tAddress & ".")
        End If

    End Sub

End Class
