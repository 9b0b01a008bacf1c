Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form_fill"
    ''' <summary>
    ''' Updates the selected tab. tClear True clears the Memory query result and the Music grids;
    ''' False loads the Music files. Other listed tabs only report success, and an unlisted tab goes
    ''' to the failure path. uOp.Form_updating stays True while this runs.
    ''' </summary>
    Private Sub Form_fill(ByVal tClear As Boolean)
        'Description: Updates the current tab.

        'Declare local variables.
        Dim uLocals As New udtLocals

        uLocals.Subr = "Form fill"

        'Set default output.
        uOp.Subr = uLocals.Subr

        On Error GoTo Error_handler

        'If no other form updating request has called this subroutine (e.g. from the ?Form_refresh, then show, report, and hide this subroutine, on the assumption this that is being called from an internal form control event handler.
        If uOp.Called_from = "" Then uOp.Called_from = uLocals.Subr
        'Main processing start.
        uLocals.Action = "Main start" 'Set here in case overwritten by subroutines.

        uOp.Form_updating = True

        Select Case tabControl_main.SelectedTab.Name
            Case tabHome.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case tabAbout.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case tabDiagnostic.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case tabMemory_query.Name

                'Clear results.
                If tClear = True Then
                    txtMemory_query_result.Text = ""
                End If

                'Return positive operation status.
                uOp.Success = True
            Case tabPassword.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case tabSettings.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case tabSystem_information.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            ' tClear True empties both grids; False loads the files.
            Case tabMusic.Name
                If tClear = True Then
                    dgvMusic_naming_clear()
                    dgvMusic_details_clear_contents()

                    'Return positive operation status.
                    uOp.Success = True
                Else
                    tabMusic_load_files()
                End If
            Case tabPlay.Name

                'Do nothing here at present.

                'Return positive operation status.
                uOp.Success = True
            Case Else
                uLocals.Msg = tabControl_main.SelectedTab.Name
                Stop

                'Add sub error correction code here.

                'Increment error counter.
                uLocals.Error_count += 1

                'Return negative operation status.
                uLocals.Status = "Failed"
                ' Jumping to Main_exit skips the Main_completion check, so uOp.Success is not
                ' tested for an unknown tab.
                uLocals.Success = udtBoolean_extended.False_
                GoTo Main_exit
        End Select

Main_completion:

        ' Called routines share uOp and may overwrite Subr, so it is restored before each result
        ' check.
        uOp.Subr = uLocals.Subr

        'Check function result.
        If uOp.Success = False Then
            Stop

            'Add sub error correction code here.

            'Increment error counter.
            uLocals.Error_count += 1

            'Return negative operation status.
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else
            'Return positive operation status.
            uLocals.Success = udtBoolean_extended.True_
        End If
Main_exit:

        'Check event and operation status.
        If uOp.Event_ = "" Or uLocals.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_

            'Increment error counter.
            uError.Count += 1

            'Check error counter.
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                ' Twenty errors, counted locally or across the application in uError.Count, hand
                ' control to Infinite_loop.
                Infinite_loop(uLocals)
            End If
        End If

' Main_exit falls through into this label, so the normal path passes here too. Err.Number is then
' 0, and only the shared exit steps below run.
Error_handler:

        'Set local error counter and check for error.
        uLocals.Error_number = Err.Number
        uLocals.Error_description = Err.Description
        uLocals.Error_source = Err.Source
        If Err.Number <> 0 Then
            'Increment error counters.
            uLocals.Error_count += 1

            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(uLocals)
            ElseIf uApp.Terminating = 0 Then
                Select Case uLocals.Error_number
                    Case 5 'Error: Invalid procedure call or argument.
                        Stop

                        'Add procedure-specific resolution code here.

                        'Attempt to resume execution at the next instruction after the error.
                        Resume Next
                    Case Else
                        Stop

                        'Add general error resolution code here.

                        'Display unhandled error message.
                        Error_display(uLocals)
                End Select
            End If
        End If

        ' Every path that gets here clears the flag raised before the Select. That includes
        ' Main_completion, the Case Else jump and any error that is not resumed.
        uOp.Form_updating = False

        'Complete subroutine processing.
        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If
        ' Every path writes a log entry. Cancelled and Failed keep their status; anything else is
        ' logged as Completion.
        Log_write(uLocals)

        uOp.Subr = uLocals.Subr
        'Check event and operation status.
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_
        End If

        Me.Refresh()

        'Return to sub event, function, calling subroutine or event.
        If uOp.Called_from = uOp.Subr Then uOp.Called_from = ""
        ' The line above releases Called_from only when it still names this routine, so a caller
        ' that set it first keeps ownership.
        uOp.Subr = ""

        'Set operation status.
        If uLocals.Success = udtBoolean_extended.True_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Order matters here. The status label and Called_from are set, Form_refreshing is raised and
    ''' the form is repainted before Variable_update. Only then does the current tab's handler run.
    ''' Nothing runs while a dialogue is active, and uOp.Success carries the result to the caller.
    ''' </summary>
    Public Sub Form_refresh(ByVal tAsk As Boolean)
        'Description: Reload all screen and execution variables.

        'Declare local variables.
        Dim uLocals As New udtLocals

        uLocals.Subr = "Form refresh"

        uLocals.Error_count = 0

        'Set default output.
        uOp.Subr = uLocals.Subr

        'Check input value.
        If uDialogue.Active = True Then
            'Return negative operation status, for calling subroutine or event.
            Stop
        Else
            ' Only reached when no dialogue is active. Form_refreshing is cleared below on both
            ' branches.
            Statuslabel1_set("Refreshing data...", False)

            ' Claiming Called_from makes routines that test it for empty, such as Form_fill, leave
            ' it and the Subr bookkeeping to this routine.
            uOp.Called_from = uLocals.Subr

            'Report that form is currently updating, to exit all form updating subroutines to prevent any changes.
            uOp.Form_refreshing = True

            'Refresh the screen.
            Me.Refresh()

            'Update the screen.
            Variable_update(True, False)

            uOp.Subr = uLocals.Subr
            'Check function result.
            If uOp.Success = False Then
                Stop

                'Add sub error correction code here.

                'Increment error counter.
                uLocals.Error_count += 1

                'Return negative operation status.
                uLocals.Success = udtBoolean_extended.False_
            Else
                'Return positive operation status.
                uOp.Success = False

                'Return to sub event, function, calling subroutine, or event.
                uOp.Called_from = ""

                'Update screen fields for the current tab.
                tabControl_main_SelectedIndexChanged(Nothing, Nothing)

                ' uOp.Success was set False just before the handler call. This check therefore
                ' passes only if the handler, or something it calls, sets it True.
                uOp.Subr = uLocals.Subr
                'Check function result.
                If uOp.Success = False Then
                    Stop

                    'Add sub error correction code here.

                    'Increment error counter.
                    uLocals.Error_count += 1

                    'Return negative operation status.
                    uLocals.Success = udtBoolean_extended.False_
                Else
                    'Return positive operation status.
                    uOp.Success = False

                    'Return to sub event, function, calling subroutine, or event.
                    If uOp.Called_from = uOp.Subr Then uOp.Called_from = ""
                    If uOp.Called_from = "" Then
                        'Return to sub event, function, calling subroutine, or event.
                        uOp.Subr = ""


                        'Reset progress bar.
                        Statuslabel1_set("", False)

                    Else
                        Statuslabel1_set("", False)
                        'Return to sub event, function, calling subroutine, or event.
                        uOp.Subr = ""
                    End If
                End If
            End If

            If uLocals.Error_count <> 0 Then
                Stop

                'Return negative operation status.
                uLocals.Success = udtBoolean_extended.False_
            End If
        End If

        'Check event and operation status.
        uOp.Form_refreshing = False
        ' Success also needs a non-empty uOp.Event_. A refresh run while no event has set it
        ' reports failure even when every step passed.
        If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uLocals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_
        Else
            'Return positive operation status.
            uLocals.Success = udtBoolean_extended.True_
        End If

        uOp.Subr = ""
        'Set default output.
        'Return to sub event, function, calling subroutine, or event.
        If uLocals.Success = udtBoolean_extended.True_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
