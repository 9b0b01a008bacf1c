' Keeps an application's data and its own source in step with the current revision.
' Extract_transform_load_Kernel_vb copies the application's Kernel.vb into a sibling .tmp file,
' replacing the revision-date line, then copies the .tmp back over the source and deletes it.
' App_revision_upgrade compares the stored revision with uApp.App_revision_date and runs dated
' data fixes oldest first, then table diagnostics, the local upgrade and a preferences rewrite.
' Sub_new instantiates a database and runs the same logging, error and status labels. Each step
' reports through shared globals, mainly uOp.Success and uOp.Event_, which the caller checks and
' resets after every call.
Imports System.Data.OleDb

Partial Module Kernel_common

    Public Sub Extract_transform_load_Kernel_vb(tUpgrade As Boolean)
        '***********************************************************************************************************************************
        'Subroutine:    Extract_transform_load_Kernel_vb
        '               Rewrites the line of file Kernel.vb containing the App_revision_date with the current revision date
        'Called by:     Sub_main
        '               Main_form Close method
        'Calls:         Log_write
        '               Log_write
        '               Error_display
        '               Error_handler_for_text_file
        'Revision history:
        '   Date        Modification
        '   2013-06-20  Created
        '***********************************************************************************************************************************
        Dim uFile As udtFile            'Structure holds the database path, name, backup (copy) directory, etc
        ' Carries this routine's name, status, action, message and error fields, which are handed
        ' to Log_write and the error handlers.
        Dim uLocals As udtLocals
        Dim Tmp_file_full_name As String            'The full database file name of the temporary file
        Dim Development_path As String

        ' Assigning Nothing to a structure resets every field to its default, so no value carries
        ' over from an earlier use.
        uLocals = Nothing
        uFile = Nothing

        ' Every project path below is this root plus a fixed subfolder.
        Development_path = uLIS.Development_path & "\Dept 11A-2, Application development"

        Tmp_file_full_name = ""

        uLocals.Subr = "Extract transform load Kernel_vb"
        uLocals.Status = "Initiation"

        Log_write(uLocals, 0, False)

        ' From here on any runtime error jumps to Exception_handler; the initiation Log_write
        ' above is not covered.
        On Error GoTo Exception_handler

        uFile.File_full_name = ""

        uLocals.Status = ""
        uLocals.Action = "Main start"

        ' Chooses the source file and its .tmp sibling by uApp.App_name. An unmatched name leaves
        ' both paths empty, so the rewrite below is skipped, and Status "Failed" keeps Success
        ' from being set; Stop halts in the debugger first.
        Select Case uApp.App_name
            Case Is = "Template"
                uFile.File_full_name = Development_path & "\Template\Template\Kernel.vb"
                Tmp_file_full_name = Development_path & "\Template\Template\Kernel.tmp"
            Case Is = "Contacts Merge"
                uFile.File_full_name = Development_path & "\Contacts merge\Contacts_merge\Kernel.vb"
                Tmp_file_full_name = Development_path & "\Contacts merge\Contacts_merge\Kernel.tmp"
            Case Is = "Financier Personal Edition"
                uFile.File_full_name = Development_path & "\Financier\Financier\Financier\Kernel.vb"
                Tmp_file_full_name = Development_path & "\Financier\Financier\Financier\Kernel.tmp"
            Case Is = "GalnoTor Systems Server"
                uFile.File_full_name = Development_path & "\LIS server\LIS server\LIS server\Kernel.vb"
                Tmp_file_full_name = Development_path & "\LIS server\LIS server\LIS server\Kernel.tmp"
            Case Is = "Seer"
                uFile.File_full_name = Development_path & "\Seer\Windows application\Seer\Seer\Kernel.vb"
                Tmp_file_full_name = Development_path & "\Seer\Windows application\Seer\Seer\Kernel.tmp"
            Case Is = "Financier Commercial Edition"
                uFile.File_full_name = Development_path & "\Financier Commercial Edition\Financier Commercial Edition\Financier Commercial Edition\Kernel.vb"
                Tmp_file_full_name = Development_path & "\Financier Commercial Edition\Financier Commercial Edition\Financier Commercial Edition\Kernel.tmp"
            Case Else
                Stop
                uLocals.Status = "Failed"
        End Select

        ' True rewrites the source; False only deletes a .tmp file left over from an earlier run.
        If tUpgrade = True Then
            If uFile.File_full_name <> "" And Tmp_file_full_name <> "" Then

                ' Cleared again once both handles are closed.
                uFile.Open_file = uFile.File_full_name                  'Sets the file property used by Log_line and Log_keep
                ' File numbers 1 and 2 are fixed, and the error handler closes both by the same
                ' numbers.
                FileOpen(1, uFile.File_full_name, OpenMode.Input)
                FileOpen(2, Tmp_file_full_name, OpenMode.Output)

                ' First pass copies every line up to, but not including, the first line containing
                ' ".App_revision_date = ", or every line if none does. LineInput runs before the
                ' EOF test, so an empty source raises a runtime error handled at
                ' Exception_handler.
                Do
                    uFile.Text_read_line = LineInput(1)

                    If InStr(uFile.Text_read_line, ".App_revision_date = ") = 0 Then
                        PrintLine(2, uFile.Text_read_line)
                    End If
                Loop Until InStr(uFile.Text_read_line, ".App_revision_date = ") > 0 Or EOF(1) = True

                ' Keeps the text up to and including the first "#", then appends the date and a
                ' closing "#" with the trailing comment. In the format string "/" is the culture's
                ' date separator, so a culture using dots gives 03.14 for 14 March; Replace turns
                ' this back into 03/14. Print is used with vbCrLf, so the line ends once.
                uLocals.Msg = Left(uFile.Text_read_line, InStr(uFile.Text_read_line, "#")) & Replace(Format(uApp.App_revision_date, "MM/dd/yyyy"), ".", "/") & "# ' M/d/y." & vbCrLf

                ' Written only when the loop stopped on the marker line; that line itself was
                ' never copied, so it is replaced rather than duplicated.
                If InStr(uFile.Text_read_line, ".App_revision_date = ") > 0 Then Print(2, uLocals.Msg)

                ' Second pass copies the remainder unchanged; when no marker was found EOF is
                ' already true and nothing more is read.
                Do Until EOF(1) = True
                    uFile.Text_read_line = LineInput(1)
                    PrintLine(2, uFile.Text_read_line)
                Loop

                ' Both handles must close before FileCopy so the .tmp content is flushed and the
                ' source is not held open.
                FileClose(1, 2)

                uFile.Open_file = ""

                ' The .tmp file is deleted only after the copy over the source has succeeded.
                FileCopy(Tmp_file_full_name, uFile.File_full_name)

                Kill(Tmp_file_full_name)
            End If
        Else
            ' Dir returns a non-empty name only when the file exists, so Kill is attempted only on
            ' an existing file.
            If Tmp_file_full_name <> "" Then
                If Dir(Tmp_file_full_name) <> "" Then
                    Kill(Tmp_file_full_name)
                End If
            End If
        End If

        ' Normal flow falls straight into Exception_handler with Err.Number 0, so the code below
        ' is also the shared exit.
        If uLocals.Status <> "Failed" Then uLocals.Success = udtBoolean_extended.True_

