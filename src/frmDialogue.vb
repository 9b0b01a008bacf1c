Imports Template.Declarations_common
Imports Template.Kernel_common

''' <summary>
''' Shared prompt driven by the global uDialogue. Callers set Prompt, Alert, Dialogue_type, Position
''' and Parent before showing it, then read Dialogue_result, Response_str and Response_num after it
''' closes.
''' </summary>
Public Class frmDialogue
    Public Const cfrmDialogue_version As Date = #5/10/2021#

    ''' <summary>
    ''' Order matters. Placement runs before the basics check, and the basics check runs before
    ''' lblPrompt is filled, so a replacement prompt is what gets shown. The outcome is copied into
    ''' uOp.Success and replaces whatever the caller had there.
    ''' </summary>
    Private Sub frmDialogue_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Const cSubr As String = "frmDialogue_Load"
        Dim udtLocals As New udtLocals
        Dim tmp_Top, tmp_Left, tmp_Width, tmp_Height As Integer
        Dim Parent_name As String = "", Parent_name_prop As String = ""

        With udtLocals
            ' Pre-placement bounds. tmp_Left is compared with the screen width below. A dialogue
            ' that starts to the right of the primary screen gets a lower Top in the Tab branches.
            tmp_Top = Me.Top
            tmp_Left = Me.Left
            tmp_Width = Me.Width
            tmp_Height = Me.Height

            .Subr = cSubr
            .Action = "Main start"

            ' Every placement case below reads uDialogue.Parent, so callers must set it whenever
            ' Prompt is not empty.
            If Not IsNothing(uDialogue.Parent) Then
                Parent_name = uDialogue.Parent.ToString
                Try
                    ' On failure this jumps to ExitPoint with Success False. Placement and control
                    ' setup are skipped.
                    Parent_name_prop = uDialogue.Parent.Name.ToString  ' all forms have a Name property
                Catch ex As Exception
                    Stop
                    .Error_description = ex.Message
                    .Error_count = udtLocals.Error_count + 1
                    .Success = udtBoolean_extended.False_
                    GoTo ExitPoint
                End Try

                Dim tmp_parent_string As String = uDialogue.Parent.GetType.ToString
                Dim pT As Integer = uDialogue.Parent.Top
                Dim pL As Integer = uDialogue.Parent.Left
                Dim pH As Integer = uDialogue.Parent.height
                If uApp.Debug Then .Msg = uDialogue.Parent.GetType.ToString
                If uApp.Debug Then .Msg = uDialogue.Parent.name
            End If

            Dim intHeight As Integer = My.Computer.Screen.Bounds.Height
            Dim intWidth As Integer = My.Computer.Screen.Bounds.Width
            Dim intHeight_wa As Integer = My.Computer.Screen.WorkingArea.Height
            Dim intWidth_wa As Integer = My.Computer.Screen.WorkingArea.Width

            Dim tmp_L As Integer = frmMain.Left

            .Action = "Check or set form parameters"
            ' frmMain's two tab controls stay disabled while the dialogue is up. The Okay and Cancel
            ' handlers enable them again, as does a file browse that ends with no file.
            frmMain.tabControl_top.Enabled = False
            frmMain.btnFirst_run_back.BackColor = Color.Transparent
            frmMain.btnFirst_run_next.BackColor = Color.Transparent
            frmMain.btnFirst_run_cancel.BackColor = Color.Transparent
            frmMain.tabControl_main.Enabled = False
            ' An empty Prompt means file browsing. The chosen file's full path is the response,
            ' and "" means none was chosen; the dialogue then closes and frmMain's tabs are enabled
            ' again.
            If uDialogue.Prompt = "" Then
                Stop
                uDialogue.Response_str = Get_file_name()
                If uDialogue.Response_str = "" Then
                    .Success = udtBoolean_extended.False_
                    frmMain.tabControl_top.Enabled = True
                    frmMain.tabControl_main.Enabled = True
                    Me.Close()
                End If
                GoTo ExitPoint  ' this was put in just as a point in case I come back to handle different situations
            End If

            .Msg = Me.TopLevel

            Me.TopMost = False
            ' Tops are screen pixels made from Parent.Top plus fixed offsets for frmMain's layout.
            ' The parent kind is matched by a substring of its full type name. "frm" is tested
            ' first, so a type name holding both "frm" and "Tab" takes the form branch.
            Select Case uDialogue.Position
                Case udtDialogue_position.Centre_on_form  ' center the dialogue window over the form
                    Stop
                    ' The dialogue takes the parent's exact bounds. The group box is 3 pixels
                    ' smaller, leaving the DarkRed form background as a frame. A parent of 800x600
                    ' gives a group box of 797x597.
                    Me.Top = uDialogue.Parent.top
                    Me.Left = uDialogue.Parent.left
                    Me.Width = uDialogue.Parent.width
                    Me.Height = uDialogue.Parent.height
                    GroupBox1.Width = Me.Width - 3
                    GroupBox1.Height = Me.Height - 3
                Case udtDialogue_position.Under_parent_control  ' start the dialogue window at the left of the parent control, just under it
                    Me.Top = uDialogue.Parent.Top - 10
                    .Msg = uDialogue.Parent.GetType.ToString
                    If InStr(uDialogue.Parent.GetType.ToString, "frm") > 0 Then
                        Me.Top = uDialogue.Parent.Top + 55  ' slightly below the bottom, so that the lower border of the form is visible, along with a small result to the form above
                    Else
                        If InStr(uDialogue.Parent.GetType.ToString, "Tab") > 0 Then
                            Me.Top = uDialogue.Parent.Top + 85  ' slightly below the top line of tabs of a tab control
                            ' Example: Parent.Top 100 gives Top 365 here, instead of 185.
                            If tmp_Left > intWidth Then
                                Me.Top = uDialogue.Parent.Top + 85 + 180 ' roughly in the centre of the form resulting from a prior click in the common, but extending all the way from the left border of the form
                            End If
                            Me.Left = frmMain.Left() + uDialogue.Parent.Left + 8
                        Else
                            If InStr(uDialogue.Parent.GetType.ToString, "MenuStrip") > 0 Then
                                Me.Top = uDialogue.Parent.Top + 96  ' in the MenuItem row
                            Else
                                Me.Top = uDialogue.Parent.top + frmMain.frmMain_splitcontainer.SplitterDistance + 115  ' immediately under the parent framework container form
                            End If
                        End If
                    End If
                    ' Control.Left is relative to its container, so frmMain.Left is added.
                    ' frmMain.Left 200 and Parent.Left 10 give Left 214.
                    Me.Left = frmMain.Left + uDialogue.Parent.Left + 4  ' exactly aligned with the left side of the parent
                Case udtDialogue_position.Under_dialogue_box
                    If uApp.App_name = "Financier Personal Edition" Or uApp.App_name = "Financier Commercial Edition" Then
                    Else
                        Stop
                    End If
                    Me.Top = uDialogue.Parent.Top
                    If InStr(uDialogue.Parent.GetType.ToString, "frm") > 0 Then
                        Me.Top = uDialogue.Parent.Top + 55  ' slightly below the bottom, so that the lower border of the form is visible, along with a small result to the form above
                    Else
                        If InStr(uDialogue.Parent.GetType.ToString, "Tab") > 0 Then
                            Me.Top = frmMain.MainMenu1.Height + frmMain.top_split_container.Top + frmMain.top_split_container.Height + 90
                        Else
                            If InStr(uDialogue.Parent.GetType.ToString, "MenuStrip") > 0 Then
                                Me.Top = uDialogue.Parent.Top + 96  ' in the MenuItem row
                            Else
                                Me.Top = uDialogue.Parent.top + frmMain.frmMain_splitcontainer.SplitterDistance + 115  ' immediately under the parent framework container form
                            End If
                        End If
                    End If
                    ' Right-aligns the dialogue with the parent. frmMain.Left 100, Parent.Width
                    ' 900 and Me.Width 450 give Left 558, so the right edge is at 1008.
                    Me.Left = frmMain.Left + uDialogue.Parent.Width - Me.Width + 8
                Case udtDialogue_position.Under_HTML_edit
                    Stop
                    .Msg = uDialogue.Parent.Top
                    .Msg = uDialogue.Parent.Height
                    ' The bottom starts flush with the parent's bottom. The Tab branch adds to
                    ' this value with +=, while the other branches replace it.
                    Me.Top = uDialogue.Parent.Top + uDialogue.Parent.Height - Me.Height
                    If InStr(uDialogue.Parent.GetType.ToString, "frm") > 0 Then
                        Stop
                        Me.Top = uDialogue.Parent.Top + 55  ' slightly below the bottom, so that the lower border of the form is visible, along with a small result to the form above
                    Else
                        If InStr(uDialogue.Parent.GetType.ToString, "Tab") > 0 Then
                            .Msg = frmMain.MainMenu1.Height()
                            .Msg = frmMain.grpCon_help.Height()
                            Me.Top += frmMain.MainMenu1.Height + 44
                            If tmp_Left > intWidth Then
                                Me.Top = uDialogue.Parent.Top + 85 + 180
                            End If
                        Else
                            If InStr(uDialogue.Parent.GetType.ToString, "MenuStrip") > 0 Then
                                Me.Top = uDialogue.Parent.Top + 96  ' in the MenuItem row
                            Else
                                Me.Top = frmMain.MainMenu1.Height + frmMain.tabControl_main.Top + uDialogue.Parent.Top + 62   ' immediately under the parent framework container form
                            End If
                        End If
                    End If
                    Me.Left = frmMain.Left + uDialogue.Parent.Left + 8
                Case udtDialogue_position.Under_right_edge_of_HTML_edit
                    If uApp.Debug Then .Msg = uDialogue.Parent.Top
                    If uApp.Debug Then .Msg = uDialogue.Parent.Height
                    ' Same as the HTML edit case, but also offset by tabControl_top's height.
                    Me.Top = frmMain.tabControl_top.Height + uDialogue.Parent.Top + uDialogue.Parent.Height - Me.Height
                    If InStr(uDialogue.Parent.GetType.ToString, "frm") > 0 Then
                        Me.Top = uDialogue.Parent.Top + 55  ' slightly below the bottom, so that the lower border of the form is visible, along with a small result to the form above
                    Else
                        If InStr(uDialogue.Parent.GetType.ToString, "Tab") > 0 Then
                            If uApp.Debug Then .Msg = frmMain.MainMenu1.Height()
                            Me.Top += frmMain.MainMenu1.Height + 83
                            If tmp_Left > intWidth Then
                                Me.Top = uDialogue.Parent.Top + 85 + 180
                            End If
                        Else
                            If InStr(uDialogue.Parent.GetType.ToString, "MenuStrip") > 0 Then
                                Me.Top = uDialogue.Parent.Top + 96  ' in the MenuItem row
                            Else
                                Me.Top = frmMain.MainMenu1.Height + frmMain.tabControl_main.Top + uDialogue.Parent.Top + 62   ' immediately under the parent framework container form
                            End If
                        End If
                    End If
                    Me.Left = frmMain.Left + uDialogue.Parent.Width - Me.Width + 16
                ' An unknown Position counts as failure. The controls stay unconfigured and
                ' uDialogue.Active is not set.
                Case Else
                    .Msg = uDialogue.Position
                    Stop
                    .Error_count = .Error_count + 1
                    .Status = "Failed"
                    .Success = udtBoolean_extended.False_
                    GoTo ExitPoint
            End Select

            .Action = "Check basics"
            .Response = Nothing
            ' A missing Alert or Dialogue_type replaces the caller's prompt with a critical
            ' Okay_only message that names the unset field, so something is still shown.
            If uDialogue.Alert = udtAlert_types.Null Then
                Stop
                uDialogue.Prompt = "Please ensure that uDialogue.Alert is set."
                uDialogue.Alert = udtAlert_types.Critical
                uDialogue.Dialogue_type = udtDialogue_types.Okay_only
            End If
            If uDialogue.Dialogue_type = udtDialogue_types.Null Then
                Stop
                uDialogue.Prompt = "Please ensure that uDialogue.Dialogue_type is set."
                uDialogue.Alert = udtAlert_types.Critical
                uDialogue.Dialogue_type = udtDialogue_types.Okay_only
            End If
            ' Only the Okay and Cancel handlers set a result after this. A value left by an
            ' earlier dialogue is cleared here.
            uDialogue.Dialogue_result = DialogResult.None

            .Action = "Set form items"
            ' A top-level form can't take a parent control, so only an embedded dialogue is given one.
            If Not Me.Modal = True And Not Me.TopLevel Then ' then make the dialogue box modeless
                Me.Parent = uDialogue.Parent
            End If
            ' Owner must be a Form, so it is only assigned when the type name contains "frm".
            If InStr(uDialogue.Parent.GetType.ToString, "frm") > 0 Then
                Me.Owner = uDialogue.Parent
            End If
            Me.ShowInTaskbar = False
            Me.Text = uApp.App_name & ": Dialogue:"
            lblPrompt.Text = uDialogue.Prompt  ' display Prompt as the user's prompt
            txtDialogue_response.Visible = False
            ' Items are not cleared here. For Combo_list the caller fills
            ' cboDialogue_response.Items beforehand. Okay_only and Yes_or_no clear them below.
            cboDialogue_response.SelectedIndex = -1
            cboDialogue_response.Text = ""
            cboDialogue_response.Visible = False
            btnDialogue_okay_button.Enabled = True
            btnDialogue_okay_button.BackColor = uApp.Colours.Okay      ' uApp's background colour ForestGreen
            btnDialogue_cancel_button.Visible = False
            btnDialogue_cancel_button.BackColor = uApp.Colours.Cancel  ' uApp's background colour red

            .Action = "Apply dialogue type logo"
            Select Case uDialogue.Alert
                Case udtAlert_types.Critical
                    PictureBox1.Image = My.Resources.Critical
                    ' Critical alerts sound unless Called_from is "Error display".
                    If Not uDialogue.Called_from = "Error display" Then Sound_alert(False)
                Case udtAlert_types.Warning
                    PictureBox1.Image = My.Resources.Exclamation
                Case Else   ' assume it is ok to be informed
                    PictureBox1.Image = My.Resources.Information
            End Select
            PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage

            btnDialogue_okay_button.Text = "&Okay"
            btnDialogue_cancel_button.Text = "&Cancel"
            Select Case uDialogue.Dialogue_type
                Case udtDialogue_types.Combo_list
                    cboDialogue_response.Visible = True
                    ' Okay stays disabled until a list item is picked. SelectedIndexChanged
                    ' enables it, and nothing disables it again.
                    btnDialogue_okay_button.Enabled = False
                    btnDialogue_cancel_button.Visible = True
                    cboDialogue_response.Focus()
                Case udtDialogue_types.Ok_or_Cancel
                    cboDialogue_response.SelectedIndex = -1
                    btnDialogue_cancel_button.Visible = True
                    btnDialogue_okay_button.Focus()
                Case udtDialogue_types.Okay_only
                    cboDialogue_response.Items.Clear()
                    cboDialogue_response.SelectedIndex = -1
                    btnDialogue_okay_button.Focus()
                Case udtDialogue_types.Yes_or_no
                    txtDialogue_response.Visible = False
                    cboDialogue_response.Items.Clear()
                    cboDialogue_response.Visible = False
                    cboDialogue_response.SelectedIndex = -1
                    btnDialogue_okay_button.Text = "&Yes"
                    btnDialogue_cancel_button.Visible = True
                    btnDialogue_cancel_button.Text = "&No"
                Case udtDialogue_types.Text_entry
                    txtDialogue_response.Enabled = True
                    txtDialogue_response.Visible = True
                    ' Prefilled from Response_str, so the caller can supply a default answer.
                    txtDialogue_response.Text = uDialogue.Response_str
                    cboDialogue_response.Visible = False
                    btnDialogue_cancel_button.Visible = True
                    txtDialogue_response.Focus()
                Case Else
                    Stop    ' unknown dialogue type
            End Select
            ' Only reached when setup completed without jumping to ExitPoint.
            uDialogue.Active = True
        End With
