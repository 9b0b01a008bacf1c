' Builds and drives the main form's tab strip: tabControl_main_tabs_show appends tab pages in
' display order, restores the last remembered tab, and then runs
' tabControl_main_SelectedIndexChanged for the tab that ends up selected. The handler calls that
' tab's preparation routine and then Variable_update, which in turn calls Form_fill. Every routine
' reports its result through the shared uOp.Success flag, and a caller sets that flag back to
' False before the next call so that a stale True is never read. The shared fields uOp.Subr,
' uOp.Event_ and uOp.Called_from record which routine currently owns the operation, and each
' routine clears its own entries on exit. Each running error count is checked against
' udtError.Infinite_loop_limit, and Infinite_loop is called once that limit is reached.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form/ Tab control part 2"

    ''' <summary>
    ''' Adds any missing tab pages, then selects the remembered tab or the home tab. It finishes by
    ''' publishing its outcome in uOp.Success, which is True only when no error was counted, an
    ''' event is recorded, and the application is not terminating.
    ''' </summary>
    Private Sub tabControl_main_tabs_show()
        Dim mP As Declarations_common.udtLocals = Nothing
        Dim tWrite_new_line_pending As Boolean = False

        mP.Subr = "tabControl_main tabs show"
        ' Any runtime error jumps to Skip_error_reset. The normal path also falls through to that
        ' label, where Err.Number is 0, so the completion logic runs in both cases.
        On Error GoTo Skip_error_reset
        uOp.Subr = mP.Subr
        uOp.Called_from = mP.Subr
        mP.Action = "Main start"

        '///
        '/// Create main form tab pages in order to be shown
        'order = from lowest (left-most) to highest

100:    '/// create all tab pages (empty) in the order that they are to be shown across the main user form
        mP.Action = "Show tabHome"
        ' Each page is appended at TabCount only when it is absent, so calling this routine again
        ' adds nothing twice and keeps the left-to-right order of these checks.
        If tabControl_main.TabPages.Contains(tabHome) = False Then
            mP.Action = "Insert tabHome"
            tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabHome)
        End If
101:
        ' Other tabs are added only when the first-run wizard is off and has already been
        ' completed; otherwise only the home tab exists and tab selection is skipped.
        If uUser.First_run_wizard = False And uUser.First_run_wizard_completed = True Then
            mP.Action = "Show common tabs"
            Select Case True
                Case (uOp.Administer Or uMachine.Development_machine)
                    tWrite_new_line_pending = True
            End Select
            ' The flag is True at this point whatever the role checks above found, so About,
            ' Password and Settings are inserted whenever they are missing.
            tWrite_new_line_pending = True
            If tWrite_new_line_pending = True And tabControl_main.TabPages.Contains(tabAbout) = False Then
                mP.Action = "Insert tabAbout"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabAbout)
            End If
            If tabControl_main.TabPages.Contains(tabDiagnostic) = False Then
                mP.Action = "Insert tabDiagnostic"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabDiagnostic)
                With uApp
                    Dim tWrite_test As Boolean = False
                    ' The diagnostic tab caption gets " *" when any of the three completion dates
                    ' still equals Date_null. The suffix is appended only on the call that inserts
                    ' the page, so repeated calls do not stack asterisks.
                    tWrite_test = .Environment_dump_completed_date = udtuStandard_texts.Date_null Or .First_run_completed_date = udtuStandard_texts.Date_null Or .Memory_check_completed_date = udtuStandard_texts.Date_null
                    Select Case True
                        Case (tWrite_test = True) 'auto display for first time or not used yet
                            tabDiagnostic.Text = tabDiagnostic.Text & " *"
                    End Select
                End With
            End If
            If tWrite_new_line_pending = True And tabControl_main.TabPages.Contains(tabPassword) = False Then
                mP.Action = "Insert tabPassword"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabPassword)
            End If
            If tabControl_main.TabPages.Contains(tabMemory_query) = False Then
                mP.Action = "Insert tabMemory_query"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabMemory_query)
            End If
            If tWrite_new_line_pending = True And tabControl_main.TabPages.Contains(tabSettings) = False Then
                mP.Action = "Insert tabSettings"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabSettings)
            End If
            Select Case True
                Case (uMachine.Development_machine Or uMachine.Testing_machine Or uOp.Administer)
                    tWrite_new_line_pending = True
            End Select
            If tabControl_main.TabPages.Contains(tabSystem_information) = False Then
                mP.Action = "Insert tabSystem_information"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabSystem_information)
            End If
            mP.Action = "Show application specific tabs"
            ' The music tab is added only when the Windows USERNAME environment variable equals
            ' one fixed name; for any other user it never appears.
            If tabControl_main.TabPages.Contains(tabMusic) = False And Environ("USERNAME") = "dratetra" Then
                mP.Action = "Insert tabMusic"
                tabControl_main.TabPages.Insert(Me.tabControl_main.TabCount, tabMusic)
            End If
        Else
            ' This jumps straight to the closing label of the forced-handler block below, which
            ' skips tab selection and the direct handler call while the wizard is pending.
            GoTo End_if_forced_tab_control_selectedindexchanged
        End If
' The error handler resumes here after a saved tab name could not be selected, so that selection
' is retried with Tab_last set to the home tab.
Skip_first_run_tabs:
        'select the last tab selected, or the home tab
        mP.Action = "Activate tab"
        ' Example: with Tab_last empty, or with Start_home_tab On, the first page is selected, and
        ' that page is tabHome because it is always inserted first.
        If uUser.Tab_last = "" Or uUser.Tab_last = tabHome.Name Or uUser.Start_home_tab = udtStandard_off_on.On_ Then
104:        tabControl_main.SelectTab(tabControl_main.TabPages(0))
        Else
            ' Selecting by name throws ArgumentNullException when no page has that name, for
            ' example a remembered music tab for a user who does not get it. The handler maps that
            ' to error 5 and falls back to home.
            tabControl_main.SelectTab(uUser.Tab_last)
        End If
        ' Selecting a tab can raise SelectedIndexChanged, which overwrites and then clears
        ' uOp.Subr. A changed value therefore means the handler ran, and its result in the shared
        ' flags is checked here.
        If uOp.Subr <> mP.Subr Then
            If uOp.Event_ = "" Or mP.Error_count > 0 Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Select Case True
                    Case True
                        Stop
                        mP.Error_count += 1
                        mP.Status = "Cancelled"
                        mP.Success = udtBoolean_extended.False_
                        GoTo Skip_shortcut_meaning_error
                End Select
            Else
                uOp.Success = False
            End If
        End If
105:    uOp.Subr = mP.Subr
106:    'forced selection of the <home> tab can cause a tab index changed event a second time
        ' The handler is called directly, with Nothing for sender and e, when the home tab or no
        ' tab was remembered, or when the selected tab differs from Tab_last. This ensures the
        ' visible tab is prepared even if selecting it raised no index change.
        If uUser.Tab_last = "" Or uUser.Tab_last = tabHome.Name Or uUser.Tab_last <> tabControl_main.SelectedTab.Name Then
107:        tabControl_main_SelectedIndexChanged(Nothing, Nothing)
            uOp.Subr = mP.Subr
108:        If uDialogue.Active = True Then
                ' An open dialogue skips the checks below, and also skips error logging, since
                ' Exit_sub only publishes the result.
                GoTo Exit_sub
            Else
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Select Case True
                        Case True
                            Stop
                            mP.Error_count += 1
                            mP.Success = udtBoolean_extended.False_
                            GoTo Skip_shortcut_meaning_error
                    End Select
                Else
                    uOp.Success = False
                End If
109:        End If
' The wizard-pending branch above lands here, so it goes on to the shared error checks.
End_if_forced_tab_control_selectedindexchanged:
        End If

' The error paths of both checks above arrive here. An empty event name, a counted error, a global
' error number or termination marks the run as failed and counts one more global error.
Skip_shortcut_meaning_error:
        If uOp.Event_ = "" Or mP.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Select Case True
                Case True
                    Stop
                    mP.Success = udtBoolean_extended.False_
                    uError.Count += 1
                    ' Example: if Infinite_loop_limit were 3, a third failure counted in either
                    ' mP.Error_count or uError.Count would call Infinite_loop.
                    If mP.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                        Infinite_loop(mP)
                    End If
            End Select
        End If

' The Err fields are copied into mP before anything else, so that Log_write and Error_display
' receive the original error details.
Skip_error_reset:
        mP.Error_number = Err.Number
        mP.Error_description = Err.Description
        mP.Error_source = Err.Source

        Select Case Err.Number
            Case 0
            Case Else
                mP.Error_count += 1
                mP.Success = udtBoolean_extended.False_
                uError.Count += 1
                If mP.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                    Infinite_loop(mP)
                End If

                If uApp.Terminating = 0 Then
                    Select Case mP.Error_number
                        ' Error 5 is the Visual Basic number for an invalid argument, which covers
                        ' the ArgumentNullException thrown by SelectTab for an unknown page name.
                        Case 5
                            Select Case mP.Action
                                Case "Activate tab"
                                    ' The message is compared exactly. Any other wording of the
                                    ' null-page error goes to Error_display instead of being
                                    ' recovered.
                                    If mP.Error_description = "Value cannot be null." & Environment.NewLine & _
                                                            "Parameter name: tabPage" Then
                                        ' The tab name is reset first so that the retried
                                        ' selection after Resume takes the home-tab branch and
                                        ' cannot fail the same way again.
                                        uUser.Tab_last = tabHome.Name
                                        Resume Skip_first_run_tabs
                                    Else
                                        Stop
                                        Error_display(mP)
                                    End If
                                ' For error 5 raised during any other action, the tab is reset to
                                ' home and the statement that failed is run again with Resume.
                                Case Else
                                    Stop
                                    uUser.Tab_last = tabHome.Name
                                    Resume
                            End Select
                        Case Else
                            Stop
                            Error_display(mP)
                    End Select
                End If
        End Select
        ' A Cancelled or Failed status keeps Success False; every other status is replaced by
        ' "Completion" before logging.
        If mP.Status = "Cancelled" Or mP.Status = "Failed" Then
            mP.Success = udtBoolean_extended.False_
        Else
            mP.Status = "Completion"
        End If
        ' Success needs an owning event, no local or global errors, and no termination in
        ' progress. Otherwise it stays at whatever the earlier steps set.
        If uOp.Event_ <> "" And mP.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
            mP.Success = udtBoolean_extended.True_
        End If
        Log_write(mP, 0, False)
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Select Case True
                Case True
                    Stop
                    mP.Success = udtBoolean_extended.False_
            End Select
        End If

' uOp.Subr is cleared and the local result is translated into the shared Boolean that callers test
' after this routine returns.
Exit_sub:
        uOp.Subr = ""
        If mP.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub

    Private Sub tabControl_main_MouseHover(sender As Object, e As EventArgs) Handles tabControl_main.MouseHover
        Dim mP As Declarations_common.udtLocals = Nothing

        mP.Subr = "tabControl_main_MouseHover"

        ' Hovering anywhere over the tab strip replaces the help box text with a general
        ' description that includes the application name.
        txtCon_help.Text = "Each tab shows you more detail for that item; and lets you use the main functions of " & _
                        uApp.App_name & "."

        mP.Msg = MousePosition.ToString
        mP.Msg = (MousePosition.X - Me.Left)
        mP.Msg = MousePosition.X

        uOp.Subr = ""
    End Sub

    ''' <summary>
    ''' Leaving the tab strip restores the help text for whatever control is current, undoing the
    ''' hover text.
    ''' </summary>
    Private Sub tabControl_main_MouseLeave(sender As Object, e As EventArgs) Handles tabControl_main.MouseLeave

        Context_sensitive_help_set()

    End Sub

    ''' <summary>
    ''' Runs when the user switches tabs, and is also called directly with Nothing arguments from
    ''' tabControl_main_tabs_show. It records the tab, runs the first-run wizard logic and the tab's
    ''' preparation routine, loads variables, then writes preferences and a log entry.
    ''' </summary>
    Private Sub tabControl_main_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabControl_main.SelectedIndexChanged
        Dim mP As Declarations_common.udtLocals = Nothing
        Dim tProcedure_calling As String
        Dim tTab_selected_name As String

        mP.Subr = "tabControl_main_SelectedIndexChanged"
