' Keeps a text activity log, writes a SQL text file and writes a development config XML, all
' through numbered file handles from FreeFile. Log_write checks and normalises the caller's Subr,
' Action, Status and Success, and takes a copy of the global uError. It then appends a
' once-per-session header and a one-line entry, optionally passes the record to Log_write_memory
' and Speak_it, and leaves the outcome in uOp.Success. Control passes downward through the labels
' Exception_exit, Error_handler, Resume_here and Restore_caller, both by fall-through and by GoTo.
' State is shared through the globals uOp, uApp and uError, and Procedure_initiate logs a
' routine's entry before setting uOp.Subr.
#Region "Options"
Option Explicit On
#End Region

#Region "Imports"
Imports System.Management
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Windows.Forms
#End Region

Partial Module Kernel_common

#Region "Logging"
    ''' <summary>
    ''' The caller's record is received ByVal, so the normalising below (added periods, Status
    ''' filled from Action) changes only what is written. tSpeech_level above Minimal adds speech,
    ''' and tText_only skips the in-memory log.
    ''' </summary>
    Public Sub Log_write(ByVal tLocals_external As udtLocals, Optional ByVal tSpeech_level As Integer = 0, Optional ByVal tText_only As Boolean = False)
        Dim tError_clone_last As udtError
        Dim tFile As udtFile = Nothing
        Dim tLocals As udtLocals = Nothing
        Dim tOp_clone_last As String = Nothing

        ' Get sub.
        tLocals.Subr = "Log write"
        tLocals.Status = "Initiation"

        ' Any runtime error from here on jumps to Error_handler, which counts it and may resume
        ' the failing statement.
        On Error GoTo Error_handler

#Region "Check for serious error state"
        tLocals.Action = "Check for serious error state"
        ' An empty event or termination past phase 1 marks this call failed. A pending
        ' uError.Number then goes to the error handler, and debug mode skips to Resume_here;
        ' otherwise logging still carries on.
        If uOp.Event_ = "" Or tLocals.Error_count > 0 Or uApp.Terminating > e_Termination_state.Terminating_phase_1 Then

            Stop
            tLocals.Error_count += 1
            tLocals.Status = "Failed"
            tLocals.Success = udtBoolean_extended.False_

            If uError.Number <> 0 Then GoTo Error_handler
            If uApp.Debug = True Then GoTo Resume_here

        End If

        If uError.Last_error_sub = tLocals.Subr Then
            ' The initial error is duly noted, so do not drop into an infinite recursion.
            ' e.g. if the log folder is inaccessible, then a message is logged,
            ' which calls this code again and throws the same error again.

            If uApp.Terminating = e_Termination_state.Continue Then uApp.Terminating = e_Termination_state.Terminating_phase_1
            ' Leaving through Resume_here writes nothing, and the raised Error_count makes the
            ' final outcome False.
            tLocals.Error_count += 1
            tLocals.Status = "Failed"
            tLocals.Success = udtBoolean_extended.False_

            GoTo Resume_here

        End If

        ' From termination phase 3 on, nothing is written. Otherwise uError is copied now, because
        ' the nested creation call below clears uError and this entry must still report the
        ' original error.
        If uApp.Terminating >= e_Termination_state.Terminating_phase_3 Then
            GoTo Resume_here
        Else
            tError_clone_last.Description = uError.Description
            tError_clone_last.Extra = uError.Extra
            tError_clone_last.Message = uError.Message
            tError_clone_last.Number = uError.Number
            tError_clone_last.Source = uError.Source
        End If
#End Region

#Region "Update uApp.Log_loc, in case the year turns over during a session"
        tLocals.Action = "Update uApp.Log_loc, in case the year turns over during a session"
        uApp.Initialise()

        If uApp.Log_loc = "" Then

            Stop : tLocals.Error_count += 1 : tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_

        Else
            tLocals.Status = ""

#Region "Check folder exists"
            tLocals.Action = "Check folder exists"
            ' Dir with vbDirectory returns "" when the app-data folder is missing. The folders are
            ' then made, unless first run is already in progress, and any failure afterwards
            ' abandons the write.
            If Dir(uApp.Appdata_path, vbDirectory) = "" Then
                If uApp.First_run_in_progress = False Then
                    tLocals.Action = "Create folders"
                    First_run_make_folders(tLocals.Continue_)
                    If uOp.Event_ = "" Or tLocals.Error_count > 0 Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > e_Termination_state.Terminating_phase_1 Then Stop : tLocals.Error_count += 1 : tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_ : GoTo Resume_here
                End If
            End If
#End Region

#Region "Control measures."
            tLocals.Action = "Check uOp.Subr"
            ' Every entry needs a caller Subr. An empty one is tolerated silently only when the
            ' call came from "Error write mega"; otherwise it is displayed and nothing is written.
            If tLocals_external.Subr = "" Then

                Stop : tLocals.Error_count += 1 : tLocals.Success = udtBoolean_extended.False_ : tLocals.Msg = "Log_write was called, however uOp.Subr is empty."
                If uOp.Called_from = "Error write mega" Then
                    ' OK.
                Else
                    Error_display(tLocals) : tLocals.Error_count += 1 : tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_ : GoTo Resume_here
                End If

            End If
#End Region

#Region "Control measures."
            tLocals.Action = "Condition data"
            ' An "Initiation" status always counts as successful. A True Success paired with
            ' Cancelled or Failed halts in the debugger but is still written.
            If tLocals_external.Status <> "" Then
                If tLocals_external.Status = "Initiation" Then tLocals_external.Success = udtBoolean_extended.True_
                If tLocals_external.Success = udtBoolean_extended.True_ And (tLocals_external.Status = "Cancelled" Or tLocals_external.Status = "Failed") Then Stop
            End If
#End Region

#Region "Control measures - Ensure correct terminology is used."
            tLocals.Action = "Check tLocals_external.Action"
            If tLocals_external.Action = "" Then
                If tLocals_external.Status = "Failed" Then Stop : tLocals.Error_count += 1 : tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_ : If uApp.Debug = True Then GoTo Resume_here
            Else
                ' Action may carry a status word. Any other action text passes untouched. A status
                ' word with an empty or matching Status is copied into Status. A mismatch, e.g.
                ' Action "Failed" with Status "", makes Status "Failed" and clears Action.
                If tLocals_external.Action <> "Initiation" And tLocals_external.Action <> "Cancelled" And tLocals_external.Action <> "Failed" And tLocals_external.Action <> "Completion" Then
                ElseIf tLocals_external.Action = "Initiation" And tLocals_external.Status = "" Then
                    tLocals_external.Status = tLocals_external.Action
                ElseIf tLocals_external.Action = "Cancelled" And tLocals_external.Status = "" Then
                    tLocals_external.Status = tLocals_external.Action
                ElseIf tLocals_external.Action = "Completion" And tLocals_external.Status = "" Then
                    tLocals_external.Status = tLocals_external.Action
                ElseIf tLocals_external.Action = "Initiation" And tLocals_external.Status = "Initiation" Then
                ElseIf tLocals_external.Action = "Cancelled" And tLocals_external.Status = "Cancelled" Then
                ElseIf tLocals_external.Action = "Completion" And tLocals_external.Status = "Completion" Then
                Else
                    Stop
                    tLocals_external.Status = tLocals_external.Action
                    tLocals_external.Action = ""
                    If uApp.Debug = True Then GoTo Resume_here
                End If
            End If
#End Region

#Region "Control measures."
            If tLocals_external.Status = "Initiation" Then tLocals_external.Success = udtBoolean_extended.True_
            ' Exactly one trailing period is ensured, e.g. "Open table" becomes "Open table." and
            ' "Open table." is unchanged.
            If tLocals_external.Action <> "" And Right(tLocals_external.Action, 1) <> "." Then
                tLocals_external.Action = tLocals_external.Action & "."
            End If
            tLocals.Action = "Check tLocals_external.Success"
            ' Any Success other than True halts in the debugger, with one named exception. In
            ' debug mode it skips the write and the outcome tests at Resume_here.
            If tLocals_external.Success <> udtBoolean_extended.True_ Then
                If tLocals_external.Subr = "Memory create" And tLocals_external.Action = "uMemory copy from progfiles." Then
                Else
                    Stop
                    If uApp.Debug = True Then GoTo Restore_caller
                End If
            End If

            tLocals.Action = "Check tLocals_external.Status"
            ' Status gets the same single trailing period as Action, so the entry reads like
            ' "Status: Completion. Action: Open table.".
            If tLocals_external.Status = "" Then
                If tLocals_external.Action = "Initiation" Or tLocals_external.Action = "Cancelled" Or tLocals_external.Action = "Failed" Or tLocals_external.Action = "Completion" Then
                    Stop
                    tLocals_external.Status = tLocals_external.Action
                    If uApp.Debug = True Then GoTo Restore_caller
                End If
            ElseIf Right(tLocals_external.Status, 1) <> "." Then
                tLocals_external.Status = tLocals_external.Status & "."
            End If
#End Region

            tLocals.Action = "Condition data, part 2"

            ' Error message should no longer be populated with a duplicate of the description.
            If tError_clone_last.Message = tError_clone_last.Description Then
                tError_clone_last.Message = Nothing
            End If

            ' Double quotes become single quotes and one period is ensured in each error field,
            ' e.g. File "a.txt" missing becomes File 'a.txt' missing.
            If tError_clone_last.Description <> "" Then
                tError_clone_last.Description = Replace(tError_clone_last.Description, """", "'")
                If Right(tError_clone_last.Description, 1) <> "." Then tError_clone_last.Description = tError_clone_last.Description & "."
            End If

            If tError_clone_last.Source <> "" Then
                tError_clone_last.Source = Replace(tError_clone_last.Source, """", "'")
                If Right(tError_clone_last.Source, 1) <> "." Then tError_clone_last.Source = tError_clone_last.Source & "."
            End If

            If tError_clone_last.Message <> "" Then
                tError_clone_last.Message = Replace(tError_clone_last.Message, """", "'")
                If Right(tError_clone_last.Message, 1) <> "." Then tError_clone_last.Message = tError_clone_last.Message & "."
            End If

            If tError_clone_last.Extra <> "" Then
                tError_clone_last.Extra = Replace(tError_clone_last.Extra, """", "'")
                If Right(tError_clone_last.Extra, 1) <> "." Then tError_clone_last.Extra = tError_clone_last.Extra & "."
            End If
#End Region

#Region "Version log First run Log Create."
            tLocals.Action = "Check for first run, or new year"
            ' Dir returns "" when the log file does not yet exist. A creation entry is then
            ' written by a nested Log_write with this routine's own locals. Setting Called_from to
            ' "Log write" stops that nested call from coming back here, and clearing uError keeps
            ' error fields out of it.
            If Dir(uApp.Log_loc, vbNormal) = "" Then

                ' If First run.
                If uOp.Called_from = "Log write" Then
                    ' We are already here.
                Else
                    uOp.Called_from = tLocals.Subr

                    tLocals.Action = uApp.App_name & " text Memory creation"
                    tLocals.Status = ""
                    tLocals.Success = udtBoolean_extended.True_
                    uError = Nothing
                    Log_write(tLocals, 0)
                End If

            End If
#End Region

            tLocals.Action = "Write log"

            ' Open_file is set while the handle may be open, so Resume_here can close it after an
            ' error.
            tFile.Free_file = FreeFile()
            tFile.Open_file = "Log"

            ' Currently implemented with text file.

            If uApp.First_log_completed = False Then

                FileOpen(tFile.Free_file, uApp.Log_loc, OpenMode.Append)
                Print(tFile.Free_file, Date.Today & " " & TimeString & ". ")
                Print(tFile.Free_file, "Computer: " & uMachine.Name & ". ")
                Print(tFile.Free_file, "Application: " & uApp.App_name & ". ")

                If uActive.Corporation_name <> "" Then
                    Print(tFile.Free_file, "Corporation: " & uActive.Corporation_name)
                    ' This avoids a doubled period when the corporation name already ends with
                    ' one.
                    If Right(uActive.Corporation_name, 1) = "." Then
                        Print(tFile.Free_file, " ")
                    Else
                        Print(tFile.Free_file, ". ")
                    End If
                End If

                If uActive.Branch_name <> "" Then Print(tFile.Free_file, "Branch: " & uActive.Branch_name & ". ")

                Print(tFile.Free_file, "Environment user name: " & Environment.UserName & ". ")
                Print(tFile.Free_file, "User-specified user name: " & uUser.First_name & ". ")

                Print(tFile.Free_file, "Session first log.")
                PrintLine(tFile.Free_file)

                FileClose(tFile.Free_file)
            End If

            ' Print adds no separators, so each field carries its own punctuation and PrintLine
            ' ends the entry. For example: "… Event: Save. Sub-routine: Memory create. Status:
            ' Completion. Success: True."
            FileOpen(tFile.Free_file, uApp.Log_loc, OpenMode.Append)

            Print(tFile.Free_file, Date.Today & " " & TimeString & ". ")
            Print(tFile.Free_file, "Event: " & uOp.Event_ & ". ")
            Print(tFile.Free_file, "Sub-routine: " & tLocals_external.Subr & ". ")
            If tLocals_external.Status <> "" Then Print(tFile.Free_file, "Status: " & tLocals_external.Status & " ")
            If tLocals_external.Action <> "" Then Print(tFile.Free_file, "Action: " & tLocals_external.Action & " ")
            If tError_clone_last.Message <> "" Then Print(tFile.Free_file, "Error message: " & tError_clone_last.Message & " ")
            ' Number is numeric, so comparing with Nothing means zero, and the number is printed
            ' only when it is nonzero.
            If tError_clone_last.Number <> Nothing Then Print(tFile.Free_file, "Error number: " & tError_clone_last.Number & ". ")
            If tError_clone_last.Description <> "" Then Print(tFile.Free_file, "Error description: " & tError_clone_last.Description & " ")
            If tError_clone_last.Source <> "" Then Print(tFile.Free_file, "Error source: " & tError_clone_last.Source & " ")
            If tError_clone_last.Extra <> "" Then Print(tFile.Free_file, "Extra: " & tError_clone_last.Extra & " ")

            ' The printed Success value comes from the caller's record, passed through
            ' uOp.Success.
            If tLocals_external.Success = udtBoolean_extended.True_ Then
                uOp.Success = True
            Else
                uOp.Success = False
            End If

            Print(tFile.Free_file, "Success: " & uOp.Success & ".")
            PrintLine(tFile.Free_file)

            FileClose(tFile.Free_file)

#Region "Optionally log the text-based log in memory."
            tFile.Open_file = ""

            tLocals.Action = "Check call Log_write_memory"
            ' The in-memory log is used only once startup has reached the database-prefix-table
            ' check, and never for text-only calls. If it fails, control jumps to Exception_exit,
            ' skipping speech and the Called_from restore. The reset after a good call stops its
            ' True from leaking on.
            If uApp.Startup_sequence >= e_Startup_sequence.MEMORY_check_database_prefix_table_exists And tText_only = False Then
                tLocals.Action = "Call Log_write_memory"

                Log_write_memory(tLocals_external)
                If uOp.Event_ = "" Or uOp.Success = False Or uApp.Terminating > e_Termination_state.Terminating_phase_1 Then Stop : tLocals.Error_count += 1 : tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_ : GoTo Exception_exit
                uOp.Success = False ' Reset.
            End If
#End Region

            tLocals.Action = "Check Speech"
            ' The spoken text is Subr followed by Status, or by Action when Status is empty, e.g.
            ' "Memory create Completion.".
            If tSpeech_level > e_Speech_level.Minimal Then

#Region "Speak."
                tLocals.Action = "Speak"
                If tLocals_external.Status = "" Then
                    Speak_it(tLocals.Subr, tLocals_external.Subr & " " & tLocals_external.Action, tSpeech_level)
                Else
                    Speak_it(tLocals.Subr, tLocals_external.Subr & " " & tLocals_external.Status, tSpeech_level)
                End If
#End Region

            End If

            uOp.Called_from = tOp_clone_last

        End If
        ' End of folder must exist check.

Exception_exit:

        ' This is also reached by plain fall-through. Errors are added to uError.Count, and
        ' Infinite_loop is called once either count reaches Infinite_loop_limit.
        If tLocals.Error_count <> 0 Then

            tLocals.Action = "Error process"

            Stop
            tLocals.Success = udtBoolean_extended.False_
            uError.Count += 1

            If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(tLocals)

        End If
        ' End of error process.

Error_handler:

        ' On fall-through Err.Number is 0, so only the copy happens and the block below is
        ' skipped.
        tLocals.Error_number = Err.Number
        tLocals.Error_description = Err.Description
        tLocals.Error_source = Err.Source

        If Err.Number <> 0 Then

            Stop
            tLocals.Error_count += 1
            tLocals.Status = "Failed"

            uError.Count += 1
            If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(tLocals)

            ' Termination state will be Continue until it is determined otherwise.
            If uApp.Terminating = e_Termination_state.Continue Then
                ' Errors are only handled while termination is Continue. Path errors 75 and 76 go
                ' to Error_handler_for_text_file; if it sets Action "Retry", the failing statement
                ' is run again through Resume. Every other route ends at Resume_here.
                Select Case tLocals.Error_number

                    Case 0
                        If uError.Description = "" Then
                            Resume
                        End If

                    Case 53, 55 ' Specified file not found, file already open.

                    Case 75, 76 ' Path/file access error. Path Not found.

                        Error_handler_for_text_file(tLocals)

                        Error_clear(tLocals, False) ' Note as Success.
                        If tLocals.Action = "Retry" Then
                            tLocals.Action = ""
                            Resume
                        End If ' Retry.

                    Case Else

                        Stop
                        Error_display(tLocals)

                End Select

                GoTo Resume_here
            End If
        End If
        ' End of error handler.

Resume_here:

        ' This closes a handle left open by an error, since Open_file is cleared only after a
        ' normal close.
        If tFile.Open_file <> "" Then FileClose(tFile.Free_file) : tFile.Open_file = ""

        ' State success or otherwise here.
        If tLocals.Error_count > 0 Or tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> Nothing Then
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Success = udtBoolean_extended.True_
            uApp.First_log_completed = True
        End If

' Debug jumps land here directly. uOp.Success is set after uOp.Initialise, so callers see whether
' this logging call succeeded, not the caller's own Success.
Restore_caller:

        If tOp_clone_last <> "" Then uOp.Called_from = tOp_clone_last
        uOp.Initialise()

        If tLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
#End Region

#Region "File update"

    ''' <summary>
    ''' Replaces the whole file at Sql_last_loc with tText, because Output mode truncates it. With
    ''' no path set, it returns without doing anything. The Subr is taken from uOp.Subr only to
    ''' label errors.
    ''' </summary>
    Public Sub Sql_write(ByVal tText As String)
        Dim tFile As udtFile = Nothing
        Dim tLocals As udtLocals = Nothing

        tLocals.Subr = uOp.Subr

        If uApp.Sql_last_loc Is Nothing Or uApp.Sql_last_loc = "" Then
            ' No need to be concerned.
            Exit Sub
        End If

        On Error GoTo Error_handler

        tLocals.Action = "Main start"

        tFile.Free_file = FreeFile()
        tFile.Open_file = uApp.Sql_last_loc

        FileOpen(tFile.Free_file, uApp.Sql_last_loc, OpenMode.Output)
        Print(tFile.Free_file, tText)
        FileClose(tFile.Free_file)

        tFile.Open_file = ""

