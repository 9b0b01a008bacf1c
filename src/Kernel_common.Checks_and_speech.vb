Partial Module Kernel_common

#Region "Installed check"
    ''' <summary>
    ''' Checks the log, the database, each resource file and the environment dump. On any miss it
    ''' runs First_run once and then runs this check again. It also deletes a leftover backup
    ''' archive. The result is returned to the caller through uOp.Success.
    ''' </summary>
    Public Sub Installed_check()

        ' Used only to build the name pattern of the backup archive below.
        Const Tstring_application_name As String = "GalnoTor Systems"

        Dim Declaration_ As udtFile
        Dim Locals As udtLocals
        Dim Success As Boolean
        Dim Tint_step As Short
        Dim Tint_target_step As Short                                           ' Integer variable containing the targeted step numer
        Dim Tstring_file_to_be_deleted As String
        Dim Rechecking As Boolean                                               ' True when this call is itself the check run again

#Region "Initialize"
        ' Initialize local variables
        Locals = Nothing
        Declaration_ = Nothing
        Locals.Subr = "Installed check"
        ' Read before Log_write below, which clears uOp.Called_from.
        Rechecking = (uOp.Called_from = Locals.Subr)

        ' Log the subroutine actions
        Locals.Status = "Initiation"
        Log_write(Locals, 0, False)

        ' Initialize local specific variables
        Success = True
        Declaration_.File_full_name = ""
        Tint_step = 0
        Tint_target_step = 0
#End Region

#Region "Main: Check the important files"

        Locals.Status = ""
        Locals.Action = "Main start"
        ' Every check adds one to the target before it runs and one to the actual step after it
        ' passes. The two counters match only if every check completed.
        Tint_target_step = Tint_target_step + 1                 ' Increase target step
        Locals.Action = "Check " & Tint_step + 1 & ", " & uApp.Log_loc

        ' Verify the existence of the log location
        If Dir(uApp.Log_loc) = "" Then
            Success = False
            Stop
        End If

        ' Increase actual step
        Tint_step = Tint_step + 1

        ' Verify MDB (this includes database files)
        If Success Then

            Tint_target_step = Tint_target_step + 1                   ' Increase target step
            Locals.Action = "Check " & Tint_step + 1 & ", " & uMemory.Database

            ' Verify the existence of the MDB used for memory storage during runtime
            If Dir(uMemory.Database) = "" Then
                Success = False
                Stop
            End If

            ' Increase actual step
            Tint_step = Tint_step + 1

            ' Verify standard Resources file presence
            If Success Then

                Locals.Action = "Check resources"
                ' UBound is the last index, not the count. A four-entry array (0 to 3) adds 3,
                ' while each non-blank entry adds one step. The totals therefore balance only when
                ' exactly one entry is blank.
                Tint_target_step = Tint_target_step + UBound(uApp.Resources) ' Increase target step
                For Each Tstring_file_name In uApp.Resources

                    Declaration_.File_name = Tstring_file_name

                    ' Blank entries are skipped without counting a step.
                    If Not Declaration_.File_name = "" Then

                        ' First try to find in the standard resource directory
                        Declaration_.File_full_name = uLIS.Resources_path & "\" & Declaration_.File_name
                        Locals.Action = "Check " & Tint_step + 1 & ", " & Declaration_.File_name

                        If Dir(Declaration_.File_full_name) = "" Then

                            Stop
                            ' Try to find in the user's resource directory
                            Declaration_.File_full_name = uUser.Resources_path & "\" & Declaration_.File_name
                            If Dir(Declaration_.File_full_name) = "" Then

                                Stop
                                Success = False
                                ' Leaving the loop early keeps Tint_step short of the target, so
                                ' the final comparison also fails.
                                Exit For

                            End If
                        End If

                        ' Increase actual step
                        Tint_step = Tint_step + 1

                    End If

                    ' Cleared so a blank next entry, or the checks after the loop, never see this
                    ' file's name.
                    Declaration_.File_full_name = ""
                    Declaration_.File_name = ""

                Next

                If Success Then

                    ' Verify language file presence
                    If uMachine.Name = "DEVBOX-01" Then

                        ' This check adds to both counters, so it never unbalances them on other
                        ' machines.
                        Tint_target_step = Tint_target_step + 1                                            ' Increase target step
                        Declaration_.File_full_name = uLIS.Resources_path & "\LIS_memory_common.mdb"
                        Locals.Action = "Check " & Tint_step + 1 & ", " & Declaration_.File_full_name
                        If Dir(Declaration_.File_full_name) = "" Then
                            Success = False
                            Stop
                        End If
                        Tint_step = Tint_step + 1                                                          ' Increase actual step

                    End If

                End If

                ' Verify environment file presence
                Tint_target_step = Tint_target_step + 1                                             ' Increase target step
                ' This step is counted on both sides even when the dump is missing. A missing dump
                ' is regenerated and does not fail the check.
                Locals.Action = "Check " & Tint_step + 1 & ", " & uMachine.Environment_dump

                ' Verify the existence of the environmental printout
                If Dir(uMachine.Environment_dump) = "" Then
                    ' This is not mandatory, even the environmental printout file in machine information table
                    ' database directory
                    Environment_dump(False)
                End If

                ' Reset called from subroutine data
                uOp.Subr = Locals.Subr

                ' Increase actual step
                Tint_step = Tint_step + 1

            End If

        End If

        ' Call the first run is needed
        If Success Or uOp.Called_from = uOp.Subr Then
            ' Don't call if:
            '   This subroutine already called the first run from the installed check (no need to double check).
            '   See code right below.
            ' Do nothing

        Else

            ' Assuming the following in regular runtime:
            ' (1) Templates and information is deployed a previous version in all users' documents location
            ' (2) Last use variable is true
            ' (3) the installation revealed that a previous version has been installed.

            Locals.Action = "Call First run"

            ' Raw code
            Declaration_.File_name = ""
            Declaration_.File_full_name = ""
            ' This branch is taken only when a check failed and this call was not itself started
            ' from here.
            First_run()

            ' Assuming that the raw code "First_run()" successfully restored all the important files
            ' from the last use version to the current version, then we need to do the following on top,
            ' thus we need to double-check whether the expected outcome delivered and include those extra actions.
            ' This is specially because "First_run()" may not yet known "that upgrading" or "installation" had occured (when dealing with backed
            ' up vs actual version numbers and registration ID) AND not for "uncleanly terminated session".

            ' Reset called from subroutine data
            uOp.Subr = Locals.Subr

            ' Verify the success of the first last wizard
            If Not uOp.Success Then

                Stop
                Locals.Error_count = Locals.Error_count + 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo Exit_subroutine

            Else

                ' Cleared so that the value read after the nested call comes from that call alone.
                uOp.Success = False

                ' While a dialogue is open, the re-check is skipped and finalization is entered
                ' past the error counting.
                If uDialogue.Active Then GoTo exit_infinite_loop

                Locals.Action = "Call Installed check"              ' Update the action step
                ' Marks this subroutine as the caller, so the nested pass skips the First_run
                ' branch and the recursion stops after one level.
                uOp.Called_from = Locals.Subr                       ' Update called from
                Installed_check()                                   ' Call the subroutine
                uOp.Subr = Locals.Subr                              ' Reset "Called_from" used by the called subroutine

                ' Verify the success of the first last wizard
                If Not uOp.Success Then

                    Stop
                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    GoTo Exit_subroutine

                Else

                    uOp.Success = False

                End If

            End If

        End If

        ' Verify if backup file still exists
        Declaration_.File_full_name = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\*" & Tstring_application_name & " appdata.zip"

        ' Delete the backed up file
        Locals.Action = "Attempt to delete " & Declaration_.File_full_name
        ' With the wildcard, Dir returns only the first matching file name, without its folder. At
        ' most one archive is deleted per run.
        Tstring_file_to_be_deleted = Dir(Declaration_.File_full_name)

        If Not Tstring_file_to_be_deleted = "" Then

            ' File still exists in the application data folder destination
            Declaration_.File_full_name = Replace(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\*" & Tstring_application_name & " appdata.zip", "*", "")
            File_properties_determine_fn(Declaration_)
            ' The folder comes from the pattern with the "*" removed, and the name comes from the
            ' Dir match.
            Declaration_.File_full_name = Declaration_.File_path & "\" & Tstring_file_to_be_deleted

            Try

                ' A failed delete is recorded in the error description only. It is not counted and
                ' does not fail the check.
                Kill(Declaration_.File_full_name)

            Catch ex As Exception

                Locals.Error_description = ex.Message

            End Try

        End If

        ' Check the number of files checked
        Locals.Action = "Check the number of files checked: " & CStr(Tint_step)

        ' Make the success result accurate
        If Success And Tint_step = Tint_target_step Then
            Locals.Success = udtBoolean_extended.True_
        Else

            Stop

            ' Runs the whole check again, once only. Only its uOp.Success decides this call's outcome.
            If Rechecking Then
                uOp.Success = False
            Else
                uOp.Called_from = Locals.Subr                   ' Update called from
                Installed_check()
            End If
            uOp.Subr = Locals.Subr                              ' Reset "Called_from" used by the called subroutine

            If Not uOp.Success Then

                Stop
                Locals.Error_count = Locals.Error_count + 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo Exit_subroutine

            Else

                Locals.Success = udtBoolean_extended.True_

            End If

        End If

        ' Clear statusstrip text display
        frmMain.Statuslabel1_set("", False)

' Failure paths jump here and leave the status strip text unchanged.
Exit_subroutine:

#End Region

#Region "Finalization"

        ' If assistance conclusion toolstripmenuitem was not selected from the main, then we know it has been auto-run,
        ' subroutine finalization is deemed to be appropriate
        ' Checks, if no errors (actual, unresolved or expected)
        If Not Locals.Error_count = 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then

            Stop

            Locals.Error_count = Locals.Error_count + 1
            Locals.Status = "Failed"
            uError.Count = uError.Count + 1                                     ' Count the error list for the uApp.currect session

            ' Twenty errors in this call, or twenty in the session, hand control to Infinite_loop.
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then

                Infinite_loop(Locals)                                           ' Go to infinte loop routine

            End If

        End If

' Entered directly when a dialogue is active, skipping the error counting above.
exit_infinite_loop:

        ' Use "Not" so that test results are accurate and non-negative condition tests are on the TRUE side tests
        ' Test results of this type are easier to read and understand
        If Not Locals.Status = "Cancelled" And Not Locals.Status = "Failed" Then

            Locals.Status = "Completion"

        End If

        ' OPTIONAL: Situation(s) requiring a subroutine to be assumed as unsuccessful even thought it was not.
        ' Generally subroutines that are deemed unsuccessful will re-invoke the Subroutine, have the user finish
        ' it´s function. See normal error trap routine for more information.
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or Locals.Steps_completed < Locals.Steps_to_complete Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then

            Locals.Success = udtBoolean_extended.False_

        Else

            Locals.Success = udtBoolean_extended.True_

        End If

        ' Log procedure verification header
        Log_write(Locals, 0, False)

#End Region

#Region "Reset"

        ' Exit procedure level, assumption: (1) No dialogues called here, (2) No main or higher level sub, cal to here, (3) Thus, is not deemed necessary.

        ' Reset called from data
        uOp.Subr = Locals.Subr
        ' Removes the marker set before the nested call, so a later top-level call can run
        ' First_run again. A different caller's name is left intact.
        If uOp.Called_from = uOp.Subr Then uOp.Called_from = ""
        uOp.Subr = ""

        ' Reset operation outcome - Assumption: the called from subroutine will validate the success of this subroutine.
        If Locals.Success = udtBoolean_extended.True_ Then
            ' uOp.Success is the only result the caller receives.
            uOp.Success = True
        Else
            uOp.Success = False
        End If

#End Region

    End Sub

    ''' <summary>
    ''' Reads the session count once, then offers the home-tab and settings prompts when their run
    ''' thresholds are reached.
    ''' </summary>
    Public Sub Run_count_check()

        ' Declarations
        Dim Locals As udtLocals

        ' Initialization
        Locals = Nothing
        Locals.Subr = "Check run count"
        uOp.Subr = Locals.Subr

        ' Skips both prompts, but the call is still finalized and logged.
        If uUser.First_run_wizard Or uApp.First_run_in_progress Then GoTo exit_infinite_loop   ' If first run, no need to do this check

        ' Do the run count initial read if necessary to obtain the count from the log table
        If uApp.Run_count.Count = 0 Then

            ' Get run count from the LIS_log file
            uMemory.Table_name = uTables.Log
            ' Counts log rows whose Action contains " session begin", one for each logged start.
            ' The count is read only while the cached value is still zero.
            uMemory.Cmd_str = "SELECT COUNT(Action) as Run_count" & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "FROM " & uMemory.Table_name & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "WHERE Action LIKE '% session begin%'"


            Database_general(uMemory)

            ' Verify operation outcome
            uOp.Subr = Locals.Subr
            uOp.Success = False

            ' Assign value to the record field
            Locals.Action = "Dataset read"

            If uMemory.Rows_affected = 0 Then
                Stop
            Else

                ' Retrieve the run count
                uApp.Run_count.Count = CShort(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0)("Run_count"))

                ' A zero count after a successful read means no session rows were found. CShort
                ' above raises an overflow past 32,767 rows.
                If uApp.Run_count.Count = 0 Then

                    Stop

                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_

                    If Not Locals.Continue_ Then GoTo exit_subroutine

                End If

            End If

        End If

        ' Ask for preference re-configuration
        If CInt(uUser.Start_home_tab) <= 0 And uApp.Run_count.Count >= uApp.Run_count.Iteration(1) Then

            ' Offered on every start while Start_home_tab stays at or below zero and the count is
            ' at least Iteration(1).
            uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + 1  ' Step total count increased due to suggestion of setting user preference files
            ' Lets the answer be routed back to Run_count_check_after_dialogue_tab.
            uDialogue.Called_from = uOp.Subr ' Update called from
            Msgbox_LIS_top(uApp.Run_count.Iteration_message(1), udtAlert_types.Information, udtDialogue_types.Yes_no, Locals.Subr)
            uOp.Subr = Locals.Subr  ' Reset "Called_from" used by the called subroutine

            ' An active dialogue is answered later through the after-dialogue handler. This
            ' routine stops here, so the second prompt and the local check wait for a later run.
            If uDialogue.Active Then

                GoTo exit_infinite_loop

            Else

                If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Then

                    Stop

                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_

                    If Not Locals.Continue_ Then GoTo exit_subroutine

                End If

                ' Reset between steps, so each check reads only its own outcome.
                uOp.Success = False

            End If
        End If

        ' Ask to do tutorial
        If uUser.Speech < 1 And uApp.Run_count.Count >= uApp.Run_count.Iteration(2) Then

            ' Offered while Speech is below 1 and the count is at least Iteration(2).
            uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + 1  ' Step total count increased due to suggestion of setting user preference files
            uDialogue.Called_from = uOp.Subr ' Update called from
            Msgbox_LIS_top(uApp.Run_count.Iteration_message(2), udtAlert_types.Information, udtDialogue_types.Yes_no, Locals.Subr)
            uOp.Subr = Locals.Subr  ' Reset "Called_from" used by the called subroutine

            If uDialogue.Active Then

                GoTo exit_infinite_loop

            Else

                If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Then

                    Stop

                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_

                    If Not Locals.Continue_ Then GoTo exit_subroutine

                End If

                uOp.Success = False

            End If
        End If

        ' Call the local library component subroutine
        Kernel.Run_count_check_local()

        ' Verify success
        uOp.Subr = Locals.Subr
        If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Then

            Stop

            Locals.Error_count = Locals.Error_count + 1
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_

            If Not Locals.Continue_ Then GoTo exit_subroutine

        End If

        uOp.Success = False

        ' So far so good...continue

exit_subroutine:

        ' Report failure
        If Not Locals.Continue_ And (Not Locals.Error_count = 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_) Or uOp.Event_ = "" Then

            ' And binds tighter than Or. An empty uOp.Event_ reports failure even when Continue_
            ' is set, while the other failures are reported only when it is not.
            Stop

            Locals.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1 ' Count the error list for the session

            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals) ' Go to infinte loop routine

        End If

exit_infinite_loop:

#Region "Finalization"

        If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then

            Locals.Success = udtBoolean_extended.False_

        Else

            Locals.Status = "Completion"

        End If

        ' OPTIONAL: Situation(s) requiring a subroutine to be assumed as unsuccessful even thought it was not.
        ' Generally subroutines that are deemed unsuccessful will re-invoke the Subroutine, have the user finish
        ' it´s function. See normal error trap routine for more information.
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or Not uError.Number = 0 Or uApp.Terminating > 0 Then

            Locals.Success = udtBoolean_extended.False_

        Else

            Locals.Success = udtBoolean_extended.True_

        End If

        ' Log and finalize
        Log_write(Locals, 0, False)
        uOp.Result = ""
        uOp.Subr = ""
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
#End Region

    End Sub

    ''' <summary>
    ''' Handles the answer to either prompt, matching the prompt by its exact text.
    ''' </summary>
    Public Sub Run_count_check_after_dialogue_tab()

        'Declarations
        Dim Locals As udtLocals

        'Variable initializations
        Locals = Nothing
        Locals.Subr = "Check run count after dialogue tab"

        ' No actions performed after dialogue is called...

        Select Case uDialogue.Prompt

            ' If a message text is changed, the prompt no longer matches here and ends in Case
            ' Else as a failure.
            Case uApp.Run_count.Iteration_message(1)

                ' Any result other than OK turns the home tab off.
                If uDialogue.Dialogue_result = Windows.Forms.DialogResult.OK Then  'Continue
                    uUser.Start_home_tab = udtStandard_off_on.On_
                Else
                    uUser.Start_home_tab = udtStandard_off_on.Off
                End If

                ' Set whatever the answer, so the choice is recorded either way.
                uUser.Preferences_changed = True

            Case uApp.Run_count.Iteration_message(2)

                If uDialogue.Dialogue_result = Windows.Forms.DialogResult.OK Then 'Continue
                    ' Opens settings as if the menu item were clicked, with sender and e set to
                    ' Nothing.
                    frmMain.SettingsToolStripMenuItem_Click(Nothing, Nothing)
                End If

                uUser.Preferences_changed = True

            Case Else
                Stop

                Locals.Error_count = Locals.Error_count + 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_

        End Select

        uOp.Subr = ""
        If Not Locals.Success = udtBoolean_extended.False_ Then uOp.Success = True Else uOp.Success = False

    End Sub