#Region "tabHome_preparation processing"
    Private Sub tabHome_preparation()
        Dim uLocals As New udtLocals

        uLocals.Subr = "tabHome preparation"

        'Set default output.
        uOp.Subr = uLocals.Subr

        'Set thread and counters.
        uLocals.Action = "Initiation"
        uApp.Progressbar_show = True
        ' Adds to the running total, so steps already counted by other preparations are kept.
        uApp.Progressbar_steps_total += 3

        Statuslabel1_set("Loading...", False)

        Form_minimum_size()

        uOp.Subr = uLocals.Subr

        'Main processing start
        uLocals.Action = "Main start" 'Set here in case overwritten by subroutines.

        uLocals.Action = "Set form elements"
        ' While Home is prepared, Enter clicks btnKernel_distribute; with no CancelButton, Escape
        ' clicks nothing.
        AcceptButton = btnKernel_distribute
        CancelButton = Nothing
        ' ActiveControl is recorded before focus moves to the button.
        If IsNothing(ActiveControl) = False Then
            uLocals.Msg = ActiveControl.ToString
        End If
        btnKernel_distribute.Focus()
        txtHome_description.Select(txtHome_description.Text.Length, txtHome_description.Text.Length) 'Set cursor to end of contents.

        'Return positive operation status.
        uLocals.Success = udtBoolean_extended.True_

        'Complete subroutine processing.
        uOp.Subr = ""
        'Set last operation status.
        If uLocals.Success = udtBoolean_extended.True_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
