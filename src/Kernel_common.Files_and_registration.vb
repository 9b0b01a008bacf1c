' Keeps the shared kernel routines for file details, the web update step, reading a registry
' value, zipping a folder of application data, and the trial and registration flow. The routines
' talk to each other mostly through module-level records: uOp carries the running routine name in
' Subr and the results Success and Event_, uError counts errors, uReg holds the registration and
' trial state, and uDialogue shows whether a prompt is still waiting for the user. Each operation
' routine builds a local This record, logs it with Log_write, and copies its final verdict into
' uOp.Success so the caller can test it right after the call. Registration chooses between the
' trial warnings, the code prompt and Registration_request, which fetches a code and sends the
' request email.
Partial Module Kernel_common
    '	subroutines and functions for the common kernel of the applications

    Public Function File_properties_determine_fn(ByRef tFile As udtFile) As Boolean
        '   purpose: determine file properties
        Dim Di_Name_length As Integer = 0
        Dim Di_Position As Integer = 0
        Dim Di_FileInfo As System.IO.FileInfo = Nothing
        Dim This As Declarations_common.udtLocals = Nothing

        This.Subr = "File properties determine"

        ' Fills the passed record from its File_full_name and returns True, except when a
        ' non-empty name holds neither "/" nor "\", which returns False. Example:
        ' "C:\data\report.txt" gives path "C:\data", name "report.txt", extension ".txt" (with the
        ' dot, from FileInfo) and short name "report". An empty full name returns True with every
        ' derived field cleared.
        File_properties_determine_fn = False

        If tFile.File_full_name <> "" Then
            ' FileInfo is only built for a non-empty name, since its constructor throws on an
            ' empty path.
            Di_FileInfo = New System.IO.FileInfo(tFile.File_full_name)
        End If

        ' Every derived field is reset first, so nothing from an earlier call on the same record
        ' survives; the later steps only fill fields that are still empty, and they rely on this
        ' reset.
        tFile.Copy_source = Nothing
        tFile.Copy_destination = Nothing
        tFile.File_attributes = Nothing
        tFile.File_creation_time = Nothing
        tFile.File_exists = Nothing
        tFile.File_extension = Nothing
        tFile.File_is_read_only = Nothing
        tFile.File_last_access_time = Nothing
        tFile.File_last_write_time = Nothing
        tFile.File_length = Nothing
        tFile.File_name = Nothing
        tFile.File_path = Nothing
        tFile.File_short_name = Nothing
        tFile.Open_file = Nothing
        tFile.Path_delimiter = Nothing
        tFile.Text_read_line = Nothing

        If tFile.File_full_name <> "" Then
            ' A name without a drive marker such as "C:\" is kept as the bare file name; when it
            ' also holds a delimiter, FileInfo's Name replaces it below.
            If InStr(tFile.File_full_name, ":\") = 0 Then
                tFile.File_name = tFile.File_full_name
            End If

            Di_Position = 0

            ' The backslash test runs second, so a name holding both kinds of delimiter is split
            ' on "\".
            If InStr(1, tFile.File_full_name, "/") <> 0 Then tFile.Path_delimiter = "/"
            If InStr(1, tFile.File_full_name, "\") <> 0 Then tFile.Path_delimiter = "\"

            If tFile.Path_delimiter = "" And tFile.File_path <> "" Then
                If InStr(1, tFile.File_path, "/") <> 0 Then tFile.Path_delimiter = "/"
                If InStr(1, tFile.File_path, "\") <> 0 Then tFile.Path_delimiter = "\"

                If tFile.Path_delimiter = "" Then
                    Stop
                Else
                    tFile.File_full_name = tFile.File_path & "\" & tFile.File_name
                End If
            End If

            ' Paths with either delimiter are filled in (Mono's file lists give "/"). A name with
            ' neither exits through L0 with the result still False.
            If tFile.Path_delimiter <> "" Then
                If Not (Di_FileInfo Is Nothing) Then
                    tFile.File_attributes = Di_FileInfo.Attributes
                    tFile.File_creation_time = Di_FileInfo.CreationTime
                    tFile.File_path = Di_FileInfo.DirectoryName
                    tFile.File_exists = Di_FileInfo.Exists
                    tFile.File_extension = Di_FileInfo.Extension
                    tFile.File_is_read_only = Di_FileInfo.IsReadOnly
                    tFile.File_last_access_time = Di_FileInfo.LastAccessTime
                    tFile.File_last_write_time = Di_FileInfo.LastWriteTime
                    ' Length is read only for an existing file, because FileInfo.Length throws for
                    ' a missing one.
                    If tFile.File_exists Then tFile.File_length = Di_FileInfo.Length
                    tFile.File_name = Di_FileInfo.Name
                End If
                Di_Name_length = Len(tFile.File_full_name)
                Di_Position = InStrRev(tFile.File_full_name, tFile.Path_delimiter)
                ' Fallback when DirectoryName gave nothing: the text before the last delimiter
                ' becomes the path, so a last delimiter at position 5 makes characters 1 to 4 the
                ' path and everything after position 5 the name.
                If tFile.File_path = "" Then tFile.File_path = Mid(tFile.File_full_name, 1, Di_Position - 1)

                If tFile.File_name = "" Then tFile.File_name = Mid(tFile.File_full_name, Di_Position + 1)
                Di_Name_length = Len(tFile.File_name)

                Di_Position = 0

                ' The last dot splits the name, so "a.tar.gz" gives short name "a.tar". The
                ' extension keeps FileInfo's ".gz" because it is only filled when empty, while
                ' this fallback would give "gz" without the dot. A name without a dot leaves the
                ' short name empty.
                Di_Position = InStrRev(tFile.File_name, ".")
                If Di_Position <> 0 Then
                    If tFile.File_short_name = "" Then tFile.File_short_name = Left(tFile.File_name, Di_Position - 1)
                    If tFile.File_extension = "" Then tFile.File_extension = Mid(tFile.File_name, Di_Position + 1)
                End If
            Else
                ' Reached for a non-empty name with no delimiter at all, such as "report.txt"; the
                ' jump skips setting the result, so the function returns False.
                Stop
                GoTo L0
            End If
        End If

        File_properties_determine_fn = True
L0:
    End Function

    Public Sub Me_update()
        '   purpose: update web content
        '
        Dim This As Declarations_common.udtLocals = Nothing

        Dim As_spoken As String = ""

        ' Runs the web update once through Web_common.Me_web_update and reports the outcome on the
        ' status label and in uOp.Success. A runtime error jumps to L1; the normal path also falls
        ' through L0 and L1, where Err.Number is then zero.
        This.Subr = "Me update"

        On Error GoTo L1

        '	initialize if new operation
        This.Status = "Initiation"
        Log_write(This, 0, False)

        '   this operation
        uOp.Subr = This.Subr
        ' uOp.Subr names the running operation for the called code and the logs; it is cleared
        ' again near the end.
        frmMain.Statuslabel1_set("", False)

        '	initialization
        This.Status = ""
        This.Action = "Main start"
        This.Msg = "Connecting to GalnoTor Systems server..."
        frmMain.Statuslabel1_set(This.Msg, False)

        '   test web access
        This.Action = "Test web access"

        Call Web_common.Me_web_update()
        ' The update counts as failed when it left no event name, reported no success, or the
        ' application has started terminating.
        If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Then
            Stop
            This.Error_count = This.Error_count + 1
            This.Status = "Failed"
            This.Success = udtBoolean_extended.False_
            If This.Continue_ = False Then GoTo L0
        End If
        ' uOp.Success is reset so that only the verdict computed at the end of this routine is
        ' left in it for the caller.
        uOp.Success = False
        ' Success here depends on uError.Message: an empty message marks success, while any other
        ' text is shown on the status label and This.Success is left as it was.
        Select Case uError.Message
            Case ""
                This.Success = udtBoolean_extended.True_
            Case Else
                frmMain.Statuslabel1_set(uError.Message, False)
        End Select
L0:
        '	check completion
        If This.Error_count <> 0 Or This.Status = "Cancelled" Or
            This.Status = "Failed" Or This.Success = udtBoolean_extended.False_ Or
            This.Steps_completed < This.Steps_to_complete Or
            uOp.Event_ = "" Then
            ' An earlier failure or an empty uOp.Event_ leads here and raises the shared
            ' uError.Count; once either count reaches udtError.Infinite_loop_limit, control goes
            ' to Infinite_loop. Neither step counter is set in this routine.
            Stop
            This.Success = udtBoolean_extended.False_
            '   if error did not occur then set failed code
            uError.Count = uError.Count + 1
            If This.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(This)
            End If
        End If
        '	test error
L1:
        ' Err is copied into This before the test, so Error_display and Log_write see the number,
        ' description and source.
        This.Error_number = Err.Number
        This.Error_description = Err.Description
        This.Error_source = Err.Source
        If Err.Number Then
            Stop
            This.Error_count = This.Error_count + 1
            This.Status = "Failed"
            This.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1
            If This.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(This)
            End If
            If uApp.Terminating = 0 Then
                ' Error 5 does not call Error_display; every other error number is shown, but only
                ' while the application is not terminating.
                Select Case This.Error_number
                    Case 5
                        '   user probably selected user selectable user items but rejected them
                        Stop
                    Case Else
                        Stop
                        Error_display(This)
                End Select
            End If
        End If
        '	check completion

        If This.Status = "Cancelled" Or This.Status = "Failed" Then
            This.Status = "Failed"
            This.Success = udtBoolean_extended.False_
        Else
            This.Status = "Completion"
        End If

        If This.Action = "" And This.Status <> "Cancelled" And This.Status <> "Failed" Then
            This.Action = This.Status
        End If

        ' The final verdict also fails on a nonzero uError.Number or when termination is in
        ' progress, so a fault recorded elsewhere marks this run failed as well.
        If This.Error_count > 0 Or This.Status = "Cancelled" Or This.Status = "Failed" Or This.Success = udtBoolean_extended.False_ Or
            This.Steps_completed < This.Steps_to_complete Or
            uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            This.Success = udtBoolean_extended.False_
        Else
            This.Success = udtBoolean_extended.True_
        End If

        Log_write(This, 0, False)

        uOp.Subr = ""

        If This.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(This.Subr)
        End If
    End Sub

    Public Function Registry_get_value_fn(ByVal tKey As String) As String
        Stop

        ' Returns the default (unnamed) value of the given subkey under the current user hive as
        ' text, or an empty string when the key is missing, because the null-conditional call then
        ' yields Nothing and If substitutes "".
        Registry_get_value_fn = String.Empty

        '  connect to the current user registry
        Using Regis_Key_1 As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(tKey)

            Dim Regis_value As String = ""

            '  get the default value of the key
            Regis_value = If(Regis_Key_1?.GetValue(""), "").ToString

            Dim temp_tag As String = ""

            '  connect to the local machine registry
            Using Regis_Key As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(temp_tag)
                '  return the default value read from the current user key
                Registry_get_value_fn = Regis_value
            End Using
        End Using
    End Function

    Public Function Compression_fn(ByVal tPath As String, Optional tCompress As Boolean = False) As String
        '   purpose: compression
        '
        Dim As_path As String = ""
        Dim As_repository As String = ""
        Dim This As Declarations_common.udtLocals = Nothing

        ' Zips the folder tPath into a file in the roaming application data folder and returns the
        ' zip's full path. It returns "" when tPath is empty or zipping fails; exceptions are
        ' caught and only noted in the local This, so the caller sees just the empty result.
        Compression_fn = ""
        If tPath = "" Then GoTo L0

        '   move all appdata to zip file
        As_repository = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        ' The file name starts with today's date as formatted by Date_format_fn, so calls on the
        ' same day reuse one name and the older zip is deleted first.
        As_repository = As_repository & "\" & Date_format_fn(Date.Today, False)
        As_repository = As_repository & " GalnoTor Systems appdata.zip"

        '       test for existing repository and kill it
        If Dir(As_repository) <> "" Then
            Try
                This.Action = "Kill " & As_repository
                Kill(As_repository)
            Catch ex As System.Exception
                This.Error_description = ex.Message
            End Try
        End If

        ' Dir is checked again because a failed delete leaves the file in place, and
        ' ZipFile.CreateFromDirectory throws when the destination file already exists.
        If Dir(As_repository) = "" Then
            Try
                This.Action = "Zip " & As_repository
                System.IO.Compression.ZipFile.CreateFromDirectory(tPath, As_repository)
                Compression_fn = As_repository
            Catch ex As System.Exception
                This.Error_description = ex.Message
            End Try
        End If

L0:
    End Function

    Public Sub Registration()
        '   purpose: registration stuff
        '
        Dim This As Declarations_common.udtLocals = Nothing

        ' On a development machine registration is forced on with no logging or prompts;
        ' Preferences_changed is raised only when this actually flips the flag.
        If uMachine.Development_machine Then
            If uReg.Registered = False Then
                uUser.Preferences_changed = True
            End If
            uReg.Registered = True
            This.Success = udtBoolean_extended.True_
        Else
            This.Subr = "Registration"

            '	initialize if new operation
            This.Status = "Initiation"
            Log_write(This, 0, False)

            '	initialization
            This.Action = "Main start"

            If uReg.Registered = True Then
                ' For a registered user the only action is hiding the menu item for entering a
                ' registration code.
                frmMain.Enter_registration_code_tool_strip_menu_item_visibility(False)
                This.Success = udtBoolean_extended.True_
            Else
                '	if free trial for some time then update status message as appropriate
                If uReg.Trial_30_day Or uReg.Trial_30_day_from_date <> Nothing Then
                    If uApp.Debug Then This.Msg = DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today)
                    If DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today) >= 20 And DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today) < 30 Then
                        If uReg.Trial_30_day_20_days_notified = True Then
                            '   nada
                        Else
                            ' Both the 20-day notice flag and uReg.Message_reported stop the
                            ' warning from repeating; the prompt is also skipped while
                            ' uDialogue.Prompt already holds the same text.
                            If uReg.Message_reported = False Then
                                This.Msg = uApp.App_name & " is not registered."
                                Speak_it(uOp.Subr, This.Msg, 2)
                                uOp.Subr = This.Subr

                                This.Msg = This.Msg & vbCrLf
                                This.Msg = This.Msg & "Your 30 day trial is nearing expiration. Please enter a registration code in order to continue to use " & uApp.Short_name & "." & vbCrLf
                                This.Msg = This.Msg & "This can be entered here, or in the Help menu."
                                If uDialogue.Prompt <> This.Msg Then
                                    Call Inputbox_LIS_top(This.Msg, "", uOp.Subr)
                                    uOp.Subr = This.Subr
                                End If
                                This.Success = udtBoolean_extended.True_
                                ' While a dialogue is still open the answer is not available yet,
                                ' so the routine leaves through L0 and the response is handled on
                                ' a later pass.
                                If uDialogue.Active = True Then
                                    '	dialogue
                                    GoTo L0
                                End If
                                ' An empty answer records that the 20-day notice was given and
                                ' stores today's date under Reg_30_day_trial_from_date; any text
                                ' is passed to Register. This branch reads uDialogue.Response_str,
                                ' while the expiry branch reads uOp.Result.
                                If uDialogue.Response_str = "" Then
                                    uReg.Trial_30_day_20_days_notified = True
                                    uUser.Preferences_changed = True
                                    Call Preferences_write_one("Reg_30_day_trial_from_date", Date.Today)
                                Else
                                    '	assume it is a registration code and test it
                                    Call Register(uDialogue.Response_str)
                                End If
                                uOp.Subr = This.Subr
                            End If
                        End If
                    Else
                        If DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today) >= 30 Then
                            If uReg.Message_reported = False Then
                                This.Msg = "Your 30 day trial has expired."

                                Call Speak_it(uOp.Subr, This.Msg, 2)
                                uOp.Subr = This.Subr

                                This.Msg = This.Msg & vbCrLf

                                This.Msg = This.Msg & "Please enter a registration code " &
                                    "in order to continue to use " & uApp.Short_name & "." & vbCrLf

                                This.Msg = This.Msg & vbCr & "To request a registration code, enter 'request'."
                                Call Inputbox_LIS_top(This.Msg, "", uOp.Subr)
                                uOp.Subr = This.Subr

                                This.Success = udtBoolean_extended.True_
                                If uDialogue.Active = True Then
                                    '	dialogue to continue
                                    GoTo L0
                                End If

                                '	user has indicated that a Reg. code is desired
                                If InStr(LCase(uOp.Result), "request") > 0 Then
                                    Call Registration_request()
                                Else
                                    '	assume it is a registration code and test it
                                    Call Register(uOp.Result)
                                End If
                            End If
                        End If
                    End If
                    ' The trial branch reports success whatever the day count or the answer was.
                    This.Success = udtBoolean_extended.True_
                Else
                    ' Without a trial, a user who has already been sent a code is asked for it; an
                    ' empty answer closes the main form.
                    If uReg.Code_sent = True Then
                        This.Msg = "Please enter a registration code to continue to use " & uApp.Short_name & "."
                        Call Speak_it(This.Subr, This.Msg, 0)
                        uOp.Subr = This.Subr
                        Call Inputbox_LIS_top(This.Msg, "", uOp.Subr)
                        uOp.Subr = This.Subr
                        If uDialogue.Active = True Then
                            GoTo L0
                        End If
                        If uOp.Result = "" Then
                            '	and exit
                            frmMain.Close()
                        Else
                            '	assume it is a registration code and test it
                            Call Register(uOp.Result)
                        End If
                    Else
                        ' Reached only when no trial is flagged and the start date holds the
                        ' default Date value, so the day count from it is far above 30 and
                        ' Registration_request runs whatever uReg.Code holds.
                        If uApp.Debug Then This.Msg = DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today)
                        If uReg.Code = "" Or DateDiff(DateInterval.Day, uReg.Trial_30_day_from_date, Date.Today) >= 30 Then
                            Call Registration_request()
                            uOp.Subr = This.Subr
                            ' Success here follows uOp.Success as Registration_request left it.
                            If uOp.Success Then
                                This.Success = udtBoolean_extended.True_
                            End If
                        Else
                            This.Success = udtBoolean_extended.True_
                        End If
                    End If
                End If
            End If