#End Region

#Region "Speak data"
    ''' <summary>
    ''' Speaks tText only when the user's speech level is non-zero and the call's level is at least
    ''' that level.
    ''' </summary>
    Public Sub Speak_it(tCalled_from As String, tText As String, Optional tSpeech_level As Integer = 0)

        Dim Locals As udtLocals

        ' Initialize
        Locals = Nothing
        Locals.Subr = "Speak it"

        If tText = "" Then
            ' Nothing to speak
        Else

            ' Specifics under test
            ' Not speaking at this level, or with speech muted, is no failure.
            If uUser.Speech = 0 Or tSpeech_level = 0 Or tSpeech_level < uUser.Speech Then Locals.Success = udtBoolean_extended.True_ : GoTo exit_subroutine

' With Speech 2, calls at levels 2 and above speak, and level 1 is silent. The handler is armed
' only after these early exits.
On Error GoTo Exit_error_trap

            'Set reset point
            Locals.Action = Locals.Subr

            'Display spoken text in the Statuslabel1
            Locals.Action = "Set statusbar"
            ' tText is non-empty here, so Right never sees an empty string.
            If Right(tText, 1) <> "." Then tText = tText & "."
            frmMain.ToolStripStatusLabel1.Text = "Speaking, '" & tText & "'"

            ' Detect voice collections

            Locals.Action = ""

            Locals.Action = "Detect installed voice collection information"

            For Each tVoice In mSpeech.GetInstalledVoices

                ' Only the last installed voice name survives in Msg.
                Locals.Msg = tVoice.VoiceInfo.Name

            Next

            ' Proceed
            Locals.Action = "Select voice"
            Locals.Msg = mSpeech.Voice.Name

            ' Choose voice
            mSpeech.SelectVoice("Microsoft Hazel Desktop")

            ' Verify voice
            Locals.Msg = mSpeech.Voice.Name
            ' If the named voice is missing, SelectVoice fails with "Cannot set voice." The
            ' handler resumes after it, and the previous voice is used.
            Locals.Action = "Speak"

            ' Speak selected text
            If uApp.Debug Or uOp.Subr = "End game" Then

                ' Blocks until speech ends. Other callers speak asynchronously and return at once.
                mSpeech.Speak(tText)

            Else

                mSpeech.SpeakAsync(tText)

            End If

            ' Postliminaries
            If Not tCalled_from = "" Then

                ' Single quotes are removed before the name becomes the current subroutine.
                tCalled_from = Replace(tCalled_from, "'", "")
                uOp.Subr = tCalled_from

            End If

            'Assign error variables
            uError.Extra = tText