#End Region

#Region "Context sensitive help controls"
    ''' <summary>
    ''' Each MouseHover writes help text to txtCon_help, and its matching MouseLeave hands the box
    ''' back to Context_sensitive_help_set.
    ''' </summary>
    Private Sub tabHome_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabHome.MouseHover
        txtCon_help.Text = uCon_help.Home_default
    End Sub
    Private Sub tabHome_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabHome.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub txtHome_description_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHome_description.MouseHover
        txtCon_help.Text = uCon_help.Home_default
    End Sub
    Private Sub txtHome_description_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHome_description.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub txtHome_description_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHome_description.MouseWheel
        ' Each wheel event changes the size by one point in the direction of e.Delta, whatever the
        ' delta's magnitude. Int then truncates: 9.75 scrolled up becomes 10, and scrolled down
        ' becomes 8. The font is rebuilt from name and size only, so style is not carried over. A
        ' size that reaches zero makes the Font constructor throw, and the catch leaves the font
        ' unchanged.
        Try
            'http://english.bigresource.com/Track/Vb-2005-Zoom-Font-In-RichTextBox-M1RlKXqs/
            txtHome_description.Font = New Font(txtHome_description.Font.Name, Int(txtHome_description.Font.Size + Math.Sign(e.Delta)))
        Catch ex As Exception

        End Try
    End Sub
    Private Sub lblHome_Brought_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHome_brought.MouseHover
        txtCon_help.Text = uCon_help.Brought
    End Sub
    Private Sub lblHome_Brought_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHome_brought.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub picHome_LIS_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHome_LIS.MouseHover
        txtCon_help.Text = uCon_help.Brought
    End Sub
    Private Sub picHome_LIS_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHome_LIS.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub lblHome_LIS_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHome_LIS.MouseHover
        txtCon_help.Text = uCon_help.Brought
    End Sub
    Private Sub lblHome_LIS_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHome_LIS.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

