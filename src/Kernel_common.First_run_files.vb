' Verifies and repairs the application's folder layout and resource files during first-run setup,
' reporting progress to the main form's status label and diagnostic text box.
' First_run_make_folders checks the profile, appdata, program-files, resources and short-name
' folders in that order, creating each one that is missing; First_run_check_resources then walks
' uAPP.Resources and, on development or testing machines, restores missing files from a shared
' folder. Both routines share state through the module-level uOp, uError, uAPP and uLIS records:
' they publish their name in uOp.Subr while running, report their outcome through uOp.Success at
' the very end, and set the ByRef tChanged flag when they create a folder or copy a file. When
' either is reached before first run has completed, and not from First_run itself, it runs
' First_run instead and, on success, skips its own checks. Both can fall back from a machine-wide
' path to a per-user one and call themselves again to redo the work there.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Reflection
Imports System.Runtime.CompilerServices

Imports Devart
Imports Devart.Data
Imports Devart.Data.SQLite

Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.VBMath

Imports SHDocVw

Partial Module Kernel_common

    '!--------------------------------------------------------------------------------------------------------------------
    '! Procedure: First_run_make_folders
    '! Description: Secondary first run logic.
    '!--------------------------------------------------------------------------------------------------------------------
    Private Sub First_run_make_folders(ByRef tChanged As Boolean)

        '******
        'Variables
        '******
        Dim boolSuccess As Boolean
        ' The error handler matches these five action labels to pick where to resume, so renaming
        ' one changes which Case catches an error raised during that check.
        Dim strAction_profile_create As String = "Check Profile_path"
        Dim strAction_appdata_create As String = "Check Appdata_path"
        Dim strAction_prog_files_create As String = "Check Prog_file_path"
        Dim strAction_res_create As String = "Check Resources"
        Dim strAction_short_name_create As String = "Check Short_name"
        ' udtFile is reused for each path checked; udtLocals carries this routine's name, action,
        ' counts and success flag to Log_write.
        Dim udtFile As New udtFile
        Dim udtLocals As New udtLocals

        '******
        'Initialise udtLocals
        '******
        udtLocals.Subr = "First run make folders"

        '******
        'Operational filters
        '******
        If uOp.Called_from <> "First run" Then
            ' Applies only when first run has not completed (the date is still Date_null) and the
            ' caller is not First_run itself. In that case First_run runs, and on success control
            ' jumps to the end so no folders are checked here.
            If uAPP.First_run_completed_date = udtuStandard_texts.Date_null Then
                'First run logic.
                First_run()
                If uOp.Event_ = "" _
                    Or Not uOp.Success _
                    Or uAPP.Terminating > 0 _
                Then
                    Stop
                    udtLocals.Error_count += 1
                    udtLocals.Status = "Failed"
                    udtLocals.Success = udtBoolean_extended.False_
                Else
                    udtLocals.Success = udtBoolean_extended.True_
                    GoTo Check_folders_completion
                End If
                ' Reached only on failure, because the success branch jumps away; the shared flag
                ' is cleared and the folder checks still run.
                uOp.Success = False
            End If
        End If

        '******
        'Main.
        '******
        'Subroutine and operational initialisation.
        uOp.Subr = udtLocals.Subr
        frmMain.Statuslabel1_set(udtLocals.Subr & ": check folder structure...", False)
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check folder structure..." & vbCrLf)
        ' From here on, errors such as a failing MkDir transfer to Error_handler; the first-run
        ' filter above runs without this handler.
        On Error GoTo Error_handler

        '<source_file_copy_locals>
        uOp.Called_from = udtLocals.Subr
        ' Each call, including the recursive ones below, adds one step to the progress total.
        uAPP.Progressbar_steps_total += 1 'Diagnostic count addition.

        '******
        'Check: Profile_path
        '******
        udtLocals.Action = strAction_profile_create
        'Initialise udtLocals and udtError.
        udtFile.File_path = uLIS.Profile_path
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check Profile path, " & udtFile.File_path & ".")
        'Check if directory exists.
        If Dir(udtFile.File_path, FileAttribute.Directory) = "" Then
            'Action.
            udtLocals.Action = "Create Profile_path"
            'Set directory.
            MkDir(udtFile.File_path)
            'Error handling.
            If uError.Number = 0 Then
                ' uError.Number is the application's own error state, not Err; only when it is
                ' zero is the new profile folder counted as a change.
                tChanged = True
                boolSuccess = True
                udtLocals.Success = udtBoolean_extended.True_
                uError.Extra = "Path created: " & udtFile.File_path & "."
            Else
                udtLocals.Success = udtBoolean_extended.False_
            End If
        End If
        'Display.
        frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)