501:    If uDialogue.Active = True Then
            ' While a dialogue is active, the whole handler is skipped and only the exit
            ' bookkeeping runs.
            GoTo Exit_sub
        Else
            ' The first routine in a chain claims uOp.Event_, and the same handler releases it at
            ' Exit_sub only if it made that claim; Called_from follows the same rule.
            If uOp.Event_ = "" Then
                uOp.Event_ = mP.Subr
            End If
            uOp.Subr = mP.Subr
            tProcedure_calling = uOp.Called_from
            If uOp.Called_from = "" Then
                uOp.Called_from = mP.Subr
            End If
            If uApp.Debug = True Then
                mP.Msg = tabControl_main.SelectedIndex
            End If

            Statuslabel1_set("", False)
            ' Each tab change advances the shared progress bar counter by one step.
            uApp.Progressbar_step = uApp.Progressbar_step + 1

            mP.Action = "Main start"
            ' When no page is selected, selecting tabHome changes the index, so this handler runs
            ' again nested before this call continues with the home tab.
            If IsNothing(tabControl_main.SelectedTab) Then
                tabControl_main.SelectTab(tabHome)
            Else
                If uApp.Debug Then
                    mP.Msg = tabControl_main.SelectedTab.Name
                End If
            End If

            'prepare tab selected
            If uUser.Tab_last <> tabControl_main.SelectedTab.Name Then
                ' About, Diagnostic, Password, Settings and System information are never stored as
                ' the last tab, so only the other tabs are restored at the next start.
                Select Case True
                    Case tabControl_main.SelectedTab Is tabAbout Or tabControl_main.SelectedTab Is tabDiagnostic Or _
                        tabControl_main.SelectedTab Is tabPassword Or tabControl_main.SelectedTab Is tabSettings Or _
                        tabControl_main.SelectedTab Is tabSystem_information
                    Case Else
                        ' Preferences_changed makes the success path below call Preferences_write,
                        ' which persists the new last tab.
                        uUser.Tab_last = tabControl_main.SelectedTab.Name
                        uUser.Preferences_changed = True
                End Select