' Also reached by normal flow, where Err.Number is 0 and the error block is skipped.
Exit_error_trap:


            Locals.Error_number = Err.Number
            Locals.Error_description = Err.Description
            Locals.Error_source = Err.Source

            If Not Err.Number = 0 Then

                Stop

                Locals.Error_count = Locals.Error_count + 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                uError.Count = uError.Count + 1      ' Count the error list for the Running count session

                If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)         ' Go to infinte loop routine

                If uApp.Terminating = 0 Then

                    Select Case Locals.Error_number

                        Case 0

                            ' No error. Exit.
                            Error_clear(Locals, False)
                            Resume Next

                        Case 5

                            ' An audio device failure turns speech off for later calls.
                            If Locals.Error_description = "Audio device error encountered. - Error Code: 0x2" Then

                                ' Default to zero
                                uUser.Speech = 0

                            ElseIf InStr(Locals.Error_description, "Cannot set voice.") > 0 Then

                                Resume Next

                            Else

                                Stop
                                Error_display(Locals)

                            End If

                        ' Error 53 is ignored, and the call still counts as failed unless the
                        ' success rule below overrides it.
                        Case 53

                            ' do nothing

                        Case 462

                            ' Default to zero
                            uUser.Speech = 0

                            ' Error 462 also turns speech off. Leaving by Resume clears the error
                            ' and skips the log.
                            Resume exit_subroutine

                        Case Else

                            Stop
                            Error_display(Locals)

                    End Select

                End If

            End If

            If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then

                Locals.Success = udtBoolean_extended.False_

            Else

                Locals.Status = "Completion"

            End If

            ' Use "Not" so that test results are accurate and non-negative condition tests are on the TRUE side tests
            ' Test results of this type are easier to read and understand
            If Not uUser.Speech = 0 Then Locals.Success = udtBoolean_extended.True_

            ' Any outcome that leaves speech enabled is reported as success, including handled
            ' errors. Only turning speech off keeps the failure.
            Log_write(Locals, 0, False)
            uError.Extra = ""

        End If