L0:
            '	check completion
            This.Action = "Ender full"

            If This.Status = "Cancelled" Or This.Status = "Failed" Then
                This.Status = "Failed"
                This.Success = udtBoolean_extended.False_
            Else
                This.Status = "Completion"
            End If

            ' This check has no step counts, so the verdict rests on the error count, status, the
            ' local success flag, uOp.Event_, uError.Number and termination.
            If This.Error_count > 0 Or This.Status = "Cancelled" Or This.Status = "Failed" Or This.Success = udtBoolean_extended.False_ Or
                uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                This.Success = udtBoolean_extended.False_
            Else
                This.Success = udtBoolean_extended.True_
            End If

            Log_write(This, 0, False)

            ' The status label is cleared unless its text already contains "registered", which
            ' keeps a registration message visible.
            If InStr(frmMain.ToolStripStatusLabel1.Text, "registered") = 0 Then
                frmMain.Statuslabel1_set("", False)
            End If
        End If

        ' Both branches end here, so uOp.Subr is cleared and uOp.Success set on the
        ' development-machine path too.
        uOp.Subr = ""

        If This.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
    End Sub

    Public Sub Registration_request()
        '   purpose: allow and request for registration to be sent
        '   do not notify user in any way - the system is handling this stuff quietly behind the scenes
        '
        Dim This As Declarations_common.udtLocals = Nothing

        Dim As_spoken As String = ""

        ' Gets a code from Registration_code_fn into uReg.Code and then, unless a dialogue is
        ' pending, sends the request email; each step reports through uOp.Success and uOp.Event_,
        ' which are tested after each call.
        This.Subr = "Registration request"

        '   this operation
        uOp.Subr = This.Subr
        uOp.Called_from = This.Subr

        uReg.Code = Registration_code_fn()
        ' uOp.Subr is restored after the call so the checks and the log that follow run under this
        ' routine's name.
        uOp.Subr = This.Subr

        If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Then
            Stop
            This.Error_count = This.Error_count + 1
            This.Status = "Failed"
            This.Success = udtBoolean_extended.False_
        Else
            uOp.Success = False
            ' A pending dialogue ends the routine early as a success, and the email is not sent on
            ' this pass.
            If uDialogue.Active Then
                This.Success = udtBoolean_extended.True_
                GoTo L0
            End If

            ' Smtp_working is set True before every send, whatever an earlier send left in it.
            uApp.Email_udt.Smtp_working = True

            '	Registration_request_email changes current UDT
            This.Action = "Call Registration request email"
            Call Registration_request_email()
            uOp.Subr = This.Subr
            ' An empty uReg.Code after the email step also counts as failure.
            If uOp.Event_ = "" Or Not uOp.Success Or uApp.Terminating > 0 Or uReg.Code = "" Then
                Stop
                This.Error_count = This.Error_count + 1
                This.Status = "Failed"
                This.Success = udtBoolean_extended.False_
            Else
                uOp.Success = False
            End If
        End If

        If This.Error_count <> 0 Or This.Status = "Cancelled" Or This.Status = "Failed" Or
            uOp.Event_ = "" Then
            ' Failures are also written to the diagnostic text box and raise uError.Count toward
            ' the Infinite_loop limit.
            Stop
            This.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1
            If This.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(This)
            frmMain.txtDiagnostic_result_append(This.Subr & " check cancelled." & vbCrLf)
        End If
L0:
        '	check completion
        If This.Status <> "Failed" Then
            This.Status = "Completion"
        End If

        If This.Error_count > 0 Or This.Status = "Cancelled" Or This.Status = "Failed" Or This.Success = udtBoolean_extended.False_ Or
            uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            This.Success = udtBoolean_extended.False_
            frmMain.txtDiagnostic_result_append(This.Subr & " check failed.")
        Else
            This.Success = udtBoolean_extended.True_
            frmMain.txtDiagnostic_result_append(This.Subr & " check completion." & vbCrLf)
        End If

        Log_write(This, 0, False)
        uOp.Subr = This.Subr

        uOp.Subr = ""

        ' The sent message is shown on every path; on failure Statuslabel1_failed is called right
        ' after it.
        frmMain.Statuslabel1_set("Registration request sent.", False)

        If This.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(This.Subr)
        End If
    End Sub
End Module