502:            mP.Action = "Activate " & tabControl_main.SelectedTab.Name
                mP.Success = udtBoolean_extended.True_
                Log_write(mP, 0, False)
                uOp.Subr = mP.Subr
                uOp.Success = False
            End If

            uOp.Form_updating = True
503:        mP.Action = "Conditionally run First run wizard set"
            ' While the wizard is running or unfinished, choosing the home tab starts the wizard
            ' with True unless the wizard itself caused the change. Any other tab calls it with
            ' False.
            If uUser.First_run_wizard = True Or uUser.First_run_wizard_completed = False Then
504:            If tabControl_main.SelectedTab Is tabHome Then
505:                If uOp.Called_from = "First run wizard set" Then
                        mP.Success = udtBoolean_extended.True_
                    Else
                        First_run_wizard_set(True)
                    End If
                Else
                    First_run_wizard_set(False)
                End If
            Else
                First_run_wizard_set(False)
            End If

            ' A changed uOp.Subr shows that First_run_wizard_set ran and left a result; the flags
            ' are checked only in that case.
            If uOp.Subr <> mP.Subr Then
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Select Case True
                        Case True
                            Stop
                            mP.Error_count += 1
                            mP.Success = udtBoolean_extended.False_
                            GoTo End_if_first_setup
                    End Select
                End If
            End If

            uOp.Subr = mP.Subr
            uOp.Success = False
            mP.Action = "Prepare tab"
            ' The page's Name is matched against each known tab. A name not listed here, for
            ' instance a page added elsewhere, is counted as an error and skips to
            ' End_if_first_setup.
            tTab_selected_name = tabControl_main.SelectedTab.Name
            Select Case tTab_selected_name
                Case tabHome.Name
                    tabHome_preparation()
                Case tabAbout.Name
                    tabAbout_preparation()
                Case tabDiagnostic.Name
                    tabDiagnostic_preparation()
                Case tabPassword.Name
                    tabPassword_preparation()
                Case tabMemory_query.Name
                    tabMemory_query_preparation()
                Case tabSettings.Name
                    tabSettings_preparation()
                Case tabSystem_information.Name
                    tabSystem_information_preparation()
                Case tabMusic.Name
                    tabMusic_preparation()
                Case tabPlay.Name
                    tabPlay_preparation()
                Case Else
                    mP.Msg = tabControl_main.SelectedTab.Name
                    Stop
                    mP.Error_count += 1
                    mP.Success = udtBoolean_extended.False_
                    GoTo End_if_first_setup
            End Select

            uOp.Subr = mP.Subr

            ' Every preparation routine must leave uOp.Success True; the flag is then reset to
            ' False so that the next call reports afresh.
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Select Case True
                    Case True
                        Stop
                        mP.Error_count += 1
                        mP.Success = udtBoolean_extended.False_
                        GoTo End_if_first_setup
                End Select
            Else
                uOp.Success = False
            End If

            mP.Action = "Call Variable update"
            ' The arguments (False, True) ask Variable_update to load rather than clear, for
            ' whichever tab is now selected.
            Variable_update(False, True)

            uOp.Subr = mP.Subr

            If uDialogue.Active = True Then
                GoTo Exit_sub
            Else
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Select Case True
                        Case True
                            Stop
                            mP.Error_count += 1
                            mP.Success = udtBoolean_extended.False_
                            GoTo End_if_first_setup
                    End Select
                Else
                    uOp.Success = False
                End If
            End If

            mP.Action = "Call Context sensitive help set"
            ' The help text is refreshed after loading, so that it describes the newly prepared
            ' tab.
            Context_sensitive_help_set()

            uOp.Subr = mP.Subr
            uOp.Called_from = mP.Subr

            Statuslabel1_set(ToolStripStatusLabel1.Text, ToolStripStatusLabel1.ForeColor, FontStyle.Regular)

