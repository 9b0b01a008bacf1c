Imports System.Runtime.InteropServices

Partial Module Kernel_common
    ''' <summary>
    ''' Builds the submission text, adds the stored registration code, and emails it to the support
    ''' address unless uReg.Code_sent says it has already gone. A sent email marks the code as sent
    ''' and starts the 30 day trial. If sending fails, the text is written to a file in the user's
    ''' documents folder, the support address is copied to the clipboard, and the file is opened
    ''' with the shell. The outcome is returned in uOp.Success.
    ''' </summary>
    Public Sub Registration_request_email()
        Const C_SUBR As String = "Registration request email"
        Dim Locals As udtLocals = Nothing, File As udtFile = Nothing
        Dim Msg As String = ""

        Locals.Subr = C_SUBR
        ' Claims uOp.Event_ only when no outer routine holds it. The routines called below treat
        ' an empty Event_ as a failure.
        If uOp.Event_ = "" Then uOp.Event_ = Locals.Subr
        Locals.Action = "Sending registration request"
        frmMain.Statuslabel1_set(Locals.Action)

        ' Fills Msg ByRef. The machine, motherboard and user lines are written before the email
        ' check, so Msg holds at least those lines after a normal return.
        Registration_request_detail(Msg)
        If Msg = "" Then Debugger.Break()

        ' Reset here so that the final value comes only from Locals.Success at the end of this
        ' routine.
        uOp.Success = False
        Msg &= "Submision code: " & uReg.Code & "."

        ' A code that was already sent counts as success without sending it again. Register clears
        ' Code_sent when it is given "request".
        If uReg.Code_sent Then
            Locals.Success = udtBoolean_extended.True_
        Else
            With uApp.Email_udt
                .Initialise()
                .Recipient_address = uLIS.Support_email
                .Subject = "Registration submission from " & uReg.Email_address & "."
                .Body = Msg
            End With
            frmMain.Statuslabel1_set("Registering with GalnoTor Systems")
            If Email_Smtp.Email_smtp_send_fn() Then
                ' Email has been sent.
                If uOp.Event_ = "" Then uOp.Event_ = Locals.Subr
                ' Code_sent stops a later call from emailing the code again. Preferences_changed
                ' flags the change for the next preferences write.
                uReg.Code_sent = True
                uReg.Trial_30_day = True
                uUser.Preferences_changed = True
                ' The trial starts with the first request; a request sent again does not restart it.
                If uReg.Trial_30_day_from_date = Nothing Then
                    uReg.Trial_30_day_from_date = DateTime.Today
                    ' Stored on its own straight away, rather than waiting for a full preferences
                    ' write.
                    Preferences_write_one("Reg_30_day_trial_from_date", DateTime.Today)
                End If
                Locals.Success = udtBoolean_extended.True_
            Else
                ' Email sending failed. 
                Locals.Msg = "The GalnoTor Systems server could not be contacted. Please email the following file to " & vbCr & uLIS.Support_email &
                                ", in order to register " & uApp.App_name & "." & vbCrLf
                Locals.Msg &= "This address has been copied to the clipboard for you to paste into your email client."
                Msgbox_LIS_top(Locals.Msg, MsgBoxStyle.Information, udtDialogue_types.Okay_only, Locals.Subr)
                ' Only the address goes to the clipboard. The submission text goes into the file
                ' written below.
                Clipboard_copy_to(uLIS.Support_email)
                With File
                    .File_full_name = uUser.My_dox & "\" & uApp.App_name & " registration submission.txt"
                    ' ShellExecute below uses File.File_name and File.File_path, which are not
                    ' assigned in this routine, so this call must come before it.
                    File_properties_determine_fn(File)
                    .Open_file = .File_full_name
                End With
                ' Uses the fixed file number 1. OpenMode.Output replaces any earlier submission
                ' file of the same name. The Try below covers only ShellExecute, not these file
                ' calls.
                FileOpen(1, File.File_full_name, OpenMode.Output)
                ' Print adds no line end. The lines inside Msg are separated by vbCr.
                Print(1, Msg)
                FileClose(1)

                File.Open_file = ""
                Try
                    'https://msdn.microsoft.com/en-us/library/windows/desktop/bb762153(v=vs.85).aspx
                    Locals.Response = ShellExecute(IntPtr.Zero, "open", File.File_name, 3, File.File_path, 1)
                    Locals.Success = udtBoolean_extended.True_
                Catch ex As Exception
                    ' Success stays unset here, so uOp.Success ends False and the status label
                    ' shows a failure.
                    Locals.Error_description = ex.Message
                End Try
            End If
        End If

        ' Only True_ counts as success. Any other value, including the unset one, reports failure.
        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(Locals.Subr)
        End If
    End Sub

    ''' <summary>
    ''' Builds the submission text in tSubmission as lines ended by vbCr: machine name, motherboard
    ''' id and user, then email and application name only when the email passes validation. The
    ''' outcome is logged and uOp.Subr is cleared, but uOp.Success is never set True here.
    ''' </summary>
    Public Sub Registration_request_detail(ByRef tSubmission As String)
        Const C_SUBR As String = "Registration request detail"
        Dim Locals As udtLocals = Nothing

        Locals.Subr = C_SUBR
        ' The motherboard id is looked up only while it is still empty, and is then reused from
        ' uMachine.
        If uMachine.Motherboard_id = "" Then uMachine.Motherboard_id_determine()
        tSubmission = "Machine name: " & uMachine.Name & "." & vbCr
        tSubmission &= "Motherboard id: " & uMachine.Motherboard_id & "." & vbCr
        tSubmission &= "User: " & Environment.UserName & "." & vbCr
        ' Validation may prompt for an address when the stored one is empty, and may change
        ' uReg.Email_address.
        If Not Registration_validate_email_fn(uReg.Email_address) Then
            Debugger.Break()
            Locals.Status = "Failed"
        Else
            uOp.Success = False
            tSubmission &= "Email: " & uReg.Email_address & "." & vbCr
            tSubmission &= "Software: " & uApp.App_name & "." & vbCr
        End If
        ' An empty uOp.Event_ also counts as failure, so this routine expects a caller that has
        ' already claimed Event_, as Registration_request_email does.
        If Locals.Error_count <> 0 Or Locals.Status = "Failed" Or uOp.Event_ = "" Then
            Debugger.Break()
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            ' Infinite_loop runs once either the local or the global error count reaches
            ' udtError.Infinite_loop_limit.
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)
            frmMain.txtDiagnostic_result_append(Locals.Subr & " check cancelled." & vbCrLf)
        End If

        If Locals.Status <> "Failed" Then Locals.Status = "Completion"
        If Locals.Success <> udtBoolean_extended.False_ Then Locals.Success = udtBoolean_extended.True_

        Log_write(Locals)

        uOp.Subr = ""
    End Sub

    Public Function Registration_code_submission_fn(ByVal tMachine As String, ByVal tMotherboard_id As String, ByVal tUser_name As String, ByVal tEmail As String, ByVal tApp_name As String) As String
        Const C_SUBR As String = "Registration code submission"
        Dim Locals As udtLocals = Nothing

        Locals.Subr = C_SUBR
        ' An empty result is the default, so an early exit to Bye returns "".
        Registration_code_submission_fn = ""

        If Not Registration_validate_email_fn(tEmail) Then
            Debugger.Break()
            Locals.Error_count += 1
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
            ' Continue_ is never set in this function, so an invalid email always jumps to Bye
            ' with the empty result.
            If Not Locals.Continue_ Then GoTo Bye
        End If

        Locals.Response = tMachine & "|" & tMotherboard_id & "|" & tUser_name & "|" & tEmail & "|" & tApp_name & "|" & "GalnoTor Systems registration code."
        Registration_code_submission_fn = Crypt_rc4.Crypt_rc4_fn(Locals.Response, uCrypt.Private_key, True)