#Region "btnKernel_distribute_Click button processing"
    Private Sub btnKernel_distribute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKernel_distribute.Click
        'Description: Run main.

        'Declare local variables.
        Dim uLocals As New udtLocals

        ' Setting uOp.Event_ marks an event in progress; the status checks here and in called
        ' routines treat an empty value as failure.
        uOp.Event_ = "btnKernel_distribute_Click"

        ' Cleared before the run, so a value left from an earlier run is not carried over.
        gOp.Kernel_distributed = False

        Kernel_distribute()
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop

            'Add sub error correction code here.

            'Increment error counter.
            uLocals.Error_count += 1

            'Return negative operation status.
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        End If

        ' uOp.Success and Event_ are reset after the run, so the next event starts from a cleared
        ' state.
        uOp.Success = False


        Statuslabel1_set("", False)

        uOp.Event_ = ""
    End Sub
#End Region

#Region "tabAbout_preparation processing"
    Private Sub tabAbout_preparation()
        'Description: Updates the credits tab.

        'Declare local variables.
        Dim uLocals As New udtLocals
        Dim tCopy As String = ""
        Dim tVersion As String = ""

        uLocals.Subr = "tabAbout preparation"

        'Set default output.
        uOp.Subr = uLocals.Subr

        'Set thread.
        uLocals.Status = "Initiation"

        Statuslabel1_set("Loading...", False)

        uOp.Subr = uLocals.Subr
        uUser.Cancel = False

        'Main processing start
        uLocals.Action = "Main start" 'Set here in case overwritten by subroutines.

        uLocals.Action = "Set form elements"
        ' Built from "About" each time, so a second visit does not add the short name again.
        tabAbout.Text = "About " & uApp.Short_name

        tCopy = uApp.App_name

        ' Adds a final period only when one is missing: "Editor" becomes "Editor.", while "Inc."
        ' stays as it is.
        If Strings.Right(tCopy, 1) <> "." Then tCopy = tCopy & "."
        Me.ToolStripStatusLabel1.Text = String.Format("About {0}", tCopy)

        'Set the "About" tab: Product name.
        Me.lblAbout_product_name.Text = "Application: " & uApp.App_name & "."
        If Strings.Right(lblAbout_product_name.Text, 1) <> "." Then Me.lblAbout_product_name.Text = lblAbout_product_name.Text & ":"

        tVersion = My.Application.Info.Version.Major

        If My.Application.Info.Version.MajorRevision <> 0 Then
            tVersion = tVersion & "." & CStr(My.Application.Info.Version.MajorRevision)
        End If
        tVersion = tVersion & "." & My.Application.Info.Version.Minor
        If My.Application.Info.Version.MinorRevision <> 0 Then
            tVersion = tVersion & "." & CStr(My.Application.Info.Version.MinorRevision)
        End If

        'Set the "About" tab: Version.
        Me.lblAbout_version.Text = "Application version: " & tVersion & ", build number " & uApp.App_build_number & ", build date " & uApp.App_revision_date & "."

        'Set the "About" tab: Copyright details.
        txtAbout_copyright.Text = My.Application.Info.Copyright
        txtAbout_copyright.Text = "Copyright ©" & " 2009 to " & Year(Now) & ", Kestrel Works Ltd. All rights reserved." & vbCrLf
        txtAbout_copyright.Text = txtAbout_copyright.Text & "Kestrel Works is a registered trade mark ®, and copyright © owned by Alex Sample."
        If Strings.Right(txtAbout_copyright.Text, 1) <> "." Then txtAbout_copyright.Text = txtAbout_copyright.Text & "."

        'Set the "About" tab: Company website.
        lblAbout_link.Text = "Web: " & uLIS.LLC & "."
        ' Start 5 skips the five characters of "Web: ", so only the text after them is the link.
        ' The links of an earlier visit are cleared first: LinkLabel rejects overlapping links.
        lblAbout_link.Links.Clear()
        lblAbout_link.Links.Add(5, 100, "www.kestrelworks.example")

        'Set the "About" tab: Support e-mail link.
        lblAbout_email_support_link.Text = "Email support: " & uLIS.Support_email & "."
        ' Start 15 skips the fifteen characters of "Email support: ". The mailto target carries a
        ' subject query.
        lblAbout_email_support_link.Links.Clear()
        lblAbout_email_support_link.Links.Add(15, 100, "Mailto:" & uLIS.Support_email & "?subject=Support request.")

        'Set the "About" tab: Support web page link.
        lblAbout_support_web_page_link.Text = "Web-mail support."
        lblAbout_support_web_page_link.Links.Clear()
        lblAbout_support_web_page_link.Links.Add(0, 200, "https://forms.office.com/Pages/ResponsePage.aspx?id=YOUR_FORM_ID")

        'Set the "About" tab: Description.
        txtAbout_description.Text = "Description: " & My.Application.Info.Description
        If Strings.Right(txtAbout_description.Text, 1) <> "." Then txtAbout_description.Text = txtAbout_description.Text & "."

        txtAbout_description.Text = txtAbout_description.Text & vbCrLf
        txtAbout_description.Text = txtAbout_description.Text & uApp.App_name & " is made in New Zealand." & vbCrLf
        txtAbout_description.Text = txtAbout_description.Text & "Kestrel Works Ltd is proudly 100% New Zealand owned and operated." & vbCrLf

        ' Equal program and profile paths are taken to mean the program is running outside Program
        ' Files. Only then is the install note added.
        If uLIS.Prog_file_path = uLIS.Profile_path Then

            'Add line space.
            txtAbout_description.Text = txtAbout_description.Text & vbCrLf

            ' For a 32-bit process on 64-bit Windows, this returns the x86 Program Files folder.
            txtAbout_description.Text = txtAbout_description.Text & uApp.Short_name & " is not properly installed, and does not have read-write access to " & _
                Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            txtAbout_description.Text = txtAbout_description.Text & " to be able to fix it."
        End If

        'Set the "About" tab: "Okay" and "Back" navigation buttons.
        btnAbout_okay.BackColor = uApp.Colours.Okay

        'Set the form default "Enter" Key button click event to the OK button.
        Me.AcceptButton = Me.btnAbout_okay


        'Return positive operation status.
        uLocals.Success = udtBoolean_extended.True_

        'Complete subroutine processing.
        'Return to sub event, function, calling subroutine, or event.
        uOp.Subr = ""
        'Set default output on successful conclusion.
        If uLocals.Success = udtBoolean_extended.True_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
