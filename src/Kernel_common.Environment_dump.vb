' Clears shared dialogue state, reads one tag's value from an XML-style text file, and writes a
' once-a-day environment report that can then be mailed and recorded in the preferences.
' Environment_dump writes the report to uMachine.Environment_dump, may call Appdata_email and
' Preferences_write, and folds uOp, uError and uApp.Terminating into one result that it copies
' back into uOp.Success. The routines pass data through module-level structures (uUser, uDialogue,
' uOp, uApp, uMachine, uError); XML_read_fn is the only one that returns a value.
' Environment_dump_email puts the report into uApp.Email_udt as an attachment and, when the send
' succeeds, stores the emailed flag at once.
Partial Module Kernel_common
    'REF: http://msdn.microsoft.com/en-us/library/system.windows.forms.dialogresult(v=vs.71).aspx
    Public Sub Dialogue_clear(ByVal tBefore As Boolean)

        ' Both branches clear the cancel flag first; tBefore True resets only the response fields
        ' before a dialogue runs, while False resets the request fields and empties the response
        ' combo box after it.
        uUser.Cancel = False

        If tBefore Then
            uDialogue.Dialogue_result = DialogResult.None
            uDialogue.Response_num = 0
            uDialogue.Response_str = Nothing
        Else
            uDialogue.Active = False
            uDialogue.Alert = udtAlert_types.Null
            uDialogue.Called_from = Nothing
            uDialogue.Dialogue_type = udtDialogue_types.Null
            uDialogue.Parent = Nothing
            uDialogue.Position = udtDialogue_position.Null
            uDialogue.Prompt = Nothing
            frmDialogue.cboDialogue_response.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between &lt;tag&gt; and &lt;/tag&gt;, trimmed, when both tags sit in the
    ''' field read; otherwise it returns the next field unchanged. For example, the field "
    ''' &lt;Name&gt; abc &lt;/Name&gt;" with tTag "Name" gives "abc".
    ''' </summary>
    Public Function XML_read_fn(ByVal tFile_name As String, ByVal tTag As String) As String

        Dim uFile As udtFile = Nothing
        Dim uLocal As udtLocals = Nothing
        Dim vReturn As String = ""

        ' An empty file name returns "" and leaves uOp untouched.
        If tFile_name = "" Then
        Else
            uLocal.Subr = "XML read"

            uFile.File_full_name = tFile_name
            ' Dir gives "" for a missing file, so the result is "" even though uOp.Success is
            ' still set True below.
            If Dir(uFile.File_full_name) <> "" Then
                ' FreeFile picks a file number that no other open file is using.
                uFile.Free_file = FreeFile()
                uFile.Open_file = uFile.File_full_name
                FileOpen(uFile.Free_file, uFile.File_full_name, OpenMode.Input, OpenAccess.Read)

                ' Input reads one comma- or line-delimited field, so a line holding commas is
                ' split into several reads; if the tag never appears, reading runs past end of
                ' file and raises an error.
                Do
                    Input(uFile.Free_file, uFile.Text_read_line)   ' Read data.
                Loop Until InStr(uFile.Text_read_line, "<" & tTag & ">") <> 0

                If InStr(uFile.Text_read_line, "</" & tTag & ">") = 0 Then
                    ' When the closing tag is not in the same field, the following field is
                    ' returned as it stands, with no trimming or tag removal.
                    Input(uFile.Free_file, uLocal.Msg)   ' Read data.
                Else
                    uLocal.Msg = uFile.Text_read_line
                    uLocal.Msg = Replace(uLocal.Msg, "<" & tTag & ">", "")
                    uLocal.Msg = Replace(uLocal.Msg, "</" & tTag & ">", "")
                    uLocal.Msg = Trim(uLocal.Msg)
                End If

                FileClose({uFile.Free_file})
                uFile.Open_file = ""
                vReturn = uLocal.Msg
            End If

            ' This is set whether or not the file was found.
            uOp.Success = True
            uOp.Subr = ""
        End If

        Return vReturn
    End Function
    ''' <summary>
    ''' tRegenerate is ByRef and is set True whenever the report is rewritten, so the caller can see
    ''' that a new file exists. The whole body is skipped when the report was made today and the
    ''' file is still there.
    ''' </summary>
    Public Sub Environment_dump(ByRef tRegenerate As Boolean)
        'Do not localize because this file isn't used in English.

        'REF: http://msdn.microsoft.com/en-us/library/system.environment.aspx

        Dim strEnv_value As String
        Dim vFile As udtFile = Nothing
        Dim intEnv_count As Short
        Dim strEnv As String
        Dim uLocal As udtLocals = Nothing

        'REF: http://msdn.microsoft.com/en-us/library/windows/desktop/aa394239(v=vs.85).aspx
        '       Win32_ComputerSystem

        If uApp.Environment_dump_completed_date = Date.Today And Dir(uMachine.Environment_dump) <> "" Then
            'Right thing done today.
            uLocal.Success = udtBoolean_extended.True_
        Else
            uLocal.Subr = "Environment dump"

            ' On the development machine the status bar names the routine and its caller;
            ' elsewhere a generic message is shown.
            If uMachine.Name = uMachine.Development_machine_name Then
                If uOp.Called_from = "" Then
                    frmMain.Statuslabel1_set(uLocal.Subr & ".", False)
                Else
                    frmMain.Statuslabel1_set(uOp.Called_from & ": " & uLocal.Subr & ".", False)
                End If
            Else
                frmMain.Statuslabel1_set("Generating diagnostic information...", False)
            End If

            ' Environ numbers variables from 1, so counting starts there.
            intEnv_count = 1
            ' The existing report is kept unless it is missing or the caller asks for a rewrite.
            If Dir(uMachine.Environment_dump) = "" Or tRegenerate Then
                tRegenerate = True

                vFile.Open_file = uMachine.Environment_dump

                Try
                    ' Fixed file number 1 is used here, unlike the FreeFile call in XML_read_fn.
                    FileOpen(1, uMachine.Environment_dump, OpenMode.Output)
                    PrintLine(1, "Environment Dump.")
                    PrintLine(1, "Date: " & Date.Today & "; time: " & TimeOfDay & ".")
                    PrintLine(1, "Machine name: " & uMachine.Name & ".")
                    PrintLine(1, "Operating system: " & uMachine.Os_name & ".")
                    'REF: http://msdn.microsoft.com/en-us/library/system.environment.osversion.aspx
                    PrintLine(1, "Version: " & Environment.OSVersion.Version.Major & "." & _
                                                Environment.OSVersion.Version.Minor & "." & _
                                                Environment.OSVersion.Version.Build & ".")

                    PrintLine(1, "Environment dump generated by: " & uApp.App_name & ".")
                    ' Str puts a leading space before non-negative numbers, so there is no space
                    ' after the colon or after "by".
                    PrintLine(1, "Screen resolution:" & Str(Get_system_metrics_fn(0)) & _
                                            " by" & Str(Get_system_metrics_fn(1)) & ".")

                    PrintLine(1)

                    'REF: http://msdn.microsoft.com/en-us/library/system.environment.getenvironmentvariable.aspx
                    'REF: http://www.dotnetperls.com/environment
                    'Do...until loop is better than For loop.
                    Do
                        ' Environ returns "" once the index passes the last variable, which ends
                        ' the loop after that pass.
                        strEnv_value = Environ(intEnv_count)

                        If strEnv_value <> "" Then
                            ' The leading space from Str is kept for 1 to 9, so " 5, X=.." and
                            ' "12, Y=.." both have two characters before the comma.
                            If intEnv_count < 10 Then
                                strEnv = Str(intEnv_count) & ", " & strEnv_value
                            Else
                                strEnv = Trim(Str(intEnv_count)) & ", " & strEnv_value
                            End If
                            PrintLine(1, strEnv)
                        End If
                        intEnv_count += 1
                    Loop Until strEnv_value = ""

                    PrintLine(1)
                    PrintLine(1, "End of report.")
                    PrintLine(1)


                    FileClose(1)
                    vFile.Open_file = ""
                    ' The date stamp feeds the skip test at the top on later calls, and
                    ' Preferences_changed makes it persist when preferences are written below.
                    uApp.Environment_dump_completed_date = Date.Today

                    uUser.Preferences_changed = True
                Catch ExceptionErr As Exception
                    ' On a write error, file 1 is closed and the message goes to
                    ' Error_handler_for_text_file. If that handler answers "Resume", the routine
                    ' calls itself with False, which rewrites the file only if it is now missing.
                    Stop
                    FileClose(1)
                    vFile.Open_file = ""
                    uLocal.Error_description = ExceptionErr.Message
                    Error_handler_for_text_file(uLocal)
                    If uLocal.Action = "Resume" Then
                        uLocal.Action = ""
                        Call Environment_dump(False)
                    End If
                End Try
            ElseIf Dir(uMachine.Environment_dump) <> "" Then
                ' An existing report that is reused ends the first-run state.
                uApp.First_run_in_progress = False
            End If

            uLocal.Action = "Email the Environment dump"
            uLocal.Msg = uApp.Environment_dump_completed_date
            uLocal.Msg = uApp.Environment_dump_emailed

            ' Mail goes out when a report was just written, or when the caller is not first run
            ' and no report has been mailed yet.
            If tRegenerate Or (uOp.Called_from <> "First run" And uApp.Environment_dump_emailed = False) Then
                'REF: http://stackoverflow.com/questions/892113/how-to-open-the-mail-client-using-my-vb-net-application
                '    Assume default mail program is not loaded or installed because this project installs a minimal Windows Server with Server Core option and only one GUI program should be installed.

                uLocal.Msg = uLocal.Subr & " from " & uApp.App_name & " in " & uMachine.Name & "."
                ' The message is logged before Appdata_email is called.
                Error_write_mega(uLocal, "", "")

                Call Appdata_email()

                ' Any of these signals counts as failure, and the jump skips the preference write.
                ' On success uOp.Success is cleared so that the next callee's result is read
                ' fresh.
                If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocal.Error_count += 1
                    uLocal.Status = "Failed"
                    uLocal.Success = udtBoolean_extended.False_
                    GoTo Check_results
                Else
                    uOp.Success = False
                End If
            End If

            ' Preferences are saved only when something above marked them changed.
            If uUser.Preferences_changed Then
                Preferences_write()
                If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    uLocal.Error_count += 1
                    uLocal.Status = "Failed"
                    uLocal.Success = udtBoolean_extended.False_
                Else
                    uOp.Success = False
                End If
            End If

