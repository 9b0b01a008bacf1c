' Runs the main form's load as a chain of numbered stages, each guarded by uApp.Startup_sequence:
' a stage runs only while the counter is below its number, and then advances the counter.
' Re-entering the handler therefore resumes after the last stage that finished. Along the way it
' hides unused menu items, flattens the top tab strip, and positions and shows the form, then
' hands the remaining stages to frmMain_Load_part_02. Success and error signals pass between this
' routine and its callees through shared state in uOp, uApp and uError. A failed check jumps to
' the 9999 report, while an active dialogue skips straight to the 9998 cleanup.
#Region " Option Statements "

Option Explicit On
Option Infer Off

#End Region

Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

#Region " Version history "

    ''' <summary>
    ''' Version stamp for this part of the form, held as a Date literal.
    ''' </summary>
    Public Const cfrmMain_version As Date = #5/23/2021#
#End Region

#Region " frmMain Loading event "

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Per-call record of this routine's name, current action and status, a scratch message and
        ' the error count examined at 9999.
        Dim udtLocal As udtLocals

        Dim clrColor As System.Drawing.Color

        udtLocal = New udtLocals
        udtLocal.Subr = "Form load"

        ' Event_ must stay non-empty for the rest of the load, because every failure check treats
        ' an empty Event_ as failure.
        uOp.Event_ = udtLocal.Subr
        uOp.Subr = udtLocal.Subr
        udtLocal.Action = "Initiation"

        udtLocal.Status = "Initiation"

        ' These flags stay set until the 9998 cleanup, and remain set there too if a dialogue is
        ' open.
        uApp.Initialising = True

        uOp.Form_initialising = True

        udtLocal.Status = ""

        udtLocal.Action = "Main start"

        If uApp.Startup_sequence < 1 Then

            uApp.Progressbar_show = True
            ' Runs in stage 1 only, and the progress bar expects 25 steps across the whole
            ' startup.
            uApp.Progressbar_steps_total = 25

            ' InStr returns 0 when the text is absent, so on a machine whose name contains neither
            ' marker, execution pauses at Stop under a debugger. It then records the machine and
            ' user names in Msg, and the second name overwrites the first.
            If InStr(Environment.MachineName, "DEVBOX") = 0 And InStr(Environment.MachineName, "SURFACE") = 0 Then
                Stop
                udtLocal.Msg = System.Environment.MachineName
                udtLocal.Msg = System.Environment.UserName
            End If

            uApp.Startup_sequence = 1

        End If

        If uApp.Startup_sequence < 2 Then

            udtLocal.Action = "Set form objects visibility, defaults, or as needed"

            NotifyIcon1.Visible = False

            Get_taskbar_location()

            ' A call passes this check only if the callee left uOp.Success True, set no error
            ' number and requested no termination. On failure the error count rises and control
            ' jumps to the report at 9999.
            If uOp.Event_ = vbNullString Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > udtTerminating.No Then

                Stop
                udtLocal.Error_count = udtLocal.Error_count + 1
                udtLocal.Status = "Failed"
                udtLocal.Success = udtBoolean_extended.False_
                GoTo 9999

            End If

            ' Success is reset after each passed check so the next callee must set it afresh,
            ' since a leftover True would let a failed call pass.
            uOp.Success = False

            ShowInTaskbar = True

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: Menu bar"

            udtLocal.Action = "Hide menu items"

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: File menu"

            NewToolStripMenuItem.Visible = False
            OpenToolStripMenuItem.Visible = False
            toolStripSeparator.Visible = False
            SaveToolStripMenuItem.Visible = False
            SaveAsToolStripMenuItem.Visible = False
            toolStripSeparator1.Visible = False
            PrintToolStripMenuItem.Visible = False
            PrintPreviewToolStripMenuItem.Visible = False
            toolStripSeparator2.Visible = False

            udtLocal.Action = "Set form objects visibility, defaults, or as needed"

            uApp.Startup_sequence = 2

        End If

        If uApp.Startup_sequence < 3 Then

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: Edit menu"

            UndoToolStripMenuItem.Visible = False
            RedoToolStripMenuItem.Visible = False
            toolStripSeparator3.Visible = False
            CutToolStripMenuItem.Visible = False
            CopyToolStripMenuItem.Visible = False
            PasteToolStripMenuItem.Visible = False
            toolStripSeparator4.Visible = False
            SelectAllToolStripMenuItem.Visible = False
            ToolStripSeparator6.Visible = False

            SettingsToolStripMenuItem.Text = "Settings..."

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: View menu"

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: Window menu"

            udtLocal.Action = "Set form objects visibility, defaults, or as needed: Help menu"

            udtLocal.Action = "Set form objects visibility, defaults, or as needed"

            uApp.Startup_sequence = 3

        End If

        If uApp.Startup_sequence < 4 Then

            udtLocal.Action = "Set TabControl_top appearance"

            tabControl_top.Appearance = TabAppearance.FlatButtons
            ' With fixed sizing, an item height of 1 shrinks the tab headers to a one-pixel strip,
            ' so pages are switched from code rather than by clicking tabs.
            tabControl_top.ItemSize = New Size(0, 1)
            tabControl_top.SizeMode = TabSizeMode.Fixed

            uApp.Startup_sequence = 4

        End If

        If uApp.Startup_sequence < 5 Then

            udtLocal.Action = "Set or hide form elements, part 1"

            udtLocal.Action = "Set top dialogue elements"

            udtLocal.Msg = top_split_container.Panel1.Width
            udtLocal.Msg = top_split_container.Panel2.Width

            ' Collapsing Panel1 gives the whole split container width to Panel2.
            top_split_container.Panel1Collapsed = True

            udtLocal.Msg = top_split_container.Panel1.Width
            udtLocal.Msg = top_split_container.Panel2.Width

            udtLocal.Msg = ""

            udtLocal.Action = "Set or hide form elements, part 1"

            ' Provisional width, 10 pixels narrower than its group box, which is widened to follow
            ' the form once part 02 succeeds.
            txtCon_help.Width = grpCon_help.Width - 10

            txtCon_help.Text = "Welcome to Template™! The generic programme." & vbNewLine
            txtCon_help.Text = txtCon_help.Text & "Brought to you by Harbourline Software."

            btnContext_more.Visible = True

            tabControl_top_tabs_hide()

            ' uOp.Subr is set back to this routine's name after each call, before the check runs.
            uOp.Subr = udtLocal.Subr

            If uOp.Event_ = vbNullString Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > udtTerminating.No Then

                Stop
                udtLocal.Error_count = udtLocal.Error_count + 1
                udtLocal.Status = "Failed"
                udtLocal.Success = udtBoolean_extended.False_
                GoTo 9999

            End If

            uOp.Success = False

            '-----------
            tabControl_main_tabs_hide()

            uOp.Subr = udtLocal.Subr

            If uOp.Event_ = vbNullString Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > udtTerminating.No Then

                Stop
                udtLocal.Error_count = udtLocal.Error_count + 1
                udtLocal.Status = "Failed"
                udtLocal.Success = udtBoolean_extended.False_
                GoTo 9999

            End If

            uOp.Success = False
            '-----------

            txtHome_description.Text = "A description of this application." & vbNewLine
            txtHome_description.Text = txtHome_description.Text & "This is a template application; for use in creating a new application, and co-ordinating common code." & vbNewLine

            uApp.Startup_sequence = 5

        End If

        If uApp.Startup_sequence < 6 Then

            udtLocal.Action = "Set initial form position"

            uUser.Main_top = 0

            If uUser.Taskbar_location = Taskbar_Location.Top Then
                ' With the taskbar at the top, the difference between screen height and working
                ' area height is the taskbar's thickness. For example, 1080 - 1040 = 40, so the
                ' form starts just below the taskbar.
                uUser.Main_top = My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height
            End If

            uUser.Main_left = 0
            ' Main_left was just set to 0, so on OS major version 10 or later the form is placed 8
            ' pixels left of the screen edge.
            If Environment.OSVersion.Version.Major >= 10 And uUser.Main_left = 0 Then
                uUser.Main_left = -8
            End If

            Top = uUser.Main_top
            Left = uUser.Main_left

            If Environment.OSVersion.Version.Major >= 10 Then
                Left = -8
            End If

            udtLocal.Action = "Me show"

            ' Showing the form inside Load makes it visible before the longer part 02 runs, and
            ' the Refresh below paints the status text at once.
            Show()

            uOp.Subr = udtLocal.Subr

            Statuslabel1_set("Status: perceiving environment...", False)
            ' clrColor is never assigned, so the default Color value is passed.
            Statuslabel2_set("", clrColor)

            Refresh()

            uApp.Startup_sequence = 6

        End If

        ' frmMain_Load_part_02 covers the stages up to 38. The counter is left at 38 only when it
        ' succeeds.
        If uApp.Startup_sequence < 37 Then

            udtLocal.Action = "frmMain_Load_part_02"

            frmMain_Load_part_02()

            ' An open dialogue ends the load at 9998, skipping both the failure report and the
            ' setting of Form_loaded.
            If uDialogue.Active Then GoTo 9998

            ' No jump is taken here, because the raised error count alone makes the 9999 check
            ' report the failure.
            If uOp.Event_ = vbNullString Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > udtTerminating.No Then

                Stop
                udtLocal.Error_count = udtLocal.Error_count + 1
                udtLocal.Status = "Failed"
                udtLocal.Success = udtBoolean_extended.False_

            Else

                uOp.Success = False

                ' Final help box width is the form width less the more button and a 30-pixel
                ' margin, for example 800 - 75 - 30 = 695.
                txtCon_help.Width = Width - btnContext_more.Width - 30

                uApp.Startup_sequence = StartupSequenceType.StartupSequenceComplete

            End If

        End If

9999:

        ' A counted error, a lost event name, an error number or a termination request each show a
        ' critical message box, and only a clean pass marks the form as loaded.
        If udtLocal.Error_count <> 0 Or uOp.Event_ = vbNullString Or uError.Number <> 0 Or uApp.Terminating > udtTerminating.No Then

            Stop
            udtLocal.Msg = uApp.App_name & " failed to load fully and properly."
            Msgbox_LIS_top(udtLocal.Msg, udtAlert_types.Critical, udtDialogue_types.Okay_only, udtLocal.Subr)

        Else

            uOp.Form_loaded = True

        End If

9998:

        ' While a dialogue is open the initialising flags are kept, so startup still counts as
        ' unfinished.
        If Not uDialogue.Active Then
            uApp.Initialising = False
            uOp.Form_initialising = False
            uApp.First_run_in_progress = False
        End If

        ' Shared uOp state is cleared so the next operation starts with no event, subroutine or
        ' success carried over.
        uOp.Subr = ""
        uOp.Success = False
        uOp.Event_ = ""

    End Sub

#End Region

End Class