#End Region

#Region "Context sensitive help controls"
    Private Sub lblAbout_link_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAbout_link.LinkClicked
        Dim tURL As String = e.Link.LinkData
        Link_clicked(tURL)
        Me.lblAbout_link.LinkVisited = True

    End Sub
    Private Sub lblAbout_link_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_link.MouseHover
        txtCon_help.Text = "Jump to the Kestrel Works Ltd web site, " & Me.lblAbout_link.Links(0).LinkData & "."

    End Sub
    Private Sub lblAbout_link_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_link.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub lblAbout_email_support_link_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAbout_email_support_link.LinkClicked
        Dim tURL As String = e.Link.LinkData
        Link_clicked(tURL)
        Me.lblAbout_email_support_link.LinkVisited = True
    End Sub
    Private Sub lblAbout_email_support_link_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_email_support_link.MouseHover
        txtCon_help.Text = "Email Kestrel Works Ltd support, at " & uLIS.Support_email & "."
    End Sub
    Private Sub lblAbout_email_support_link_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_email_support_link.MouseLeave
        Context_sensitive_help_set()
    End Sub
    Private Sub lblAbout_support_web_page_link_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAbout_support_web_page_link.LinkClicked
        Dim tURL As String = e.Link.LinkData
        Link_clicked(tURL)
        Me.lblAbout_support_web_page_link.LinkVisited = True
    End Sub
    Private Sub lblAbout_support_web_page_link_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_support_web_page_link.MouseHover
        txtCon_help.Text = "Jump to the Kestrel Works Ltd support web page."
    End Sub
    Private Sub lblAbout_support_web_page_link_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAbout_support_web_page_link.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