Exception_handler:

        uLocals.Error_number = Err.Number
        uLocals.Error_description = Err.Description
        uLocals.Error_source = Err.Source

        ' A real error counts against both the local and the global counter; Infinite_loop is
        ' called once either reaches udtError.Infinite_loop_limit.
        If Err.Number <> 0 Then
            uLocals.Error_count += 1
            uLocals.Success = udtBoolean_extended.False_
            uError.Count += 1

            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)

            If uApp.Terminating = 0 Then
                Select Case uLocals.Error_number
                    ' For these error numbers Error_handler_for_text_file may set Action to
                    ' "Resume"; Action is then cleared and Resume re-executes the failing
                    ' statement. Otherwise execution goes on to close the files.
                    Case Is = 53, 55, 75, 76
                        Error_handler_for_text_file(uLocals)
                        If uLocals.Action = "Resume" Then
                            uLocals.Action = ""
                            Resume
                        End If
                    Case Else
                        Stop
                        Error_display(uLocals)
                End Select
            End If
            ' Releases handles 1 and 2 if the failure happened during the rewrite.
            FileClose(1, 2)
        End If

        ' Status becomes Completion unless Failed or Cancelled was set, and that value is what
        ' gets logged.
        If uLocals.Status <> "Cancelled" And uLocals.Status <> "Failed" Then
            uLocals.Status = "Completion"
        End If

        Log_write(uLocals, 0, False)

        uFile.File_full_name = ""

        ' Cleared only when it names this routine, so a marker set by another routine stays.
        If uOp.Called_from = uLocals.Subr Then uOp.Called_from = ""

        My.Forms.frmMain.Statuslabel1_set("", False)

        ' The outcome reaches the caller only through the shared uOp.Success.
        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    ''' <summary>
    ''' tApp_revision_last is the stored revision date; tUpgraded is ByRef and set True by any step
    ''' that changed data; tDb.Upgrade_table selects diagnostics ("All" or one table). The overall
    ''' result is left in uOp.Success.
    ''' </summary>
    Public Sub App_revision_upgrade(ByRef tApp_revision_last As Date, tDb As udtDatabase_oledb, ByRef tUpgraded As Boolean)
        '***********************************************************************************************************************************
        'Subroutine:    App_revision_upgrade
        '               Compares the passed app_revision date against the database app_revision date, and if a change to the database or
        '               backend data are require makes them
        'Called by:     Sub_main
        'Calls:         Debugger.Break
        'Revision history:
        '   Date        Modification
        '   2014-08-02  Created
        '***********************************************************************************************************************************
        Dim uLocals As New udtLocals

        uLocals.Subr = "App_revision upgrade"
        uLocals.Error_count = 0

        uLocals.Status = "Initiation"
        Log_write(uLocals, 0, False)

        ' Reserves seven progress steps; the remainder is recomputed near the end as total minus
        ' current step.
        uApp.Progressbar_steps_total += 7
        My.Forms.frmMain.Statuslabel1_set("", False)

        uLocals.Status = ""
        uLocals.Action = "Check versions"

        ' Runs Environment_dump with emailing requested until uApp.Environment_dump_emailed is
        ' True. uOp.Called_from names this routine during the call; afterwards uOp.Subr is
        ' restored and uOp.Success reset, because this call's result is not checked.
        If uApp.Environment_dump_emailed = False Then
            uOp.Called_from = uLocals.Subr
            Dim boEmail_dump As Boolean = True
            Environment_dump(boEmail_dump)
            uOp.Subr = uLocals.Subr
            uOp.Success = False
        End If

        Select Case uApp.App_build_number
            Case Is > 1
        End Select

        ' Data fixes run only for an older stored revision. Each has its own cutoff and they run
        ' oldest first, so a database several revisions behind gets every later fix in order: a
        ' stored date between the second and third cutoffs runs only the Log.Status, date and time
        ' fixes.
        If tApp_revision_last < uApp.App_revision_date Then

            uLocals.Action = "Upgrade data"

            ' This cutoff is inclusive, unlike the later ones. Only a remembered tab of "tabMain"
            ' is replaced by tabHome's name; other values stay.
            If tApp_revision_last <= #1/3/2012# Then
                uLocals.Action = "Set uUser.Tab_last = frmMain.tabHome.Name"
                If uUser.Tab_last = "tabMain" Then
                    uUser.Tab_last = My.Forms.frmMain.tabHome.Name
                    tUpgraded = True
                End If
            End If

            'termDt - Data fix currency_sign to currency_symbol
            If tApp_revision_last < #10/14/2018# Then
                uLocals.Action = "Call Data fix currency_sign to currency_symbol"
                Data_fix_currency_sign_to_currency_symbol(tUpgraded)
                uOp.Subr = uLocals.Subr

                ' Post-call check used after each step: an empty uOp.Event_, a False uOp.Success,
                ' a nonzero uError.Number or a termination in progress counts as failure and jumps
                ' to Ender, skipping all later steps. On success uOp.Success is reset so the next
                ' step's check cannot inherit a True.
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Ender
                Else
                    uOp.Success = False
                End If

                ' An open dialogue jumps to Ender_dialogue, skipping the remaining steps, the
                ' failure block and the final log entry.
                If uDialogue.Active = True Then GoTo Ender_dialogue
            End If

            'termDT Data fix Currency to Currency_
            If tApp_revision_last < #10/15/2019# Then
                uLocals.Action = "Call Data fix Currency to Currency_"
                Data_fix_currency_to_currency_(tUpgraded)

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Ender
                Else
                    uOp.Success = False
                End If

                If uDialogue.Active = True Then GoTo Ender_dialogue
            End If

            'termDT Data fix Log.Status
            If tApp_revision_last < #1/14/2021# Then
                uLocals.Action = "Call Data fix Log.Status"
                Data_fix_status(tUpgraded)

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Ender
                Else
                    uOp.Success = False
                End If

                If uDialogue.Active = True Then GoTo Ender_dialogue
            End If

            'termDT Data fix date to date_ or date_only
            If tApp_revision_last < #3/2/2021# Then
                uLocals.Action = "Call Data fix date to date_"
                Data_fix_date_to_date_(tUpgraded)

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Ender
                Else
                    uOp.Success = False
                End If

                If uDialogue.Active = True Then GoTo Ender_dialogue

                uLocals.Action = "Call Data fix time to time_"
                Data_fix_time_to_time_(tUpgraded)

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Ender
                Else
                    uOp.Success = False
                End If

                If uDialogue.Active = True Then GoTo Ender_dialogue
            End If
        End If

        'termDt upgrade_table Diagnostic_all_tables
        If tDb.Upgrade_table = "All" Then
            uLocals.Action = "Call Diagnostic all tables"
            Diagnostic_all_tables("")
            uOp.Subr = uLocals.Subr

            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                uLocals.Error_count += 1
                ' Unlike the data-fix failures, these also set Status "Failed", which
                ' Ender_dialogue keeps.
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
                GoTo Ender
            Else
                uOp.Success = False
                uApp.Memory_check_completed_date = Date.Today
                uUser.Preferences_changed = True
            End If

        ElseIf tDb.Upgrade_table <> "" Then
            Stop

            uLocals.Action = "Call Database diagnostic level 05"
            Database_diagnostic_level_05(tDb)
            uOp.Subr = uLocals.Subr

            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
                GoTo Ender
            Else
                tUpgraded = True
                uOp.Success = False
            End If
        End If

        uLocals.Action = "Call App_revision upgrade local"
        ' Always runs, even when no data fix was due; tUpgraded is passed ByRef, so any change it
        ' reports is seen here.
        App_revision_upgrade_local(tApp_revision_last, tDb, tUpgraded)
        uOp.Subr = uLocals.Subr

        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            GoTo Ender
        Else
            uOp.Success = False
        End If

        ' Success requires the event name still set, no local or global error and no termination.
        If uOp.Event_ <> "" And uLocals.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then uLocals.Success = udtBoolean_extended.True_

        ' Logs one action line with the build number and revision whenever any step changed
        ' something.
        If tUpgraded = True Then
            uApp.Upgraded = True
            uLocals.Action = "Updated to build " & uApp.App_build_number & ", revision " & uApp.App_revision_date & "."
            Log_write(uLocals, 0, False)
            uOp.Subr = uLocals.Subr
        End If

        'Rewrite the preferences record
        If uUser.Preferences_changed = True And tDb.Upgrade_table = "" Then
            uLocals.Action = "Call Preferences write"
            If uApp.Preferences_loaded = True Then
                Preferences_write()
            Else
                uUser.Preferences_changed = True
                Preferences_write_one("App_build", uApp.App_build_number)
                uUser.Preferences_changed = True
                Preferences_write_one("App_revision", uApp.App_revision_date)
            End If
            uOp.Subr = uLocals.Subr
        End If
' Reached by the failure jumps and by normal flow; the combined test marks failure for any
' condition still standing and counts it globally.
Ender:
        If uLocals.Error_count <> 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" _
            Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)
        End If
' While a dialogue is active, status, success and logging are left alone; only the progress
' remainder and uOp.Success are updated.
Ender_dialogue:
        If uDialogue.Active = False Then
            If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
                uLocals.Success = udtBoolean_extended.False_
            Else
                uLocals.Status = "Completion"
            End If

            If uOp.Event_ <> "" And uLocals.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then uLocals.Success = udtBoolean_extended.True_

            Log_write(uLocals, 0, False)
            uOp.Subr = uLocals.Subr
        End If

        uApp.Progressbar_steps_difference = uApp.Progressbar_steps_total - uApp.Progressbar_step

        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    ''' <summary>
    ''' Runs its logging, progress and error-handling sequence around Database_instantiate; Stop
    ''' halts in the debugger on entry.
    ''' </summary>
    Public Sub Sub_new()
        '***********************************************************************************************************************************
        'Subroutine:    Sub_new
        '               New sub-routine
        'Calls:         Log_write
        '               Database_instantiate
        '               Error_display
        '               Database_error_handler
        'Revision history:
        '   Date        Modification
        '   2005-12-11  Created
        '***********************************************************************************************************************************
        Dim uLocals As New udtLocals            'Structure containing local properties
        Stop

        Dim uDb As New udtDatabase_oledb        'Structure contains the properties pertaining to the database
        Dim uError_local As New udtError
        Dim uFile As New udtFile
        Dim uSearch As New udtSearch

        uLocals.Subr = "New sub-routine"
        ' The literal is replaced by the reflected method name, "Sub_new". Event_ is claimed only
        ' when empty and released at the end only if it still names this routine, so an outer
        ' operation's event survives.
        uLocals.Subr = Reflection.MethodBase.GetCurrentMethod.Name 'Gets the current subroutine name
        If uOp.Event_ = "" Then uOp.Event_ = uLocals.Subr
        uLocals.Status = "Initiation"
        ' Errors from here jump to Ender, which normal flow also reaches.
        On Error GoTo Ender

        Log_write(uLocals, 0, False)

        uLocals.Continue_ = True
        uApp.Progressbar_show = True 'Enables the default progressbar
        uApp.Progressbar_steps_total = 10
        uApp.Progressbar_step += 1
        My.Forms.frmMain.Statuslabel1_set("", False)

        uLocals.Status = ""
        uLocals.Action = "Main start"

        ' Copies the database setting from uMemory and instantiates it; an active dialogue skips
        ' straight to Ender_status.
        uDb.Database = uMemory.Database
        Database_instantiate(uDb)
        uOp.Subr = uLocals.Subr
        If uDialogue.Active = True Then GoTo Ender_status
        ' Continue_ was set True above, so a failure is recorded here but execution still proceeds
        ' past Exit_sub.
        If uOp.Event_ = "" Or uOp.Success = False Or uApp.Terminating > 0 Then
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            If uLocals.Continue_ = False Then GoTo Exit_sub
        Else
            uLocals.Success = udtBoolean_extended.True_
            uLocals.Steps_completed += 1
        End If

        ' Clears the shared result and success before the next action.
        uOp.Result = ""
        uOp.Success = False

        uLocals.Action = "Upgrade"
        Select Case uLocals.Action
            Case Is = "Upgrade"

        End Select

Exit_sub:
        ' And binds tighter than Or, so this holds when Continue_ is False together with any
        ' failure sign, or fewer steps completed than Steps_to_complete, or Event_ is empty.
        If uLocals.Continue_ = False And (uLocals.Error_count <> 0 Or uLocals.Status = "Cancelled" _
            Or uLocals.Status = "Failed" Or uLocals.Success = udtBoolean_extended.False_) _
            Or uLocals.Steps_completed < uLocals.Steps_to_complete Or uOp.Event_ = "" Then
            Stop
            uLocals.Success = udtBoolean_extended.False_
            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)
        End If

' Copies the Err values; they are zero when this label is reached by normal flow.
Ender:

        'Captures any VBA error
        uLocals.Error_number = Err.Number
        uLocals.Error_description = Err.Description
        uLocals.Error_source = Err.Source

        ' Also entered with no runtime error when a global error count, global error number or
        ' termination is pending.
        If Err.Number <> 0 Or uApp.Terminating > 0 Or uError.Count <> 0 Or uError.Number <> 0 Then
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_

            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uLocals)

            If uApp.Terminating = 0 Then
                Select Case uLocals.Error_number
                    ' Error number 0 means entry came from a global condition, so the local
                    ' increment is undone, Error_clear is called and control goes to Ender_status.
                    Case Is = 0
                        uLocals.Error_count -= 1
                        Error_clear(uLocals, False)
                        GoTo Ender_status
                        Resume 'Resumes at the beginning of the subroutine
                        Resume Next
                    Case Else
                        ' Without a recorded command string the error is only displayed.
                        ' Otherwise, if Database_error_handler leaves Action or Upgrade_table
                        ' non-empty, the connection is closed, Database_diagnostic_00 runs, and
                        ' Resume re-executes the failing statement.
                        If uDb.Cmd_str = "" Then
                            Stop
                            Error_display(uLocals)
                        Else
                            Database_error_handler(uLocals, uDb)

                            If uLocals.Action <> "" Or uDb.Upgrade_table <> "" Then
                                If uDb.Conn.State = ConnectionState.Open Then uDb.Conn.Close()
                                Database_diagnostic_00(uDb)

                                uLocals.Action = ""
                                uLocals.Msg = ""
                                Resume 'Resumes at the beginning of the subroutine
                            End If
                        End If
                End Select
            End If
        End If

Ender_status:
        ' Cancelled is folded into Failed, so afterwards Status is either Failed or Completion.
        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If

        ' An empty Action therefore can only take the text "Completion".
        If uLocals.Action = "" And uLocals.Status <> "Cancelled" And uLocals.Status <> "Failed" Then uLocals.Action = uLocals.Status

        ' The verdict is appended to the diagnostic text box as a failed or completed check.
        If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" _
            Or uLocals.Success = udtBoolean_extended.False_ _
            Or uLocals.Steps_completed < uLocals.Steps_to_complete Or uOp.Event_ = "" _
            Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            uLocals.Success = udtBoolean_extended.False_
            My.Forms.frmMain.txtDiagnostic_result_append(uLocals.Subr & " check failed.")
        Else
            uLocals.Success = udtBoolean_extended.True_
            My.Forms.frmMain.txtDiagnostic_result_append(uLocals.Subr & " check completion." & vbCrLf)
        End If

        Log_write(uLocals, 0, False)

        ' Status set here is not logged, since Log_write has already run, and it does not change
        ' the success decided above.
        If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            uLocals.Status = "Failed"
        End If
        uOp.Success = False

        'What remains of the Ender_partial
        uLocals.Action = "Ender partial"

        uOp.Subr = uLocals.Subr
        If uOp.Called_from = uLocals.Subr Then uOp.Called_from = ""

        My.Forms.frmMain.Statuslabel1_set("", False)

        uOp.Subr = ""
        My.Forms.frmMain.Statuslabel1_set("", False)

        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            ' A failure is also shown in the status bar under this routine's name.
            My.Forms.frmMain.Statuslabel1_failed(uLocals.Subr)
        End If

        If uOp.Event_ = uLocals.Subr Then uOp.Event_ = ""
    End Sub

End Module