510:        mP.Action = "Check what has focus"
511:        mP.Msg = Me.ActiveControl.Name

' The error paths from the dispatch and load steps join here. Preferences are written and the log
' entry made only when no error was counted.
End_if_first_setup:
            If uOp.Event_ = "" Or mP.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Select Case True
                    Case True
                        Stop
                        mP.Success = udtBoolean_extended.False_
                        uError.Count += 1
                        If mP.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                            Infinite_loop(mP)
                        End If
                End Select
            Else
                If uUser.Preferences_changed = True Then
                    Preferences_write()
                End If
                uOp.Subr = mP.Subr
                If mP.Status = "Cancelled" Or mP.Status = "Failed" Then
                    mP.Status = "Failed"
                    mP.Success = udtBoolean_extended.False_
                Else
                    mP.Status = "Completion"
                End If

                ' Success is recomputed from scratch here, so a True set earlier in the handler is
                ' overridden by any error, cancellation or termination.
                If mP.Error_count > 0 Or mP.Status = "Cancelled" Or mP.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    mP.Success = udtBoolean_extended.False_
                Else
                    mP.Success = udtBoolean_extended.True_
                End If
                Log_write(mP, 0, False)

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Select Case True
                        Case True
                            Stop
                            mP.Status = "Failed"
                    End Select
                End If
                uOp.Success = False

                uOp.Form_updating = False
                ' The progress bar stays visible while the form is still initialising; otherwise
                ' it is hidden once the tab is ready.
                If uOp.Form_initialising = False Then
                    uApp.Progressbar_show = False
                End If
                ToolStripProgressBar1_set(True)
                ' uOp.Subr is released only when this handler owns the event and the wizard is not
                ' loading, leaving it in place for an outer caller otherwise.
                If uUser.First_run_wizard_loading = False And uOp.Event_ = mP.Subr Then
                    uOp.Subr = ""
                End If

                ' The status label shows "working..." only while one of the initialising,
                ' refreshing or updating flags is set.
                Statuslabel1_set("working...", (uOp.Form_initialising Or uOp.Form_refreshing Or uOp.Form_updating))
                Statuslabel2_set("", Color.Black)
            End If
        End If

