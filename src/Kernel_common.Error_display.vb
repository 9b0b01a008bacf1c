Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Management
Imports System.Device.Location
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Drawing.Printing

Partial Module Kernel_common
    Public Sub Error_display(ByRef tLocals_external As udtLocals)
        'create local working variables for the error handler
        Dim tLocals = New udtLocals
        Dim lOp_sub_name As String = uOp.Called_from
        Dim tError As udtError

        On Error GoTo Error_handler

        'Do not clear the error in this sub - it causes a crash because it calls other error handlers

        tLocals.Subr = "Error display"

        'the error number/description properties will have to serve as the message, since Err.Raise to call the exception list was not used
        tLocals.Response = Nothing
        tLocals.Status = "Initiation"
        ' A call while Called_from already names this sub counts as re-entry: it raises
        ' Terminating and skips straight to the finish. Once support has been emailed, Reported
        ' skips every later display.
        If uOp.Called_from = tLocals.Subr Then
            uApp.Terminating += 1s
            GoTo Finished2
        ElseIf uError.Reported Then
            GoTo Finished2
        End If
        If uOp.Subr = "" Then uOp.Subr = tLocals.Subr

        'substitute local parameters
        tLocals.Status = ""
        tLocals.Action = "Main start"
        tError.Number = uError.Number
        tError.Description = uError.Description
        tError.Count = uError.Count
        tError.Extra = uError.Extra
        tError.Last_error_sub = uError.Last_error_sub
        ' With no last error sub recorded, the caller's sub is stored and the routine jumps past
        ' logging, display and the status bar reset.
        If tError.Last_error_sub = "" Then
            Stop
            uError.Last_error_sub = tLocals_external.Subr
            GoTo Finished
        End If
        tError.Message = uError.Message
        tError.Source = uError.Source
        tError.Speech_error_reported = uError.Speech_error_reported

        ' Caller values only fill fields the global error left empty. The count takes the larger
        ' of the two, so global 3 and caller 5 gives 5.
        If tError.Number = 0 Then tError.Number = tLocals_external.Error_number 'should be the number, but number will only be numeric if this routine is called with the appropriate Err.Raise first
        If tError.Description = "" Then tError.Description = tLocals_external.Error_description 'should be a meaningful message here
        If tLocals_external.Error_count > tError.Count Then tError.Count = tLocals_external.Error_count
        If tError.Source = "" Then tError.Source = tLocals_external.Error_source
        ' From twenty errors on, the real description is replaced, so the user sees this text
        ' instead.
        If tError.Count >= udtError.Infinite_loop_limit Then
            tError.Description = "Twenty or more uncaptured errors have been encountered."
        End If
        If tError.Description = "" And tError.Message = "" Then
            tError.Description = "An error message was called, but the error was not specified." : uError.Description = tError.Description
        End If
        ' A message with no description is promoted to the description and then cleared, so it is
        ' not reported twice.
        If tError.Description = "" And tError.Message <> "" Then
            tError.Description = tError.Message
            tError.Message = ""
        End If
        If tError.Description = "Common Language Runtime detected an invalid program." Then 'this is a VSTO error that seems to arise without reason
            ' Raising Terminating here also stops the log entry and the success flag further down.
            uApp.Terminating += 1s
        End If

        'initialise the file if it hasn't yet been initialised
        Error_write_mega(tLocals_external, "", "")

        'play the alert
        Sound_alert(False)

        'if the source isn't the email sub (which calls this one) then try to email the error file and its source if possible
        If lOp_sub_name <> "Email the error file" And Not uMachine.Development_machine Then
            ' Appdata_email sets Called_from to its own name and clears Subr, so Subr is restored
            ' after it.
            Appdata_email()
            uOp.Subr = tLocals.Subr
        End If

        'only display if the speech processor is not active to prevent multiple errors being displayed
        If uDialogue.Active Then GoTo Finished2
        mSpeech.Speak(tError.Description)
        Msgbox_LIS_top(tError.Description, udtAlert_types.Information, udtDialogue_types.Okay_only, tLocals.Subr)
        uOp.Subr = tLocals.Subr

' Normal flow falls through this label too. Errors raised inside this sub land here instead of
' calling another handler.
Error_handler:
        If Not Err.Number = 0 Then Stop
        '                                    <END OF ERROR HANDLER> 
Finished2:
        ' This leaves Called_from naming this sub, so the next call is treated as re-entry unless
        ' other code changes it first.
        uOp.Called_from = tLocals.Subr
        If tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Then
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Status = "Completion"
        End If
        ' Success needs an event name, no errors and no termination in progress.
        If uOp.Event_ <> "" And tLocals.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
            tLocals.Success = udtBoolean_extended.True_
        End If
        If uApp.Terminating = 0 Then
            Log_write(tLocals, 0, False)
        End If
        frmMain.Statuslabel1_set("", True)