' Local and global failure signals are combined here, and Infinite_loop is called once either
' error counter reaches udtError.Infinite_loop_limit.
Check_results:
            If uLocal.Error_count <> 0 Or uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Or _
                            uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                uLocal.Success = udtBoolean_extended.False_
                uError.Count = uError.Count + 1
                If (uLocal.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit) Then
                    Infinite_loop(uLocal)
                End If

                frmMain.txtDiagnostic_result_append(uLocal.Subr & " check failed." & vbCrLf)

            End If

            ' Picks up any pending VB Err state. The file-related run-time errors 53, 55, 75 and
            ' 76 go to the text-file handler; all others are displayed.
            uLocal.Error_number = Err.Number
            uLocal.Error_description = Err.Description
            uLocal.Error_source = Err.Source

            If Err.Number <> 0 Then
                Stop
                uLocal.Error_count += 1
                uLocal.Status = "Failed"
                uLocal.Success = udtBoolean_extended.False_
                uError.Count = uError.Count + 1
                If (uLocal.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit) Then
                    Infinite_loop(uLocal)
                End If

                ' Error handlers are not run while the application is terminating.
                If uApp.Terminating = 0 Then
                    Select Case uLocal.Error_number
                        Case 53, 55, 75, 76
                            Call Error_handler_for_text_file(uLocal)
                        Case Else
                            Stop
                            Error_display(uLocal)
                    End Select

                End If
            End If

            ' Success marks the preferences changed so that the date stamp is saved on the next
            ' write.
            If uLocal.Error_count > 0 Or uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Or _
                    uLocal.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or _
                    uApp.Terminating > 0 Then
                uLocal.Success = udtBoolean_extended.False_
            Else
                uLocal.Success = udtBoolean_extended.True_
                uUser.Preferences_changed = True
            End If

            ' The result is logged whether it succeeded or failed.
            Call Log_write(uLocal, 0, False)
        End If

        uOp.Subr = ""

        ' The skip-today path leaves uLocal.Success True, so uOp.Success becomes True without any
        ' work being done.
        If uLocal.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub

    ''' <summary>
    ''' On the development machine it exits unless App_name matches one specific application name.
    ''' </summary>
    Private Sub Environment_dump_email()

        Dim uLocal As udtLocals
        Dim uOperation As udtOperation

        If uMachine.Development_machine And uApp.App_name <> "GalnoTor Systems Server" Then Exit Sub

        uLocal = Nothing

        Stop
        uLocal.Subr = "Environment dump email"
        uOperation.Subr = uLocal.Subr
        uOperation.Called_from = uOp.Subr

        ' The support address comes from uLIS, and the report file is attached by its path.
        uApp.Email_udt.Recipient_address = uLIS.Support_email
        uApp.Email_udt.Subject = uApp.App_name & " in " & uMachine.Name & "."
        uApp.Email_udt.Body = ""
        uApp.Email_udt.Attachment_loc = uMachine.Environment_dump

        ' After a successful send the emailed flag is written on its own so that it persists
        ' without a full Preferences_write. A failed send changes only local fields, and nothing
        ' is reported back to the caller.
        If Email_smtp_send_fn() Then
            uOperation.Subr = uLocal.Subr
            uApp.Environment_dump_emailed = True
            uUser.Preferences_changed = True
            Preferences_write_one("Environment_dump_emailed", uApp.Environment_dump_emailed)
            uOperation.Subr = uLocal.Subr
        Else
            Stop
            uLocal.Error_count += 1
            uLocal.Status = "Failed"
            uLocal.Success = udtBoolean_extended.False_

        End If


    End Sub

End Module
