' Builds detailed error reports and reacts to file-access errors for the Kernel_common module.
' Error_write_mega merges the current Err state into the shared uError record and joins one long
' vbCr-separated text from the global records uApp, uMachine, uLIS, uMemory, uUser, uOp, uReg and
' uActive plus the caller's locals. It hands that text to Error_write_micron and, unless the
' failure concerns logging, to Log_write. Error_handler_for_text_file copies Err into the caller's
' locals, escalates through Infinite_loop once a count limit is reached, and picks a response by
' VB run-time error number. It signals a retry through the caller's Action field or raises
' uApp.Terminating, and both routines change module-wide state that persists between calls.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Diagnostics
Imports System.Globalization


Partial Module Kernel_common

#Region "Error functions"
    ''' <summary>
    ''' Reads the caller's locals only, never changing them, and builds the report in a fixed order.
    ''' The numbered labels let entries keep their place even when their value is blank. tTable is
    ''' compared with uTables.Log to decide whether the report may also go through Log_write.
    ''' </summary>
    Public Sub Error_write_mega(tLocals_external As udtLocals, Optional tMessage As String = "", Optional tTable As String = "")
        '--------------------------------------------------------------------------------------------------------------------------
        ' Description: Write out a report
        '
        ' Parameters: [in] tLocals_external Locals of the calling routine
        '             [in] tMessage Extra message to add to the report
        '             [in] tTable Table being written when the error occurred
        ' Returns:
        '--------------------------------------------------------------------------------------------------------------------------
        Dim tErrorMsg As String
        Dim tLocals As New udtLocals

        tErrorMsg = ""
        ' This local Subr names the report routine itself and is what Log_write receives at the
        ' end, while the caller's Subr is reported separately.
        tLocals.Subr = "Error write mega"

        ' Fills in the motherboard id, date format and country only when they are still empty, so
        ' a report raised early in start-up still carries them. Values that are already set are
        ' left untouched.
        If uMachine.Motherboard_id = "" Then Call uMachine.Motherboard_id_determine()
        If uMachine.Date_format = "" Then Call Culture_detect(False)
        If uActive.Country = "" Then Call Country_detect(RegionInfo.CurrentRegion.DisplayName, True)

        ' Each uError field is taken from Err only when uError has no value yet, so details stored
        ' by an earlier handler win over the current Err state. For example, a stored Number of 53
        ' is kept even if Err now holds 75.
        If uError.Description = "" And Err().Description <> "" Then
            uError.Description = Err().Description
        End If
        If uError.Number = 0 And Err().Number <> 0 Then
            uError.Number = Err().Number
        End If
        If uError.Source = "" And Err().Source <> "" Then
            uError.Source = Err().Source
        End If

        ' The heading and the first block are plain labelled lines, and each value is closed with
        ' a period.
        tErrorMsg = tErrorMsg & "Error status detailed report for " & uApp.App_name & "." & vbCr
        tErrorMsg = tErrorMsg & "Date: " & Format$(Today, "yyyy.MM.dd ddd") & ", "
        tErrorMsg = tErrorMsg & "time: " & TimeString & "."
        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "Computer name: " & uMachine.Name & "." & vbCr
        tErrorMsg = tErrorMsg & "User name: " & Environment.UserName & "." & vbCr
        tErrorMsg = tErrorMsg & "Sub-routine: " & tLocals_external.Subr & "." & vbCr
        tErrorMsg = tErrorMsg & "User corporation: " & uActive.Corporation_name & "." & vbCr
        tErrorMsg = tErrorMsg & "User branch: " & uActive.Branch_name & "." & vbCr
        tErrorMsg = tErrorMsg & "Action: " & tLocals_external.Action & "." & vbCr

        tErrorMsg = tErrorMsg & "Error source: " & uError.Source & "." & vbCr
        tErrorMsg = tErrorMsg & "Error description: " & uError.Description
        ' Adds the closing period only when the description lacks one, so "Disk full." does not
        ' become "Disk full..". An empty description gets a single period.
        If Right$(uError.Description, 1) <> "." Then tErrorMsg = tErrorMsg & "."
        tErrorMsg = tErrorMsg & vbCr
        ' Str puts a leading space before non-negative numbers, so 53 prints as "Error number:
        ' 53." despite no space after the colon.
        tErrorMsg = tErrorMsg & "Error number:" & Str(uError.Number) & "." & vbCr

        tErrorMsg = tErrorMsg & "1a: " & vbCr
        tErrorMsg = tErrorMsg & "1b: " & uError.Count & vbCr

        tErrorMsg = tErrorMsg & "1c: " & uError.Extra & vbCr

        ' A message starting with "An error occured" is not appended here. Instead an attached
        ' debugger is stopped and uApp.Terminating is raised by one. The 1d entry below records
        ' the message either way.
        If uError.Message <> "" Then
            If Left(uError.Message, 16) = "An error occured" Then
                Debugger.Break()
                uApp.Terminating += 1S
            Else
                tErrorMsg = tErrorMsg & vbCr & "Error message: " & uError.Message & "." & vbCr
            End If
        End If
        tErrorMsg = tErrorMsg & "1d: " & uError.Message & vbCr

        tErrorMsg = tErrorMsg & "1e: " & vbCr

        tErrorMsg = tErrorMsg & "1f: " & uError.Speech_error_reported & vbCr
        tErrorMsg = tErrorMsg & "1g: " & vbCr
        tErrorMsg = tErrorMsg & "1h: " & 20 & vbCr
        tErrorMsg = tErrorMsg & "1i: " & uError.Last_error_sub & vbCr
        tErrorMsg = tErrorMsg & "1j: " & uError.Reported & vbCr

        ' tMessage is passed by value, so appending the period changes only this routine's copy,
        ' not the caller's string.
        If tMessage <> "" Then
            If Right$(tMessage, 1) <> "." Then
                tMessage = tMessage & "."
            End If
            tErrorMsg = tErrorMsg & "Extra message: " & tMessage & vbCr
        End If
        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "2a: " & uLIS.Config_loc & vbCr
        tErrorMsg = tErrorMsg & "2b: GalnoTor Systems" & vbCr
        tErrorMsg = tErrorMsg & "2c: " & uLIS.Dev & vbCr
        tErrorMsg = tErrorMsg & "2d: " & uLIS.Prog_file_path & vbCr
        tErrorMsg = tErrorMsg & "2e: " & uLIS.Profile_path & vbCr
        tErrorMsg = tErrorMsg & "2f: " & vbCr
        tErrorMsg = tErrorMsg & "2g: " & vbCr
        tErrorMsg = tErrorMsg & "2h: " & uLIS.Resources_path & vbCr
        tErrorMsg = tErrorMsg & vbCr

        tErrorMsg = tErrorMsg & "3a: " & uMachine.Name & vbCr
        tErrorMsg = tErrorMsg & "3b: " & uMachine.Environment_known & vbCr
        tErrorMsg = tErrorMsg & "3c: " & uMachine.Os_major & vbCr
        tErrorMsg = tErrorMsg & "3d: " & uMachine.Os_minor & vbCr
        tErrorMsg = tErrorMsg & "3e: " & uMachine.Os_name & vbCr
        tErrorMsg = tErrorMsg & "3f: " & uMachine.Development_machine_name & vbCr
        tErrorMsg = tErrorMsg & "3g: " & uMachine.Environment_dump & vbCr
        tErrorMsg = tErrorMsg & "3h: " & uMachine.Development_machine & vbCr
        tErrorMsg = tErrorMsg & "3i: " & uMachine.Motherboard_id & vbCr
        tErrorMsg = tErrorMsg & "3j: " & uMachine.Testing_machine & vbCr
        tErrorMsg = tErrorMsg & "3k: " & uMachine.Date_format & vbCr
        ' The culture entries are read live from CultureInfo.CurrentCulture at report time rather
        ' than from values stored by Culture_detect. Era index 0 means the current era of the
        ' culture's calendar.
        tErrorMsg = tErrorMsg & "3.1a, Date separator: " & CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator & vbCr
        tErrorMsg = tErrorMsg & "3.1b, Full date time pattern: " & CultureInfo.CurrentCulture.DateTimeFormat.FullDateTimePattern & vbCr
        tErrorMsg = tErrorMsg & "3.1c, Abbreviated era name: " & CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedEraName(0) & vbCr
        tErrorMsg = tErrorMsg & "3.1d, Era name: " & CultureInfo.CurrentCulture.DateTimeFormat.GetEraName(0) & vbCr
        tErrorMsg = tErrorMsg & "3.1e, Long date pattern: " & CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern & vbCr
        tErrorMsg = tErrorMsg & "3.1f, Native calendar name: " & CultureInfo.CurrentCulture.DateTimeFormat.NativeCalendarName & vbCr
        tErrorMsg = tErrorMsg & "3.1g, Time separator: " & CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator & vbCr
        tErrorMsg = tErrorMsg & "3.1h, Short date pattern: " & CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & vbCr

        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "4a: " & uApp.App_name & "." & vbCr
        tErrorMsg = tErrorMsg & "4b: " & uApp.Internal_name & "." & vbCr
        tErrorMsg = tErrorMsg & "4c: " & uApp.Short_name & "." & vbCr
        tErrorMsg = tErrorMsg & "4d: " & uApp.App_build_number & "." & vbCr
        tErrorMsg = tErrorMsg & "4e: " & uApp.App_revision_date & "." & vbCr
        tErrorMsg = tErrorMsg & "4f: " & uApp.Appdata_path & "." & vbCr
        tErrorMsg = tErrorMsg & "4g: " & vbCr
        tErrorMsg = tErrorMsg & "4h: " & uApp.Default_left & vbCr
        tErrorMsg = tErrorMsg & "4i: " & uApp.Default_top & vbCr
        tErrorMsg = tErrorMsg & "4j: " & vbCr
        tErrorMsg = tErrorMsg & "4k: " & uApp.First_run_in_progress & vbCr
        tErrorMsg = tErrorMsg & "4l: " & vbCr
        tErrorMsg = tErrorMsg & "4m: " & uApp.Environment_dump_emailed & vbCr
        tErrorMsg = tErrorMsg & "4n: " & uApp.Error_log_loc & vbCr
        tErrorMsg = tErrorMsg & "4o: " & vbCr
        tErrorMsg = tErrorMsg & "4p: " & uApp.Log_loc & vbCr
        tErrorMsg = tErrorMsg & "4q: " & vbCr
        tErrorMsg = tErrorMsg & "4r: " & uApp.Prog_file_path & vbCr
        tErrorMsg = tErrorMsg & "4s: " & uApp.Me_ & vbCr
        tErrorMsg = tErrorMsg & "4t: " & uApp.Initialising & vbCr
        tErrorMsg = tErrorMsg & "4u: " & uApp.End_game & vbCr
        tErrorMsg = tErrorMsg & "4v: " & uApp.Terminating & vbCr

        tErrorMsg = tErrorMsg & "4w: " & uApp.Debug & vbCr
        tErrorMsg = tErrorMsg & "4x: " & vbCr
        tErrorMsg = tErrorMsg & "4y: " & vbCr
        tErrorMsg = tErrorMsg & "4z: " & uApp.Run_count.Count & vbCr
        tErrorMsg = tErrorMsg & "4aa: " & uApp.Environment_dump_completed_date & vbCr
        tErrorMsg = tErrorMsg & "4ab: " & uApp.First_run_completed_date & vbCr
        tErrorMsg = tErrorMsg & "4ac: " & uApp.First_run_in_progress & vbCr
        tErrorMsg = tErrorMsg & "4ad: " & uApp.Memory_check_completed_date & vbCr
        tErrorMsg = tErrorMsg & "4ae: " & uApp.Startup_sequence & vbCr
        tErrorMsg = tErrorMsg & "4af: " & uApp.Shutdown & vbCr
        tErrorMsg = tErrorMsg & "4ag: " & uApp.Sql_last_loc & vbCr
        tErrorMsg = tErrorMsg & "4ah: " & uApp.Preferences_loaded & vbCr

        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "5a: " & vbCr
        tErrorMsg = tErrorMsg & "5b: " & vbCr
        tErrorMsg = tErrorMsg & "5c: " & vbCr
        tErrorMsg = tErrorMsg & "5d: " & vbCr
        tErrorMsg = tErrorMsg & "5e: " & vbCr
        tErrorMsg = tErrorMsg & "5f: " & vbCr
        tErrorMsg = tErrorMsg & "5g: " & vbCr
        tErrorMsg = tErrorMsg & "5h: " & uMemory.Database & vbCr
        tErrorMsg = tErrorMsg & "5i: " & uMemory.Table_name & vbCr
        ' The connection string itself is never written. The entry is masked with asterisks when
        ' it contains "Password" and left empty otherwise, so nothing from Conn_str reaches the
        ' report.
        If InStr(uMemory.Conn_str, "Password") = 0 Then
            tErrorMsg = tErrorMsg & "5j:" & vbCr
        Else
            tErrorMsg = tErrorMsg & "5j: " & "********" & vbCr
        End If
        tErrorMsg = tErrorMsg & "5k: " & uMemory.Cmd_str & vbCr
        tErrorMsg = tErrorMsg & "5l: " & vbCr
        tErrorMsg = tErrorMsg & "5m: " & vbCr
        tErrorMsg = tErrorMsg & "5n: " & vbCr
        tErrorMsg = tErrorMsg & "5o: " & uMemory.Rows_affected & vbCr
        tErrorMsg = tErrorMsg & "5p: " & uMemory.Upgrade_table & vbCr
        tErrorMsg = tErrorMsg & "5q: " & uMemory.Changed & vbCr
        tErrorMsg = tErrorMsg & "5r: " & uMemory.Indent & vbCr
        tErrorMsg = tErrorMsg & "5s: " & uMemory.Success & vbCr
        tErrorMsg = tErrorMsg & "5t: " & vbCr
        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "6a: " & vbCr
        tErrorMsg = tErrorMsg & "6b: " & vbCr
        tErrorMsg = tErrorMsg & "6c: " & vbCr
        tErrorMsg = tErrorMsg & "6d: " & vbCr
        tErrorMsg = tErrorMsg & "6e: " & vbCr
        tErrorMsg = tErrorMsg & "6f: " & vbCr
        tErrorMsg = tErrorMsg & "6g: " & vbCr
        tErrorMsg = tErrorMsg & "6h: " & vbCr
        tErrorMsg = tErrorMsg & "6i: " & vbCr
        tErrorMsg = tErrorMsg & "6j: " & vbCr
        tErrorMsg = tErrorMsg & "6k: " & vbCr
        tErrorMsg = tErrorMsg & "6l: " & uUser.Speech & vbCr
        tErrorMsg = tErrorMsg & "6m: " & vbCr
        tErrorMsg = tErrorMsg & "6n: " & uUser.Appdata_path & vbCr
        tErrorMsg = tErrorMsg & "6o: " & uUser.Cancel & vbCr
        tErrorMsg = tErrorMsg & "6p: " & uUser.My_dox & vbCr
        tErrorMsg = tErrorMsg & "6q: " & vbCr
        tErrorMsg = tErrorMsg & "6r: " & vbCr
        tErrorMsg = tErrorMsg & "6s: " & uUser.Preferences_changed & vbCr
        tErrorMsg = tErrorMsg & "6t: " & uUser.Profile_path & vbCr
        tErrorMsg = tErrorMsg & "6u: " & vbCr
        tErrorMsg = tErrorMsg & "6v: " & uUser.First_name & vbCr
        tErrorMsg = tErrorMsg & "6w: " & uUser.First_run_wizard & vbCr
        tErrorMsg = tErrorMsg & "6x: " & uUser.First_run_wizard_max & vbCr
        tErrorMsg = tErrorMsg & "6y: " & uUser.First_run_wizard_step & vbCr
        tErrorMsg = tErrorMsg & "6z: " & uUser.First_run_wizard_loading & vbCr
        tErrorMsg = tErrorMsg & "6aa: " & uUser.Main_top & vbCr
        tErrorMsg = tErrorMsg & "6ab: " & uUser.Main_left & vbCr
        tErrorMsg = tErrorMsg & "6ac: " & uUser.Main_width & vbCr
        tErrorMsg = tErrorMsg & "6ad: " & uUser.Main_height & vbCr
        tErrorMsg = tErrorMsg & "6ae: " & uUser.Min_sys_tray & vbCr
        tErrorMsg = tErrorMsg & "6af: " & vbCr
        tErrorMsg = tErrorMsg & "6ag: " & uUser.Start_maximised & vbCr
        tErrorMsg = tErrorMsg & "6ah: " & uUser.Tab_last & vbCr
        tErrorMsg = tErrorMsg & "6ai: " & uUser.First_run_wizard_completed & vbCr
        tErrorMsg = tErrorMsg & vbCr
        ' The 7 block records the global operation state, and the 7ac to 7ap entries then dump
        ' every field of the caller's locals. This includes the error number, source, description
        ' and count copied in by Error_handler_for_text_file.
        tErrorMsg = tErrorMsg & "7a: " & uOp.Subr & vbCr
        tErrorMsg = tErrorMsg & "7b: " & vbCr
        tErrorMsg = tErrorMsg & "7c: " & uOp.Called_from & vbCr
        tErrorMsg = tErrorMsg & "7d: " & vbCr
        tErrorMsg = tErrorMsg & "7e: " & vbCr
        tErrorMsg = tErrorMsg & "7f: " & vbCr
        tErrorMsg = tErrorMsg & "7g: " & vbCr
        tErrorMsg = tErrorMsg & "7h: " & vbCr
        tErrorMsg = tErrorMsg & "7i: " & uOp.Result & vbCr
        tErrorMsg = tErrorMsg & "7j: " & Get_system_metrics_fn(0) & vbCr
        tErrorMsg = tErrorMsg & "7k: " & Get_system_metrics_fn(1) & vbCr
        tErrorMsg = tErrorMsg & "7l: " & uOp.Success & vbCr
        tErrorMsg = tErrorMsg & "7m: " & Year(Now) & vbCr
        tErrorMsg = tErrorMsg & "7n: " & vbCr
        tErrorMsg = tErrorMsg & "7o: " & vbCr
        tErrorMsg = tErrorMsg & "7p: " & uOp.Event_ & vbCr
        tErrorMsg = tErrorMsg & "7q: " & vbCr
        tErrorMsg = tErrorMsg & "7r: " & uOp.Administer & vbCr
        tErrorMsg = tErrorMsg & "7s: " & vbCr
        tErrorMsg = tErrorMsg & "7t: " & uOp.Diagnostics.All_tables_done & vbCr
        tErrorMsg = tErrorMsg & "7u: " & uOp.Diagnostics.All_tables_in_progress & vbCr
        tErrorMsg = tErrorMsg & "7v: " & uOp.Diagnostics.In_progress & vbCr
        tErrorMsg = tErrorMsg & "7w: " & uOp.Form_initialising & vbCr
        tErrorMsg = tErrorMsg & "7x: " & uOp.Form_updating & vbCr
        tErrorMsg = tErrorMsg & "7y: " & uOp.Form_refreshing & vbCr
        tErrorMsg = tErrorMsg & "7z: " & uOp.Form_loaded & vbCr
        tErrorMsg = tErrorMsg & "7aa: " & vbCr
        tErrorMsg = tErrorMsg & "7ab: " & vbCr
        tLocals.Action = "tLocals_external:"
        tErrorMsg = tErrorMsg & "7ac: " & tLocals_external.Subr & vbCr
        tErrorMsg = tErrorMsg & "7ad: " & tLocals_external.Action & vbCr
        tErrorMsg = tErrorMsg & "7ae: " & tLocals_external.Changed & vbCr
        tErrorMsg = tErrorMsg & "7af: " & tLocals_external.Status & vbCr
        tErrorMsg = tErrorMsg & "7ag: " & tLocals_external.Success & vbCr
        tErrorMsg = tErrorMsg & "7ah: " & tLocals_external.Continue_ & vbCr
        tErrorMsg = tErrorMsg & "7ai: " & tLocals_external.Msg & vbCr
        tErrorMsg = tErrorMsg & "7aj: " & tLocals_external.Response & vbCr
        tErrorMsg = tErrorMsg & "7ak: " & tLocals_external.Steps_completed & vbCr
        tErrorMsg = tErrorMsg & "7al: " & tLocals_external.Steps_to_complete & vbCr
        tErrorMsg = tErrorMsg & "7am: " & tLocals_external.Error_number & vbCr
        tErrorMsg = tErrorMsg & "7an: " & tLocals_external.Error_source & vbCr
        tErrorMsg = tErrorMsg & "7ao: " & tLocals_external.Error_description & vbCr
        tErrorMsg = tErrorMsg & "7ap: " & tLocals_external.Error_count & vbCr
        tErrorMsg = tErrorMsg & vbCr

        ' The registration and trial flags are reported as stored, next to the active country,
        ' currency and organisation values in the 11 block.
        tErrorMsg = tErrorMsg & "10a: " & uReg.Email_address & vbCr
        tErrorMsg = tErrorMsg & "10b: " & uReg.Trial_30_day & vbCr   'Is T3DT in effect for this computer
        tErrorMsg = tErrorMsg & "10c: " & uReg.Trial_30_day_from_date & vbCr   'Base date of T3DT
        tErrorMsg = tErrorMsg & "10d: " & uReg.Trial_30_day_20_days_notified & vbCr   'did the <,as at< 20 days into their 30-day trial, notify the user of their trial status
        tErrorMsg = tErrorMsg & "10e: " & uReg.Code & vbCr
        tErrorMsg = tErrorMsg & "10f: " & uReg.Code_sent & vbCr
        tErrorMsg = tErrorMsg & "10g: " & uReg.Registered & vbCr
        tErrorMsg = tErrorMsg & vbCr

        tErrorMsg = tErrorMsg & "11a: " & uActive.Country & vbCr
        tErrorMsg = tErrorMsg & "11b: " & uActive.Currency_tla & vbCr
        tErrorMsg = tErrorMsg & "11c: " & uActive.Currency_symbol & vbCr
        tErrorMsg = tErrorMsg & "11d: " & uActive.Currency_format & vbCr
        tErrorMsg = tErrorMsg & "11e: " & uActive.Corporation_name & vbCr
        tErrorMsg = tErrorMsg & "11f: " & uActive.Branch_name & vbCr
        tErrorMsg = tErrorMsg & vbCr
        tErrorMsg = tErrorMsg & "End of report."
        tErrorMsg = tErrorMsg & vbCr

        ' Error_write_micron receives the complete report as one string, which ends with "End of
        ' report." and a vbCr.
        Call Error_write_micron(tErrorMsg)

        ' Skips Log_write when the table being written is the log table or the caller is "Log
        ' write memory". This keeps a failure that arose while logging from calling the logger
        ' again. Otherwise the report routine's own locals are logged with Success set to True_.
        If tTable <> uTables.Log And uOp.Called_from <> ("Log write memory") Then
            tLocals.Success = udtBoolean_extended.True_
            Log_write(tLocals, 0, False)
        End If
        ' Called_from is cleared after every report, so the next report does not inherit the
        ' previous caller's name.
        uOp.Called_from = ""
    End Sub

    ''' <summary>
    ''' Reads the caller's error count but never increases it, so the retry limits below only take
    ''' effect if the caller advances Error_count or uError.Count between attempts. The caller
    ''' should check Action for "Retry" after this returns.
    ''' </summary>
    Public Sub Error_handler_for_text_file(ByRef tLocals_external As udtLocals)
        '--------------------------------------------------------------------------------------------------------------------------
        ' Description: Handles disk errors
        '
        ' Parameters: [in,out] tLocals_external Locals of the calling routine. Its
        '             error count is used to toggle through different responses
        '             if the same error occurs and the same error handler is
        '             called.
        ' Returns:
        '
        ' Notes:
        '--------------------------------------------------------------------------------------------------------------------------
        Dim tErrorNumber As Decimal
        Dim tLocals As New udtLocals

        ' Copies Err into the caller's locals when any of number, description or source differs
        ' from what is stored, or when uError.Count is still 0. After this step the stored number
        ' matches Err.Number, so the selection below works on the current error.
        If tLocals_external.Error_number <> Err().Number Or tLocals_external.Error_description <> Err().Description Or tLocals_external.Error_source <> Err().Source _
            Or uError.Count = 0 Then
            Stop
            tLocals_external.Error_number = CDec(Err().Number)
            tLocals_external.Error_description = Err().Description
            tLocals_external.Error_source = Err().Source
        End If

        ' Null marks this handler's own outcome as undecided, separate from the caller's Success
        ' value.
        tLocals.Success = udtBoolean_extended.Null

        If Err.Number <> 0 Then
            Stop
            ' Either counter reaching udtError.Infinite_loop_limit sends control to Infinite_loop
            ' first. The error-number handling below still follows afterwards.
            If tLocals_external.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Call Infinite_loop(tLocals)
            End If

            ' Once any routine has raised uApp.Terminating above 0, no per-error response is
            ' attempted.
            If uApp.Terminating = 0 Then
                tErrorNumber = tLocals_external.Error_number
                Select Case tErrorNumber
                    Case 0
                        Stop
                    Case 53 'File Not Found
                        Stop
                        tLocals.Msg = "File Not Found." & vbCr & vbCr & "Error number " & Str(Err.Number) & "."
                    ' FreeFile returns the next unused file number, so FreeFile() - 1 is the
                    ' number just below it. Closing it releases the handle that is presumably
                    ' blocking the file before a retry is offered.
                    Case 55 'File already open
                        FileClose(FreeFile() - 1)
                        ' Up to a count of 5 the caller is told to retry. From 6 on, termination
                        ' is requested instead, so a file that stays open cannot loop forever.
                        If tLocals_external.Error_count <= 5 Then
                            tLocals_external.Action = "Retry"
                        Else
                            uApp.Terminating += 1S
                        End If
                    ' Handled like error 55 at first. Once retries run out, the user is warned
                    ' that error logging is unavailable and uOp.Success is set to False.
                    Case 75 'Permission denied on file (usually the case if a file is still open)
                        FileClose(FreeFile() - 1)
                        If tLocals_external.Error_count <= 5 Then
                            tLocals_external.Action = "Retry"
                        Else
                            uApp.Terminating += 1S
                            uError.Message = "Error logging is un-available, due to a computer session error. Please restart this machine as soon as possible."
                            Call Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)
                            uOp.Success = False
                            ' After Err.Clear the values copied into this routine's locals are the
                            ' cleared ones, number 0 with empty description and source.
                            ' uError.Message is then emptied so the warning is not carried into a
                            ' later report.
                            Err.Clear()
                            tLocals.Error_number = CDec(Err.Number)
                            tLocals.Error_description = Err.Description
                            tLocals.Error_source = Err.Source
                            uError.Message = ""
                        End If
                    ' A missing path is answered by recreating the program's folders through
                    ' First_run_make_folders and then retrying. This case counts against
                    ' uError.Count rather than the caller's Error_count, and with a count of 6 or
                    ' more it raises termination instead.
                    Case 76 'Path not found
                        Err.Clear()
                        Call First_run_make_folders(False)
                        If uError.Count <= 5 Then
                            tLocals_external.Action = "Retry"
                        Else
                            uApp.Terminating += 1S
                        End If
                    ' Any other error number is passed to Error_display with this routine's own
                    ' locals, not the caller's.
                    Case Else
                        Stop
                        Call Error_display(tLocals)
                End Select
            End If
        End If
    End Sub
#End Region
End Module