ExitPoint:
        ' handle the result of the operation
        If uOp.Event_ = "" Or Not uError.Number = 0 Then
            Stop ' since "event" should get cleared
            udtLocals.Success = udtBoolean_extended.False_  ' assume the process failed unless explicitly marked as a success
        End If
        Me.Refresh()
        ' Success is True only when none of these failure signs is present. The result overwrites
        ' uOp.Success.
        If udtLocals.Error_count > 0 Or udtLocals.Status = "Cancelled" Or udtLocals.Status = "Failed" Or udtLocals.Success = udtBoolean_extended.False_ _
                            Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then
            udtLocals.Success = udtBoolean_extended.False_
        Else ' all's well that ends well
            udtLocals.Success = udtBoolean_extended.True_
        End If

        ' complete post event processing:

        uOp.Subr = "" ' set "procedure" operation aside
        If udtLocals.Success = udtBoolean_extended.True_ Then    ' only change the operation success status if the routine fails in some way
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the full path of the chosen file, or "" when the browser is not closed with OK. The
    ''' hidden borderless child form f acts as the browser's owner.
    ''' </summary>
    Public Function Get_file_name() As String
        Const cSubr As String = "Get_file_name"
        Dim tmp_Str As String
        Dim files As New OpenFileDialog
        Dim f As New Form

        Stop
        f.TopLevel = False
        f.Parent = Me
        f.StartPosition = FormStartPosition.Manual
        f.FormBorderStyle = Windows.Forms.FormBorderStyle.None  ' remove title bar
        f.Visible = False
        f.Show()

        files.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' Filter is description|pattern pairs, and FilterIndex is 1-based, so Excel is the first
        ' choice. *.xls* matches .xls, .xlsx and .xlsm.
        files.Filter = "Excel files (*.xls*)|*.xls*|CSV Files (*.csv)|*.csv"
        files.FilterIndex = 1
        files.RestoreDirectory = True
        ' False gives the older style of file dialog, not the Vista-style one.
        files.AutoUpgradeEnabled = False
        files.ShowHelp = True
        files.FileName = "" ' so that no default file name is suggested
        files.SupportMultiDottedExtensions = False
        files.Title = "Select an Excel or .csv file containing patent data or list of publication numbers for your project."

        If files.ShowDialog(f) <> Windows.Forms.DialogResult.OK Then
            Console.WriteLine("No file was selected. Please try again.")
            files.Dispose()
            Return ""
        End If

        f.Close()
        f.Dispose()
        tmp_Str = files.FileName    ' put in here so that the dispose of files doesn't kill the file info
        files.Dispose()
        Return tmp_Str
    End Function
    Private Sub cboDialogue_response_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDialogue_response.SelectedIndexChanged
        ' -1 means no selection. Typing into the box alone does not enable Okay.
        If cboDialogue_response.SelectedIndex <> -1 Then
            btnDialogue_okay_button.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' uOp.Event_ is claimed only when empty and released only if this handler claimed it, so an
    ''' outer operation's Event_ survives. Response_num is set only for Combo_list. Yes_or_no leaves
    ''' Response_str as it was.
    ''' </summary>
    Private Sub Okay_button_click(sender As Object, e As EventArgs) Handles btnDialogue_okay_button.Click
        Const cSubr As String = "Okay_button_click"
        Dim udtLocals As New udtLocals
        With udtLocals
            .Subr = cSubr

            If uOp.Event_ = "" Then uOp.Event_ = .Subr
            ' Both the form's DialogResult and uDialogue.Dialogue_result are set before Close,
            ' because callers read the shared one.
            DialogResult = System.Windows.Forms.DialogResult.OK
            uDialogue.Dialogue_result = DialogResult.OK
            Select Case uDialogue.Dialogue_type
                Case udtDialogue_types.Combo_list
                    uDialogue.Response_str = cboDialogue_response.Text
                    uDialogue.Response_num = cboDialogue_response.SelectedIndex
                    If uDialogue.Response_str = "" Or uDialogue.Response_num = -1 Then Stop
                Case udtDialogue_types.Ok_or_Cancel
                    uDialogue.Response_str = Nothing
                Case udtDialogue_types.Okay_only
                    uDialogue.Response_str = Nothing
                Case udtDialogue_types.Text_entry
                    uDialogue.Response_str = txtDialogue_response.Text
                Case udtDialogue_types.Yes_or_no
                    ' nothing needed here
                Case Else
                    Stop    ' unknown dialogue type
            End Select
            Me.Close()
            uDialogue.Active = False

            frmMain.tabControl_top.Enabled = True
            frmMain.tabControl_main.Enabled = True

            If uOp.Event_ = .Subr Then uOp.Event_ = "" ' clear the global variable holding the current procedure
        End With
    End Sub
    ''' <summary>
    ''' This also answers "No" for Yes_or_no, so callers see Cancel for both. It sets uUser.Cancel,
    ''' and leaves uOp.Success True.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles btnDialogue_cancel_button.Click
        Const cSubr As String = "Cancel_Button_Click"
        Dim udtLocals As New udtLocals
        With udtLocals
            .Subr = cSubr

            If uOp.Event_ = "" Then uOp.Event_ = .Subr
            uUser.Cancel = True
            DialogResult = DialogResult.Cancel
            uOp.Success = False

            uDialogue.Dialogue_result = DialogResult.Cancel
            Me.Close()
            uDialogue.Active = False
            frmMain.tabControl_top.Enabled = True
            frmMain.tabControl_main.Enabled = True

            uOp.Success = True

            If uOp.Event_ = .Subr Then uOp.Event_ = "" ' clear the global variable holding the current procedure
        End With
    End Sub
End Class