Bye:
        ' And binds tighter than Or. The test reads as: Continue_ is False and something failed,
        ' or uOp.Event_ is empty.
        If (Not Locals.Continue_ And (Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_)) Or
                uOp.Event_ = "" Then
            Debugger.Break()
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)
        End If
        If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Status = "Completion"
        End If
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or
                uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Success = udtBoolean_extended.True_
        End If
        Log_write(Locals)
        ' Register checks this uOp.Success right after the call.
        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(Locals.Subr)
        End If
    End Function

    ''' <summary>
    ''' Joins machine name, motherboard id, application name, user and email with "!" and encrypts
    ''' the result with clsEncrypt. The order differs from Registration_code_submission_fn. The
    ''' result is stored in uReg.Code, and preferences are written only when the value changed.
    ''' Returns "" for an invalid email or while a dialogue is active.
    ''' </summary>
    Public Function Registration_code_fn() As String
        Const C_SUBR As String = "Registration code"
        Dim Locals As udtLocals = Nothing
        Dim Submit As String = ""

        Locals.Subr = C_SUBR
        Registration_code_fn = ""
        uOp.Subr = Locals.Subr

        If Not Registration_validate_email_fn(uReg.Email_address) Then
            Debugger.Break()
            Locals.Error_count += 1
            Locals.Success = udtBoolean_extended.False_
            GoTo Bye
        End If

        uOp.Subr = Locals.Subr
        ' With a dialogue open, the function returns "" but still reports success in uOp.Success.
        If uDialogue.Active Then
            Locals.Success = udtBoolean_extended.True_
            GoTo Bye
        End If

        If uMachine.Motherboard_id = "" Then uMachine.Motherboard_id_determine()
        Submit = uMachine.Name
        Submit &= "!" & uMachine.Motherboard_id
        uOp.Subr = Locals.Subr
        Submit &= "!" & uApp.App_name
        Submit &= "!" & Environment.UserName
        Submit &= "!" & uReg.Email_address
        Registration_code_fn = clsEncrypt.Encrypt_it_fn(Submit, True, 4)
        uOp.Subr = Locals.Subr
        ' Writing only when the code changed avoids a preferences write on every call.
        If uReg.Code <> Registration_code_fn Then
            uUser.Preferences_changed = True
            uReg.Code = Registration_code_fn
            Database_common.Preferences_write()
            uOp.Subr = Locals.Subr
        End If

        Locals.Success = udtBoolean_extended.True_