' The whole routine is retried only when Error_handler_for_text_file sets Action to "Resume"
' (Log_write checks for "Retry" instead). Otherwise the handle is closed and the routine simply
' ends.
Error_handler:

        If Err.Number <> 0 Then

            Stop
            tLocals.Error_count += 1

            Error_handler_for_text_file(tLocals)

            If tLocals.Action = "Resume" Then
                tLocals.Action = ""
                Resume
            End If
            If tFile.Open_file <> "" Then FileClose(tFile.Free_file) : tFile.Open_file = ""
        End If
        ' Do not fall into a land of infinite recursion here. 

    End Sub
#End Region

#Region "Config.xml"

    ' Create the config.xml file for debug and qa testing purposes.
    Public Sub Config_xml_create()
        Dim tFile As udtFile = Nothing
        Dim tLocals As udtLocals = Nothing

        ' The file is made only when uMachine.Name equals the upper-cased development machine
        ' name, so a lower-case machine name never matches.
        If uMachine.Name <> UCase(uMachine.Development_machine_name) Then
            ' Only create manually, not via an installation.
            Exit Sub
        End If

        tFile.Free_file = FreeFile()
        tLocals.Subr = "Config.xml create"

        tLocals.Action = "Main start"

        tLocals.Action = "Create it"

        tFile.Open_file = uLIS.Config_loc

        ' Output mode replaces any existing config. Because Print adds no line breaks, the whole
        ' document comes out on one line, such as <?xml …?><LIS_config> <Dev>…</Dev>….
        FileOpen(tFile.Free_file, uLIS.Config_loc, OpenMode.Output)
        Print(tFile.Free_file, "<?xml version=""1.0"" encoding=""UTF-8""?>") : Print(tFile.Free_file, "<LIS_config>")
        Print(tFile.Free_file, " <Dev>" & uMachine.Development_machine_name & "</Dev>")
        Print(tFile.Free_file, " <Version>" & uApp.App_revision_date & "</Version>")
        Print(tFile.Free_file, " <Build>" & uApp.App_build_number & "</Build>")
        Print(tFile.Free_file, "</LIS_config>")
        FileClose(tFile.Free_file)

        tFile.Open_file = ""

        uOp.Success = True

        ' This logs at the Minimal speech level, which is not above Minimal, so nothing is spoken.
        If tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Then tLocals.Status = "Failed" : tLocals.Success = udtBoolean_extended.False_ Else tLocals.Status = "Completion" : tLocals.Success = udtBoolean_extended.True_
        Log_write(tLocals, e_Speech_level.Minimal)

        ' uOp.Subr is cleared only after logging, so Log_write runs while it still holds its
        ' earlier value.
        uOp.Subr = ""
    End Sub
#End Region

    ''' <summary>
    ''' The start of a routine: logs the caller's Subr with its Status "Initiation" and makes it the
    ''' current uOp.Subr.
    ''' </summary>
    Public Sub Procedure_initiate(ByRef tLocals As udtLocals)
        ' tLocals is ByRef here, but Log_write takes it ByVal, so the caller never sees the Status
        ' and Action as normalised by logging.
        Log_write(tLocals, 0)
        uOp.Subr = tLocals.Subr
    End Sub

End Module