#Region "Okay button processing"
    Private Sub btnAbout_okay_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout_okay.Click
        ' Tab_last is used as a TabPage Name; with none recorded, the current tab stays selected.
        If uUser.Tab_last <> "" Then
            tabControl_main.SelectTab(uUser.Tab_last)
        End If
    End Sub
#End Region


#Region "tabDiagnostic_preparation processing"
    Private Sub tabDiagnostic_preparation()
        Dim uLocals As New udtLocals

        uLocals.Subr = "tabDiagnostic preparation"

        'Set default output.
        uOp.Subr = uLocals.Subr

        'Main processing start
        uLocals.Action = "Main start" 'Set here in case overwritten by subroutines.

        'Add tab back in if not present.
        If tabControl_main.TabPages.Contains(tabDiagnostic) = False Then tabControl_main.TabPages.Insert(tabControl_main.TabCount, tabDiagnostic)
        ' The tab may have been removed from the control, so it is added back at the end before
        ' being selected. Selecting it raises SelectedIndexChanged when another tab was showing.
        tabControl_main.SelectTab(tabDiagnostic)

        ' The sentinel date tested here marks a step that has not run.
        If uApp.Environment_dump_completed_date = udtuStandard_texts.Date_null Then
            lblDiagnostic_env_dump.Text = "Not done yet."
        Else
            lblDiagnostic_env_dump.Text = Date_format_fn(uApp.Environment_dump_completed_date, False) 'Write the current date-time.
        End If

        If uApp.First_run_completed_date = udtuStandard_texts.Date_null Then
            lblDiagnostic_first_run.Text = "Not done yet."
        Else
            lblDiagnostic_first_run.Text = Date_format_fn(uApp.First_run_completed_date, False) 'Write the current date-time.
        End If

        ' The memory check also treats the default Date value as not done. The two dates above are
        ' compared with the sentinel only, so a default value there would be formatted.
        If uApp.Memory_check_completed_date = udtuStandard_texts.Time_null Or uApp.Memory_check_completed_date = udtuStandard_texts.Date_null Then
            lblDiagnostic_memory_check.Text = "Not done yet."
        Else
            lblDiagnostic_memory_check.Text = Date_format_fn(uApp.Memory_check_completed_date, False) 'Write the current date-time.
        End If

        'Set the diagnostics-development machine checkbox checked value.
        chkDiagnostic_development_machine.Checked = uMachine.Development_machine
        ' The Okay colour is only applied here, never removed, so an unchecked box keeps any
        ' colour set on an earlier call.
        If chkDiagnostic_development_machine.Checked = True Then
            chkDiagnostic_development_machine.BackColor = uApp.Colours.Okay
        End If

        'Set the diagnostics-testing machine checkbox checked value.
        chkDiagnostic_testing_machine.Checked = uMachine.Testing_machine
        If chkDiagnostic_testing_machine.Checked = True Then
            chkDiagnostic_testing_machine.BackColor = uApp.Colours.Okay
        End If

        lblDiagnostic_run_count.Text = "Run count: " & CStr(uApp.Run_count.Count) & " times."
        'Return to sub event, function, calling subroutine, or event.
        uOp.Subr = ""
        'Set default output on successful conclusion.
        If uLocals.Success <> udtBoolean_extended.False_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
#End Region