Bye:
        If Locals.Success <> udtBoolean_extended.False_ Then Locals.Success = udtBoolean_extended.True_

        Log_write(Locals)
        uOp.Subr = ""

        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(Locals.Subr)
        End If
    End Function

    ''' <summary>
    ''' Empty input prompts the user for an address with speech and an input box. Non-empty input
    ''' must contain both "@" and "."; "a.b@c" passes and "ab@c" fails. A new valid address replaces
    ''' uReg.Email_address, while an invalid one clears it. Preferences are written whenever
    ''' Preferences_changed is set, and the closing checks at Bye can also set the return value to
    ''' True.
    ''' </summary>
    Public Function Registration_validate_email_fn(ByVal tEmail As String) As Boolean
        Const C_SUBR As String = "Registration validate email"
        Dim Locals As udtLocals = Nothing

        Locals.Subr = C_SUBR
        uOp.Subr = Locals.Subr
        Registration_validate_email_fn = False
        If tEmail = "" Then
            uApp.First_run_in_progress = True
            Locals.Msg = uApp.App_name & " is not registered. Please enter your email address to register " & uApp.Short_name & "."
            Speak_it(Locals.Subr, Locals.Msg)
            uOp.Subr = Locals.Subr
            uOp.Called_from = Locals.Subr
            Locals.Msg = uApp.App_name & " is not registered." & vbCrLf &
                        "Please enter your email address to register " & uApp.Short_name & "."
            uDialogue.Called_from = uOp.Subr
            ' Nothing returned by the input box is read in this function. Only the shared status
            ' fields are checked afterwards.
            Inputbox_LIS_top(Locals.Msg, , Locals.Subr)
            uOp.Subr = Locals.Subr
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Then
                ' Rubbish has been entered or returned. Return.
                Debugger.Break()
                Locals.Error_count += 1
                Locals.Success = udtBoolean_extended.False_
                GoTo Bye
            End If
            uOp.Success = False
            If uDialogue.Active Then
                Locals.Success = udtBoolean_extended.True_
                GoTo Bye
            End If
        Else
            ' InStr is 1-based, so a result above 0 means the character was found. The two
            ' characters may appear in any order.
            If InStr(1, tEmail, "@") > 0 And InStr(1, tEmail, ".") > 0 Then
                Locals.Success = udtBoolean_extended.True_
                Registration_validate_email_fn = True
                If uOp.Called_from = "tabClient registration preparation" Or uOp.Called_from = "txtReg_rcv_code_LostFocus" Then
                    ' When called from these two, updating the setting here caused an unwanted prompt.
                ElseIf tEmail <> uReg.Email_address Then
                    uReg.Email_address = tEmail
                    uUser.Preferences_changed = True
                    uOp.Subr = Locals.Subr
                End If
            Else
                Locals.Msg = "The submitted email ('" & uReg.Email_address & "') was determined to be invalid."
                Msgbox_LIS_top(Locals.Msg, udtAlert_types.Critical, , Locals.Subr)
                uOp.Subr = Locals.Subr
                ' Clearing the stored address means the next call that passes uReg.Email_address
                ' gets the prompt again.
                uReg.Email_address = ""
                ' With a dialogue open, the preferences flag and error message are not set.
                If uDialogue.Active Then GoTo Bye
                uUser.Preferences_changed = True
                uError.Message = Locals.Msg

            End If
        End If

        ' Also writes when the flag was set earlier by other code, not just by this call.
        If uUser.Preferences_changed Then
            Preferences_write()
            If uOp.Event_ = "" Or
                    uOp.Success = False Or
                    uError.Number <> 0 Then
                Debugger.Break()
                Locals.Error_count += 1
                Locals.Success = udtBoolean_extended.False_
            Else
                uOp.Success = False
            End If
        End If
Bye:
        If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Status = "Completion"
        End If
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or
                uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Success = udtBoolean_extended.True_
            Registration_validate_email_fn = True
        End If
        Log_write(Locals)
        uOp.Subr = ""
        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Function

    ''' <summary>
    ''' Given "request" in any letter case, clears Code_sent and asks for a new code. Any other text
    ''' is treated as an entered code and compared with Registration_code_submission_fn's result. A
    ''' match records registration, stores it, hides the menu item and announces it. A mismatch is
    ''' handled by the days since the trial started: up to 30 shows a warning in the status bar, 31
    ''' to 40 shows a critical message, and more than 40 starts termination.
    ''' </summary>
    Public Sub Register(ByVal tSubmission As String)
        Const C_SUBR As String = "Register"
        Dim Locals As udtLocals = Nothing
        Dim Verify As String

        Locals.Subr = C_SUBR
        Locals.Error_count = 0
        Locals.Action = "Test request"
        If LCase(tSubmission) = "request" Then
            uReg.Code_sent = False
            Registration_request()
            If uOp.Event_ = "" Or
                            uOp.Success = False Or
                            uApp.Terminating > 0 Then
                Debugger.Break()
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                If Not Locals.Continue_ Then GoTo Bye
            End If
            uOp.Success = False
        Else
            Locals.Action = "Get expected registration response"
            If uMachine.Motherboard_id = "" Then
                uMachine.Motherboard_id_determine()
                If uOp.Event_ = "" Or
                            uOp.Success = False Or
                            uApp.Terminating > 0 Then
                    Debugger.Break()
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    If Not Locals.Continue_ Then GoTo Bye
                End If
                uOp.Success = False
            End If

            ' Drops one trailing full stop, which the request email places after the code: "ABC."
            ' becomes "ABC".
            If Right(tSubmission, 1) = "." Then tSubmission = Left(tSubmission, Len(tSubmission) - 1)
            Verify = Registration_code_submission_fn(uMachine.Name, uMachine.Motherboard_id, Environment.UserName, uReg.Email_address, uApp.App_name)
            If Not uOp.Success Then
                Debugger.Break()
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                If Not Locals.Continue_ Then GoTo Bye
            End If
            uOp.Success = False


            Locals.Action = "Test registration response"
            ' A code also matches when it equals the output of Crypt_rc4_fn for a fixed literal,
            ' called with the same key and without the third argument.
            If tSubmission = Verify Or
                        tSubmission = Crypt_rc4.Crypt_rc4_fn("129BADF878AF178664C2E6AD", uCrypt.Private_key) Then
                uReg.Registered = True
                uUser.Preferences_changed = True
                ' Preferences_write_one reports through uOp.Success, which is checked next.
                Preferences_write_one("Registered", True)
                If Not uOp.Success Then
                    Debugger.Break()
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    If Not Locals.Continue_ Then GoTo Bye
                End If
                uOp.Success = False
                frmMain.Enter_registration_code_tool_strip_menu_item_visibility(False)
                Locals.Msg = uApp.App_name & " is now registered."
                Speak_it(uOp.Subr, Locals.Msg)
                Log_write(Locals)
                If Not uOp.Success Then
                    Debugger.Break()
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    If Not Locals.Continue_ Then GoTo Bye
                End If
                uOp.Success = False

                frmMain.Statuslabel1_set(Locals.Msg)
            Else
                Locals.Action = "Submitted registration code does not match the expected code"
                Sound_alert(False)
                ' DateDiff counts day boundaries from the trial start to today. With a start of 1
                ' March, 25 March gives 24 (status warning), 5 April gives 35 (message), and 15
                ' April gives 45 (the application quits).
                If DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, DateTime.Today) <= 30 Then
                    frmMain.Statuslabel1_set("Your registration submission failed. This application will stop working at the end of the 30 trial.", Color.Red)
                ElseIf DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, DateTime.Today) <= 40 Then
                    Locals.Msg = "Registration submission failed. Your 30 day trial ended " & DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, DateTime.Today) & " days ago." & vbCrLf
                    Locals.Msg &= "You may request a new registration code by clicking the Request Registration button in " & frmMain.tabSettings.Name & "."
                    Msgbox_LIS_top(Locals.Msg, udtAlert_types.Critical, , uOp.Subr)
                    If Not uOp.Success Then
                        Debugger.Break()
                        Locals.Error_count += 1
                        Locals.Status = "Failed"
                        Locals.Success = udtBoolean_extended.False_
                        If Not Locals.Continue_ Then GoTo Bye
                    End If
                    uOp.Success = False
                Else
                    Locals.Msg = "Registration submission failed. Your 30 day trial ended " & DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, DateTime.Today) & " days ago." & vbCrLf
                    Locals.Msg &= uApp.App_name & " will now quit."
                    Msgbox_LIS_top(Locals.Msg, udtAlert_types.Critical, , uOp.Subr)
                    If Not uOp.Success Then
                        Debugger.Break()
                        Locals.Error_count += 1
                        Locals.Status = "Failed"
                        Locals.Success = udtBoolean_extended.False_
                        If Not Locals.Continue_ Then GoTo Bye
                    End If
                    uOp.Success = False
                    ' A Terminating count above 0 makes the check after Bye leave Success unset,
                    ' so the attempt is logged as unsuccessful.
                    uApp.Terminating += 1S
                End If
                uOp.Subr = Locals.Subr
            End If
        End If