Exit_sub:
        If uOp.Called_from = mP.Subr Then
            uOp.Called_from = ""
        End If
        uOp.Subr = ""
        ' The handler that claimed the event clears it and resets the status label. A nested call
        ' instead passes its result back through uOp.Success.
        If uOp.Event_ = mP.Subr Then
            uOp.Event_ = ""
            Statuslabel1_set("", (uOp.Form_initialising Or uOp.Form_refreshing Or uOp.Form_updating))
        Else
            If mP.Success = udtBoolean_extended.True_ Then
                uOp.Success = True
            Else
                uOp.Success = False
            End If
        End If
    End Sub 'tab control event handler indexchanged

    ''' <summary>
    ''' Clears or loads the form variables for the selected tab and then calls Form_fill. Exactly
    ''' one of tClear and tLoad must be True.
    ''' </summary>
    Public Sub Variable_update(ByVal tClear As Boolean, ByVal tLoad As Boolean)
        Dim mP As Declarations_common.udtLocals = Nothing
        Dim tTab_selected_name As String

        mP.Subr = "Variable update"
        mP.Status = ""
        uOp.Subr = mP.Subr

        ' Passing two equal flags, both True or both False, is counted as an error and skips
        ' straight to Exit_sub.
        If tClear = tLoad Then
            Stop
            mP.Error_count += 1
            mP.Success = udtBoolean_extended.False_
            GoTo Exit_sub
        End If

        ' Clearing does real work only for the music tab, through Gmusic_clear; the other known
        ' tabs just report success.
        If tClear = True Then
            'set variable elements to null ready for load
            mP.Action = "Set variable elements = null"

            tTab_selected_name = tabControl_main.SelectedTab.Name
            Select Case tTab_selected_name
                Case tabHome.Name
                    uOp.Success = True
                Case tabAbout.Name
                    uOp.Success = True
                Case tabDiagnostic.Name
                    uOp.Success = True
                Case tabPassword.Name
                    uOp.Success = True
                Case tabMemory_query.Name
                    uOp.Success = True
                Case tabSettings.Name
                    uOp.Success = True
                Case tabSystem_information.Name
                    uOp.Success = True
                ' Here success depends on Gmusic_clear setting uOp.Success, because this branch
                ' does not set it itself.
                Case tabMusic.Name
                    Gmusic_clear()
                ' tabPlay is absent from the clear list, so clearing while it is selected falls
                ' here and counts as an error, although loading accepts it.
                Case Else
                    mP.Msg = tabControl_main.SelectedTab.Name
                    Stop
                    mP.Error_count += 1
                    mP.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
            End Select
        ElseIf tLoad = True Then
            mP.Action = "Load"

            tTab_selected_name = tabControl_main.SelectedTab.Name
            Select Case tTab_selected_name
                Case tabHome.Name
                    uOp.Success = True
                Case tabAbout.Name
                    uOp.Success = True
                Case tabDiagnostic.Name
                    uOp.Success = True
                Case tabMemory_query.Name
                    uOp.Success = True
                Case tabPassword.Name
                    uOp.Success = True
                Case tabSettings.Name
                    uOp.Success = True
                Case tabSystem_information.Name
                    uOp.Success = True
                Case tabMusic.Name
                    uOp.Success = True
                Case tabPlay.Name
                    uOp.Success = True
                Case Else
                    mP.Msg = tabControl_main.SelectedTab.Name
                    Stop
                    mP.Error_count += 1
                    mP.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
            End Select
        Else
            'do nothing
        End If

        ' A False here means the selected tab's branch reported failure, and Form_fill is not
        ' called.
        If uOp.Success = False Then
            Stop
            mP.Error_count += 1
            mP.Success = udtBoolean_extended.False_
            GoTo Exit_sub
        End If
        uOp.Success = False

        If tClear = True Or tLoad = True Then
            ' Form_fill receives tClear, so it fills in clear mode for a clear and in load mode
            ' for a load, and it must set uOp.Success True.
            Form_fill(tClear)
            uOp.Subr = mP.Subr
            If uOp.Success = False Then
                Stop
                mP.Error_count += 1
                mP.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If
        End If

Exit_sub:
        ' An empty uOp.Event_ counts as failure, so this routine succeeds only when it runs inside
        ' a recorded event such as the tab handler.
        If uOp.Event_ = "" Or mP.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Select Case True
                Case True
                    Stop
                    mP.Success = udtBoolean_extended.False_
            End Select
        End If
        If uOp.Called_from = uOp.Subr Then
            uOp.Called_from = ""
        End If

        ' The final result is rebuilt from the error count, the status and the global flags, then
        ' copied into uOp.Success for the caller.
        If mP.Error_count > 0 Or mP.Status = "Cancelled" Or mP.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            mP.Success = udtBoolean_extended.False_
        Else
            mP.Success = udtBoolean_extended.True_
        End If
        uOp.Subr = ""

        If mP.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub 'variable update

#End Region 'tab control selection

End Class