exit_subroutine:

        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    ''' <summary>
    ''' Builds a greeting from the hour, the first name and the application name, and speaks it at
    ''' level 2, so it is heard when Speech is 1 or 2.
    ''' </summary>
    Public Sub Speak_greeting()

        'Declarations
        Dim Tstring_time As String
        Dim Tint_hour As Short
        Dim Locals As udtLocals

        'Variable initializations
        Locals = Nothing
        Tint_hour = 0
        Tstring_time = ""
        Locals.Subr = "Speak greeting"

        'Open subroutine message
        uOp.Subr = Locals.Subr
        uOp.Called_from = uOp.Subr

        ' The hour is the text before the first colon of the culture-formatted time, e.g. "2:05:10
        ' PM" gives 2, and "14:05:10" gives 14.
        Tstring_time = Left(CStr(TimeOfDay), InStr(CStr(TimeOfDay), ":") - 1)
        Tstring_time = Replace(Tstring_time, "#", "")
        Tint_hour = Val(Tstring_time)

        If InStr(LCase(TimeOfDay), "pm") > 0 Or InStr(LCase(TimeOfDay), "p.m.") > 0 Then
            ' A PM marker adds 12 to hours below 12, so 2 PM becomes 14 while 12 PM stays 12.
            If Tint_hour < 12 Then Tint_hour = Tint_hour + 12
        End If

        Select Case Tint_hour

            Case Is < 12
                Locals.Msg = "Good morning, "

            Case Is < 18
                Locals.Msg = "Good afternoon, "
                ' Just after midnight a 12-hour clock shows "12:30 AM", which parses as 12. The AM
                ' marker turns the greeting back into morning.
                If InStr(LCase(Now.ToString), "am") > 0 Or InStr(LCase(Now.ToString), "a.m.") > 0 Then Locals.Msg = "Good morning, "

            Case Else
                Locals.Msg = "Good evening, "

        End Select

        Locals.Msg = Locals.Msg & uUser.First_name & ". "
        Locals.Msg = Locals.Msg & "Welcome "
        ' "back" is added only when Last_use_fn returns True.
        If Database_common.Last_use_fn() Then Locals.Msg = Locals.Msg & "back "

        uOp.Subr = Locals.Subr
        Locals.Msg = Locals.Msg & "to " & uApp.English_name & "."
        Speak_it(Locals.Subr, Locals.Msg, 2)

        ' Close subroutine message
        uOp.Subr = ""

    End Sub

#End Region

End Module