' Resume target for errors 5 or 75 raised while checking or creating the profile path, so a
' failure there moves straight on to the appdata check.
Skip_Profile_path_check:

        '******
        'Check: Appdata_path
        '******
        udtLocals.Action = strAction_appdata_create
        'Initialise udtLocals and udtError.
        udtFile.File_path = uAPP.Appdata_path
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check Appdata path, " & udtFile.File_path & ".")
        'Check if directory exists.
        If Dir(udtFile.File_path, FileAttribute.Directory) = "" Then
            'Action.
            udtLocals.Action = "Create Appdata_path"
            'Set directory.
            MkDir(udtFile.File_path)
            ' A change is marked as soon as MkDir returns; a failing MkDir jumps to Error_handler
            ' before reaching this line.
            tChanged = True
            ' If uOp.Subr has been emptied by now, the remaining checks are skipped and control
            ' goes straight to Reporter.
            If uOp.Subr = "" Then GoTo Reporter
            udtLocals.Success = udtBoolean_extended.True_
            uError.Extra = "Path created: " & udtFile.File_path & "."
            ' Logs the creation, then restores this routine's name in uOp.Subr and clears
            ' uOp.Success so the shared record again describes this routine.
            Log_write(udtLocals, 0, False)
            uOp.Subr = udtLocals.Subr
            uOp.Success = False
        End If
        'Display.
        frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)

Skip_Appdata_path_check:

        '******
        'Check: Prog_file path
        '******
        udtLocals.Action = strAction_prog_files_create
        'Initialise udtLocals and udtError.
        udtFile.File_path = uLIS.Prog_file_path
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check Prog_file path, " & udtFile.File_path & ".")
        'Check if directory exists.
        If Not IO.Directory.Exists(udtFile.File_path) Then ' Dir misses a folder at the root of the drive under Mono.
            'Action.
            udtLocals.Action = "Create Prog_file_path"
            'Set directory.
            MkDir(uLIS.Prog_file_path)
            tChanged = True
            If uOp.Subr = "" Then GoTo Reporter
            ' Success is judged from uError.Number; the Fail branch instead asks the user to
            ' accept an install for themselves only.
            If uError.Number = 0 Then 'Test if success.
                udtLocals.Success = udtBoolean_extended.True_
                uError.Extra = "Path created: " & udtFile.File_path & "."
                Log_write(udtLocals, 0, False)
                uOp.Subr = udtLocals.Subr
            ElseIf udtLocals.Action = "Fail" Then
                udtLocals.Msg = uAPP.App_name & " cannot be installed for all users due to a permissions error."
                udtLocals.Msg &= " If you want " & uAPP.App_name & " to be installed for all users, please contact your systems administrator, to elevate your permissions."
                udtLocals.Msg &= " The " & uAPP.App_name & " Installer will continue, and install " & uAPP.App_name & " for you only."
                uDialogue.Dialogue_result = Msgbox_LIS(udtLocals.Msg, udtAlert_types.Information, udtDialogue_types.Okay_only, frmMain.tabHome, udtDialogue_position.Top_left)
                If uDialogue.Dialogue_result = Windows.Forms.DialogResult.OK Then
                    ' On OK, the program path becomes the profile path and the routine calls
                    ' itself to redo every check against it. The uOp.Success from that call
                    ' decides whether this call carries on or jumps to the final checks.
                    uLIS.Prog_file_path = uLIS.Profile_path
                    udtLocals.Action = ""
                    First_run_make_folders(tChanged)
                    uOp.Subr = udtLocals.Subr
                    If Not uOp.Success Then
                        Stop
                        udtLocals.Error_count += 1
                        udtLocals.Success = udtBoolean_extended.False_
                        GoTo Skip_Short_name_check
                    End If
                    uOp.Success = False
                Else
                    ' Any answer other than OK counts as an error and skips the remaining checks.
                    Stop
                    udtLocals.Error_count += 1
                    udtLocals.Success = udtBoolean_extended.False_
                    GoTo Skip_Short_name_check
                End If
            End If
        End If
        'Display.
        frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)