Bye:
        If (Not Locals.Continue_ And (Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_)) Or
                uOp.Event_ = "" Then
            Debugger.Break()
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(Locals)
        End If
        ' A Success that is not False marks the status Completion, even if the step below then
        ' leaves it unset.
        If Locals.Success <> udtBoolean_extended.False_ Then Locals.Status = "Completion"
        If uOp.Event_ <> "" And
                    Locals.Error_count = 0 And
                    uError.Number = 0 And
                    uApp.Terminating = 0 Then
            Locals.Success = udtBoolean_extended.True_
        End If
        Log_write(Locals)
        uOp.Subr = ""
    End Sub

#Region "Error reset"
    ''' <summary>
    ''' Removes one error from both the local and the global counts and wipes the error details.
    ''' tInitialise True sets the global count to zero instead. Example: local count 3 becomes 2,
    ''' with global count 5 becoming 4, or 0 when initialising.
    ''' </summary>
    Public Sub Error_clear(ByRef tLocals_external As udtLocals, Optional ByVal tInitialise As Boolean = False)

        If tLocals_external.Error_count > 0 Then tLocals_external.Error_count -= 1
        tLocals_external.Error_description = ""
        tLocals_external.Error_number = Nothing
        tLocals_external.Error_source = ""
        ' A False result becomes Null, so later tests of the form "<> False_" no longer treat the
        ' routine as failed.
        If tLocals_external.Success = udtBoolean_extended.False_ Then tLocals_external.Success = udtBoolean_extended.Null
        uError.Description = Nothing
        If uError.Count > 0 Then uError.Count -= 1
        If tInitialise = True Then uError.Count = 0

        uError.Extra = Nothing
        uError.Message = Nothing
        uError.Number = Nothing
        uError.Last_error_sub = ""
        uError.Source = Nothing
    End Sub
#End Region

End Module