Finished:
        uOp.Subr = tLocals.Subr

        'do not reset call stack in this routine
        Stop
    End Sub
    Public Sub Appdata_email()
        Dim tLocals As New udtLocals
        tLocals.Subr = "Email the error file"
        uOp.Called_from = tLocals.Subr

        uApp.Email_udt.Initialise()
        uApp.Email_udt.Recipient_address = uLIS.Support_email
        uApp.Email_udt.Subject = "Application data zip file submission."
        If uError.Message <> "" Then
            uApp.Email_udt.Subject = "Error detected in " & uApp.App_name & " on " & uMachine.Name & "."
        End If
        uApp.Email_udt.Body = "Company name: " & uActive.Corporation_name & vbCr
        uApp.Email_udt.Body &= "Machine name: '" & Environ("COMPUTERNAME") & "'." & vbCr
        uApp.Email_udt.Body &= "Operating system: '" & System.Environment.OSVersion.VersionString & "'." & vbCr
        uApp.Email_udt.Body &= "Application: '" & uApp.App_name & "'." & vbCr
        uApp.Email_udt.Body &= "uLIS.Prog_file_path: '" & uLIS.Prog_file_path & "'." & vbCr
        uApp.Email_udt.Body &= "User name: '" & Environ("UserName") & "'." & vbCr
        uApp.Email_udt.Body &= "uUser.Profile_path: '" & uUser.Profile_path & "'." & vbCr
        uApp.Email_udt.Body &= "uUser.Ap_data_path: '" & uUser.Appdata_path & "'." & vbCr
        If uError.Message <> "" Then uApp.Email_udt.Body &= "Error: " & uError.Message & vbCr
        ' The zipped profile is sent as an attachment and deleted after a successful send.
        uApp.Email_udt.Attachment_loc = Compression_fn(uLIS.Profile_path, False)

        frmMain.Statuslabel1_set("Status report", False)

        If Email_Smtp.Email_smtp_send_fn() Then
            ' Reported stops Error_display from showing or emailing again.
            uError.Reported = True
            If Not uApp.Environment_dump_emailed Then
                uApp.Environment_dump_emailed = True
                uUser.Preferences_changed = True
            End If
            ' A failed delete is only noted locally and does not turn a successful send into a
            ' failure.
            Try
                Kill(uApp.Email_udt.Attachment_loc)
            Catch ex As Exception
                tLocals.Error_description = ex.Message
            End Try
        Else
            Stop
            tLocals.Error_count += 1
            tLocals.Status = "Failed"
            tLocals.Success = udtBoolean_extended.False_
        End If

        If tLocals.Error_count > 0 Or tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Or
            tLocals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or
            uApp.Terminating > 0 Then
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Success = udtBoolean_extended.True_
        End If

        ' Subr is cleared, so a caller that needs it must restore it.
        uOp.Subr = ""
        If tLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub
    Public Sub Error_write_micron(ByVal tText As String)
        Dim tFile As udtFile
        With uApp
            Dim tLocals = New udtLocals
            tLocals.Subr = uOp.Subr
            tLocals.Action = ""

            On Error GoTo Error_handler
            If .Error_log_loc Is Nothing Or .Error_log_loc = "" Then .Initialise() 'initialises an error log file
            ' Initialise is tried once. If there is still no log location, the text is dropped
            ' silently.
            If .Error_log_loc Is Nothing Or .Error_log_loc = "" Then Exit Sub 'the error log is not yet initialised

            'need to do this here since the file has to be opened before anything else is written
            If tText <> "" Then
                tFile.Free_file = CShort(FreeFile())
                tFile.Open_file = .Error_log_loc
                ' Output mode truncates the file, so each call keeps only the latest text.
                FileOpen(tFile.Free_file, .Error_log_loc, OpenMode.Output)
                Print(tFile.Free_file, tText)
                FileClose(tFile.Free_file)
                tFile.Open_file = ""
            End If

            tLocals.Success = udtBoolean_extended.True_
Error_handler:
            tLocals.Error_number = Err.Number
            tLocals.Error_description = Err.Description
            tLocals.Error_source = Err.Source
            If Not Err.Number = 0 Then
                Stop
                tLocals.Error_count += 1
                tLocals.Success = udtBoolean_extended.False_
                uError.Count += 1
                ' Either the local count or the global count reaching twenty hands control to
                ' Infinite_loop.
                If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                    'this routine does not handle calls from the main loops
                    Infinite_loop(tLocals)
                End If

                If uApp.Terminating = 0 Then
                    Select Case tLocals.Error_number
                        Case 53, 55, 75, 76 'file access errors
                            Error_handler_for_text_file(tLocals)
                            If tLocals.Action = "Resume" Then
                                tLocals.Action = ""
                                ' Resume retries the failing statement only when the text file
                                ' handler asks for it.
                                Resume
                            End If
                        Case Else
                            Stop
                            If tFile.Open_file <> "" Then
                                FileClose(tFile.Free_file)
                                tFile.Open_file = ""
                            End If
                            Error_display(tLocals)
                    End Select
                End If
                '                                    <END OF ERROR HANDLER>
            End If
            ' The error is cleared so it does not reach the caller's own handler.
            Err.Clear()
            'do not use the call stack 
        End With
    End Sub
End Module