Skip_Prog_file_path_check:

        '******
        'Check: Resources folder
        '******
        udtLocals.Action = strAction_res_create
        'Initialise udtLocals and udtError.
        udtFile.File_path = uLIS.Resources_path
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check Resources, " & udtFile.File_path & ".")
        'Check if directory exists.
        If Dir(udtFile.File_path, FileAttribute.Directory) = "" Then
            'Action.
            udtLocals.Action = "Create Resources"
            'Set directory.
            MkDir(udtFile.File_path)
            ' As with the appdata folder, the change is logged and the shared uOp fields are reset
            ' for the next check.
            tChanged = True
            If uOp.Subr = "" Then GoTo Reporter
            udtLocals.Success = udtBoolean_extended.True_
            uError.Extra = "Path created: " & udtFile.File_path & "."
            Log_write(udtLocals, 0, False)
            uOp.Subr = udtLocals.Subr
            uOp.Success = False
        End If
        'Display.
        frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)

Skip_Resources_path_check:

        '******
        'Check: Short_name
        '******
        udtLocals.Action = strAction_short_name_create
        'Initialise udtLocals and udtError.
        udtFile.File_path = uLIS.Prog_file_path & "\" & uAPP.Short_name
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check Short_name, " & udtFile.File_path & ".")
        'Check if directory exists.
        If Dir(udtFile.File_path, FileAttribute.Directory) = "" Then
            'Action.
            udtLocals.Action = "Create Short_name"
            'Set directory.
            MkDir(udtFile.File_path)
            tChanged = True
            If uOp.Subr = "" Then GoTo Reporter
            uOp.Success = True
            uError.Extra = "Path created: " & udtFile.File_path & "."
            Log_write(udtLocals, 0, False)
            uOp.Subr = udtLocals.Subr
            uOp.Success = False
        End If
        'Display.
        frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)

' Jump target when the program-path fallback fails. The test below also catches errors left in
' uError, an empty uOp.Event_ or a termination request.
Skip_Short_name_check:

        '</source_file_copy_locals>

        If udtLocals.Error_count <> 0 Or uOp.Event_ = "" _
        Or uError.Number <> 0 _
        Or uAPP.Terminating > 0 _
        Then
            Stop
            udtLocals.Error_count += 1
            udtLocals.Success = udtBoolean_extended.False_
            uError.Count += 1
            ' Hands off to Infinite_loop once either the local or the shared error count reaches
            ' udtError.Infinite_loop_limit.
            If udtLocals.Error_count >= udtError.Infinite_loop_limit _
                Or uError.Count >= udtError.Infinite_loop_limit _
            Then Infinite_loop(udtLocals)
        End If

' Normal flow also falls through here; with Err.Number zero the block below is skipped and control
' continues to Reporter.
Error_handler:

        'Local error handler.
        udtLocals.Error_number = Err.Number
        udtLocals.Error_description = Err.Description
        udtLocals.Error_source = Err.Source
        If Err.Number <> 0 Then
            Stop
            udtLocals.Error_count += 1
            udtLocals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If udtLocals.Error_count >= udtError.Infinite_loop_limit _
                Or uError.Count >= udtError.Infinite_loop_limit _
            Then Infinite_loop(udtLocals)
            If uAPP.Terminating = 0 Then
                Select Case udtLocals.Error_number
                    Case 5, 75 'Looks for Invalid procedure call or, Path/File access error, error numbers.
                        ' The action string picks the resume point, so udtLocals.Action must hold
                        ' one of the matched values when the error is raised.
                        Select Case udtLocals.Action
                            Case strAction_profile_create, "Create Profile_path"
                                Err.Clear()
                                Error_clear(udtLocals, False)
                                udtLocals.Success = udtBoolean_extended.False_
                                ' Profile or appdata failures are recorded as unsuccessful and
                                ' resume at the label after that check, so the next folder is
                                ' still examined.
                                Resume Skip_Profile_path_check
                            Case strAction_appdata_create, "Create Appdata_path"
                                Error_clear(udtLocals, False)
                                udtLocals.Success = udtBoolean_extended.False_
                                Resume Skip_Appdata_path_check
                            Case strAction_prog_files_create, strAction_res_create _
                                ,strAction_short_name_create, "Create Prog_file_path", "Create Short_name"
                                ' Assigning Nothing sets the numeric uError.Number to zero. For
                                ' the program-files, resources and short-name checks, the program
                                ' path falls back to the profile path and the routine runs again
                                ' in full. The error count is then reset so this handled error
                                ' does not fail the outer call.
                                uError.Number = Nothing
                                frmMain.Statuslabel1_set(uError.Description, Color.Red, FontStyle.Regular)
                                uOp.Subr = udtLocals.Subr
                                uLIS.Prog_file_path = uLIS.Profile_path
                                Error_clear(udtLocals, False)
                                First_run_make_folders(tChanged)
                                udtLocals.Error_count = 0
                            Case Else
                                Stop
                                Error_display(udtLocals)
                        End Select
                        ' Resume Next continues with the statement after the one that raised. For
                        ' example, after a failed MkDir for Resources, the lines that mark the
                        ' change and log it still run.
                        Resume Next
                    Case Else
                        Stop
                        ' Other error numbers are displayed and then fall through to Reporter
                        ' without a Resume.
                        Error_display(udtLocals)
                End Select
            End If
        End If