#Region "btnDiagnostic_environment_dump_Click button processing"
    ''' <summary>
    ''' Writes a start and an end entry to the diagnostic log, and appends the dump or a failure
    ''' note to txtDiagnostic_result.
    ''' </summary>
    Private Sub btnDiagnostic_environment_dump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiagnostic_environment_dump.Click
        'Description: Export Windows environment variables to text file.

        'Declare local variables.
        Dim uLocals As New udtLocals
        Dim tSkip As Boolean

        ' The handler claims uOp.Event_ and resets the progress step only when no other event is
        ' running. When nested inside another event, it works under that event's name.
        If uOp.Event_ = "" Then
            uOp.Event_ = "btnDiagnostic_environment_dump_Click"
            uApp.Progressbar_step = 0
        End If

        uLocals.Subr = "Diagnostic environment dump"

        'Set default output.
        'Return to sub event, function, calling subroutine or event.
        uOp.Subr = uLocals.Subr
        uOp.Called_from = uOp.Event_

        'Set thread.
        uLocals.Status = "Initiation"
        Log_write(uLocals, uLog.Diagnostic, False)

        uOp.Diagnostics.In_progress = True

        uApp.Progressbar_show = True
        ' A total already set by an enclosing event is kept; five steps is the default for a
        ' standalone run.
        If uApp.Progressbar_steps_total = 0 Then
            uApp.Progressbar_steps_total = 5
        End If
        uLocals.Status = ""
        uLocals.Action = "Main start"

        'Set cursor in result box to ensure any read-write error will occur before attempt to overwrite.
        txtDiagnostic_result.Focus()

        'Populate the diagnostics-code environment dump check.
        uLocals.Action = "Call Environment dump"
        tSkip = True
        Environment_dump(tSkip)

        uOp.Subr = uLocals.Subr
        'Check function result.
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop

            'Add sub error correction code here.

            'Increment error counter.
            uLocals.Error_count += 1

            'Return negative operation status.
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else
            ' Only after a successful dump is the completion date shown and the file at
            ' uMachine.Environment_dump read back into the result box.
            lblDiagnostic_env_dump.Text = Date_format_fn(uApp.Environment_dump_completed_date, False) 'Write the current date-time.
            txtDiagnostic_result_append(IO.File.ReadAllText(uMachine.Environment_dump))
        End If

        'Check event and operation status.
        If uLocals.Error_count <> 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_

            'Increment error counter.
            uError.Count += 1

            'Check error counter.
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(uLocals)
            End If
            ' On failure, this line and the "check failed" line below are both appended, since the
            ' later check repeats the same conditions.
            txtDiagnostic_result_append(uLocals.Subr & " check cancelled." & vbCrLf)

        End If

        uLocals.Action = "Ender full"
        'Complete subroutine processing.
        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            ' A cancelled run is recorded as failed.
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If
        'Check event and operation status.
        If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uLocals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            'Return negative operation status.
            uLocals.Success = udtBoolean_extended.False_
            txtDiagnostic_result_append(uLocals.Subr & " check failed.")
        Else
            'Return positive operation status.
            uLocals.Success = udtBoolean_extended.True_
            txtDiagnostic_result_append(uLocals.Subr & " check completion." & vbCrLf)
        End If
        Log_write(uLocals, uLog.Diagnostic, False)

        'Return to sub event, function, calling subroutine, or event.
        uOp.Subr = uLocals.Subr
        uOp.Called_from = ""
        Statuslabel1_set("", False)

        uApp.Progressbar_show = False
        ToolStripProgressBar1_set(True)
        'Return to sub event, function, calling subroutine, or event.
        uOp.Subr = ""
        'Set default output on successful conclusion.
        If uLocals.Success = udtBoolean_extended.True_ Then
            'Return positive operation status.
            uOp.Success = True
        Else
            uOp.Success = False
        End If
        ' Event_ and In_progress are released only by the run that claimed the event; a nested run
        ' leaves them to its owner.
        If uOp.Event_ = "btnDiagnostic_environment_dump_Click" Then
            uOp.Diagnostics.In_progress = False
            uOp.Event_ = ""
        End If

    End Sub
    Private Sub btnDiagnostic_environment_dump_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiagnostic_environment_dump.MouseHover
        txtCon_help.Text = "The Windows operating system contains a lot of variables, some of which can be useful in diagnosing any problem of the operation of " & uApp.Short_name & ". This button will detect and display them all."
    End Sub
    Private Sub btnDiagnostic_environment_dump_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiagnostic_environment_dump.MouseLeave
        Context_sensitive_help_set()
    End Sub
#End Region

End Class