Reporter:

        ' Status stays Failed if First_run failed earlier; otherwise a run with no counted errors
        ' is labelled Completion.
        If udtLocals.Error_count = 0 And udtLocals.Status <> "Failed" Then
            udtLocals.Status = "Completion"
        End If
        ' Any of these makes the overall result False: an error count, a cancelled or failed
        ' status, an earlier False success, an empty uOp.Event_, a nonzero uError.Number or a
        ' pending termination.
        If udtLocals.Error_count > 0 _
                Or udtLocals.Status = "Cancelled" _
                Or udtLocals.Status = "Failed" _
                Or udtLocals.Success = udtBoolean_extended.False_ _
                Or uOp.Event_ = "" _
                Or uError.Number <> 0 _
                Or uAPP.Terminating > 0 _
                Then
            udtLocals.Success = udtBoolean_extended.False_
        Else
            udtLocals.Success = udtBoolean_extended.True_
        End If
        Log_write(udtLocals, 0, False)
        uOp.Subr = udtLocals.Subr
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & " completion." & vbCrLf)

' Also the target of the early exit after a successful First_run, which bypasses the logging
' above.
Check_folders_completion:

        'Concluding this subroutine or function.
        uOp.Subr = ""
        ' Callers read this routine's result from uOp.Success; clearing uOp.Subr shows that no
        ' routine is running.
        If udtLocals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    '!--------------------------------------------------------------------------------------------------------------------
    '! Procedure: First_run_check_resources
    '! Description: Secondary first run logic.
    '!--------------------------------------------------------------------------------------------------------------------
    Private Sub First_run_check_resources(ByRef tChanged As Boolean)

        '******
        'Initialise local udtFile and udtLocals
        '******
        Dim udtFile As New udtFile
        ' Checks every name in uAPP.Resources under uLIS.Resources_path and tries to restore
        ' missing files. The result ends up in uOp.Success, and tChanged is set when a file is
        ' copied.
        Dim udtLocals As New udtLocals

        '******
        'Instruction.
        '******
        'Variables.
        Dim strCounter As String = 0
        'Initialise udtLocals and udtError.
        udtLocals.Subr = "First run check resources"
        ' Continue_ stays true here, so a failed First_run or a failed copy is counted and work
        ' goes on instead of jumping to the end.
        udtLocals.Continue_ = True

        '******
        'Operational filters
        '******
        If uOp.Called_from <> "First run" Then
            ' Same filter as in the folder routine: before first run has completed, First_run does
            ' the work and a success skips this check.
            If uAPP.First_run_completed_date = udtuStandard_texts.Date_null Then
                'First run logic.
                Stop
                First_run()
                If uOp.Event_ = "" _
                Or Not uOp.Success _
                Or uAPP.Terminating > 0 _
                Then
                    Stop
                    udtLocals.Error_count += 1
                    udtLocals.Status = "Failed"
                    udtLocals.Success = udtBoolean_extended.False_
                    If Not udtLocals.Continue_ Then GoTo Check_res_folder_completion
                Else
                    udtLocals.Success = udtBoolean_extended.True_
                    GoTo Resource_folder_completion
                End If
                ' Reached only when First_run failed; the resource check still runs.
                uOp.Success = False
            End If
        End If

        '******
        'Main.
        '******
        'Subroutine and operational initialisation.
        uOp.Subr = udtLocals.Subr
        'Initialise udtLocals and udtError.
        udtLocals.Action = "Check resources"
        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & "." & vbCrLf)
        'Run through resources.
        For Each udtFile.File_name In uAPP.Resources
            'Initialise udtFile and udtError.
            udtFile.Copy_source = ""
            udtFile.Copy_destination = ""
            udtFile.File_full_name = ""
            ' Empty entries are skipped but still advance the counter and the progress bar.
            If udtFile.File_name <> "" Then
                'Initialise udtLocals and udtError.
                udtLocals.Action = "Check " & udtFile.File_name
                'Display.
                frmMain.txtDiagnostic_result_append(udtLocals.Subr & ": check resource " & strCounter & " of " & uAPP.Resources.GetLength(0) & ": " & udtFile.File_name & ".")
                'Check for resource.
                udtFile.File_full_name = uLIS.Resources_path & "\" & udtFile.File_name
                ' Dir returns an empty string when no file matches, which marks the resource as
                ' missing.
                If Dir(udtFile.File_full_name) = "" Then
                    Dim boolReplace As Boolean = False
                    'Display.
                    frmMain.txtDiagnostic_result_append(" not found. Attempting to replace it." & vbCrLf)
                    'Initialise udtLocals and udtError.
                    udtLocals.Success = udtBoolean_extended.Null
                    'Check if this is installed from the workstation.
                    If uMachine.Development_machine Or uMachine.Testing_machine Then
                        'Try and replace an individual resource.
                        udtFile.Copy_source = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & udtFile.File_name
                        ' A testing machine takes its copy from the user's documents folder
                        ' instead of the development path.
                        If uMachine.Testing_machine Then udtFile.Copy_source = uUser.My_dox & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & udtFile.File_name
                        ' A missing source means the resource cannot be restored, which ends the
                        ' check with a reinstall message.
                        If udtFile.Copy_source = "" Or Dir(udtFile.Copy_source) = "" Then
                            'Source not found.
                            boolReplace = True
                        Else
                            'Set final file.
                            udtFile.Copy_destination = uLIS.Resources_path & "\" & udtFile.File_name
                            ' Checked again just before copying; the destination is the same path
                            ' tested above.
                            If Dir(udtFile.Copy_destination) = "" Then
                                'File copy.
                                Try
                                    FileCopy(udtFile.Copy_source, udtFile.Copy_destination)
                                    tChanged = True
                                    udtLocals.Success = udtBoolean_extended.True_
                                Catch ex As Exception
                                    ' Already on the per-user folder, there is nothing further to
                                    ' fall back to, so the failure is recorded.
                                    If uLIS.Resources_path = uUser.Resources_path Then
                                        udtLocals.Error_description = ex.Message
                                        udtLocals.Error_count += 1
                                        udtLocals.Success = udtBoolean_extended.False_
                                        If Not udtLocals.Continue_ Then
                                            GoTo Check_res_folder_completion
                                        End If
                                    ElseIf InStr(ex.Message, "Access to the path") > 0 And InStr(ex.Message, "is denied") > 0 Then
                                        ' An access-denied message switches the resources folder
                                        ' to the per-user one, creates it if needed and reruns the
                                        ' whole check there; this instance then leaves the loop.
                                        ' InStr returns 0 when text is absent, so both phrases
                                        ' must appear.
                                        uLIS.Resources_path = uUser.Resources_path
                                        If Dir(uLIS.Resources_path, FileAttribute.Directory) = "" Then MkDir(uLIS.Resources_path)
                                        First_run_check_resources(tChanged)
                                        GoTo Check_res_completion
                                    Else
                                        ' Any other copy error is counted and the loop moves on to
                                        ' the next resource.
                                        udtLocals.Error_description = ex.Message
                                        udtLocals.Error_count += 1
                                        udtLocals.Success = udtBoolean_extended.False_
                                        If Not udtLocals.Continue_ Then
                                            GoTo Check_res_folder_completion
                                        End If
                                    End If
                                End Try
                            End If
                        End If
                    Else
                        ' Machines that are neither development nor testing have no source to copy
                        ' from.
                        boolReplace = True
                    End If
                    If boolReplace Then
                        'Resource not found.
                        udtLocals.Msg = "A required file is missing, " & Replace(udtLocals.Action, "Check ", "") & "." & vbCrLf
                        udtLocals.Msg &= "Please re-install " & uAPP.App_name & "."
                        Msgbox_LIS_top(udtLocals.Msg, udtAlert_types.Critical, udtDialogue_types.Okay_only, udtLocals.Subr)
                        ' The first resource that cannot be restored ends the loop; later entries
                        ' are not checked.
                        GoTo Check_res_completion
                    End If
                Else
                    frmMain.txtDiagnostic_result_append(" Passed." & vbCrLf)
                End If
            End If
            'Increment.
            frmMain.ToolStripProgressBar1_set(True)
            ' strCounter is a String. Each += 1 converts it to a number, adds one and stores the
            ' text back, so with three entries the diagnostic reads 0 of 3, 1 of 3, 2 of 3.
            ' GetLength(0) gives the length of the array's first dimension.
            strCounter += 1
        Next

Check_res_completion:

        'Initialiase udtLocals and udtError.
        udtFile.Copy_source = ""
        ' Clears the udtFile fields so the last resource's paths are not left behind.
        udtFile.Copy_destination = ""
        udtFile.File_name = ""
        udtFile.File_full_name = ""

        'Display.
        frmMain.txtDiagnostic_result_append(udtLocals.Subr & " completion." & vbCrLf)

Check_res_folder_completion:

        ' And binds tighter than Or, so this reads as (Not Continue_ And any failure) Or an empty
        ' uOp.Event_. With Continue_ true, only an empty uOp.Event_ forces failure here.
        If Not udtLocals.Continue_ And _
            (udtLocals.Error_count <> 0 _
            Or udtLocals.Status = "Cancelled" _
            Or udtLocals.Status = "Failed" _
            Or udtLocals.Success = udtBoolean_extended.False_) _
            Or uOp.Event_ = "" _
            Then
            Stop
            udtLocals.Success = udtBoolean_extended.False_
        End If

Ender:

        udtLocals.Action = "Ender full"
        ' Cancelled is folded into Failed and anything else becomes Completion; copy errors
        ' counted earlier are still caught by the Error_count test below.
        If udtLocals.Status = "Cancelled" Or udtLocals.Status = "Failed" Then
            udtLocals.Status = "Failed"
            udtLocals.Success = udtBoolean_extended.False_
        Else
            udtLocals.Status = "Completion"
        End If
        If udtLocals.Action = "" _
                And Not udtLocals.Status = "Cancelled" _
                And Not udtLocals.Status = "Failed" Then udtLocals.Action = udtLocals.Status
        If udtLocals.Error_count > 0 _
                Or udtLocals.Status = "Cancelled" _
                Or udtLocals.Status = "Failed" _
                Or udtLocals.Success = udtBoolean_extended.False_ _
                Or uOp.Event_ = "" _
                Or uError.Number <> 0 _
                Or uAPP.Terminating > 0 _
                Then
            udtLocals.Success = udtBoolean_extended.False_
            frmMain.txtDiagnostic_result_append(udtLocals.Subr & " check failed.")
        Else
            udtLocals.Success = udtBoolean_extended.True_
            frmMain.txtDiagnostic_result_append(udtLocals.Subr & " check completion." & vbCrLf)
        End If
        ' The entry is logged before the shared-state check below, so a Failed status set there
        ' does not appear in this log entry.
        Log_write(udtLocals, 0, False)
        If uOp.Event_ = "" _
            Or Not uOp.Success _
            Or uError.Number <> 0 _
            Or uAPP.Terminating > 0 _
            Then
            Stop
            udtLocals.Status = "Failed"
        End If
        uOp.Success = False

' Also the target of the early exit after a successful First_run.
Resource_folder_completion:

        'Concluding this subroutine or function.
        uOp.Subr = ""
        ' uOp.Success, cleared just above, is set from udtLocals.Success here; callers read the
        ' result from it.
        If udtLocals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

End Module
