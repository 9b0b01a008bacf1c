''' <summary>
''' Downloads a file over FTP to a local path, recording progress and outcome in the shared uOp,
''' uCrypt and uError state. Ftp_download_prep fills in missing credentials, puts a fixed remote
''' folder in front of a bare file name, then calls Ftp_download. Ftp_download downloads only when
''' the destination is absent and then checks that the file exists. Any runtime error goes through
''' one handler, which counts it and may retry the download. At the end the handler copies the
''' success flag into uOp.Success.
''' </summary>
Module Ftp_common

    Public Const cFtp_common_version As Date = #4/8/2021#
    Public Sub Ftp_download_prep(ByRef tFile As udtFile)
        uOp.Subr = "Ftp download preparation"
        uCrypt.Test = False
        ' Credentials are filled only when empty, so values stored by an earlier call are reused.
        If uCrypt.User_name = "" Then
            uCrypt.User_name = clsEncrypt.Encrypt_it_fn("<FTP_USER_NAME>", False, 0)
        End If
        If uCrypt.Password = "" Then
            uCrypt.Password = clsEncrypt.Encrypt_it_fn("<FTP_PASSWORD>", False, 0)
        End If
        uOp.Subr = "Ftp download preparation"
        ' InStr returns 0 when "ftp" appears nowhere, so "setup.zip" gets the fixed folder URL
        ' prepended, while a source already containing "ftp" is used as given.
        If InStr(tFile.Copy_source, "ftp") = 0 Then
            tFile.Copy_source = "ftp://ftp.files-host.example/public_html/download/resources/" & tFile.Copy_source
        End If

        Ftp_download(tFile, uCrypt.User_name, uCrypt.Password)
        uOp.Subr = "Ftp download preparation"

        uOp.Subr = ""
    End Sub
    Public Sub Ftp_download(ByRef tFile As udtFile, ByVal tUser_name As String, ByVal tPw As String)
        Dim uL As New udtLocals
        Stop
        Dim tOverwrite As Boolean = False
        On Error GoTo Error_handler

        uL.Subr = "Ftp download"

        ' Dir returns "" for a missing path, so an existing destination is never downloaded over
        ' and counts as a failure.
        If Dir(tFile.Copy_destination) = "" Then
            ' The seventh argument is overwrite, so tOverwrite decides whether the file may be
            ' replaced; the connection timeout is 100 seconds.
            My.Computer.Network.DownloadFile(tFile.Copy_source, tFile.Copy_destination, tUser_name, tPw, True, 100000, tOverwrite, FileIO.UICancelOption.DoNothing)
            uL.Success = udtBoolean_extended.True_
        Else
            Stop
            uL.Success = udtBoolean_extended.False_
        End If
        uL.Action = "Check it"
        ' This second check confirms that the download actually created the file.
        If Dir(tFile.Copy_destination) = "" Then
            Stop
            uL.Error_count += 1
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_
        Else
            uL.Success = udtBoolean_extended.True_
        End If

        uL.Action = "Main start"
' Normal flow also falls into this handler, where Err.Number 0 leaves only the final copy to
' uOp.Success.
Error_handler:

        uL.Error_number = Err.Number
        uL.Error_description = Err.Description
        uL.Error_source = Err.Source

        Select Case Err.Number
            Case 0    ' No error
            Case Else
                uL.Error_count += 1
                uL.Success = udtBoolean_extended.False_
                uError.Count += 1
                uError.Last_error_sub = uL.Subr

                If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                    Infinite_loop(uL)
                End If

                If uApp.Terminating = 0 Then
                    Select Case uL.Error_number
                        Case 5    ' Invalid procedure call or argument 
                            If InStr(Err.Description, "Access to the path") > 0 And InStr(Err.Description, "denied") > 0 Then
                                Stop
                                GoTo Next_step
                            End If
                            ' Resume re-runs the faulting DownloadFile statement, now with
                            ' tOverwrite True.
                            If InStr(Err.Description, "The remote server returned an error") > 0 Then
                                Error_clear(uL, False)
                                tOverwrite = True
                                Resume

Next_step:

                            End If
                            If Err.Description = "An exception occurred during a WebClient request." Then
                                Stop
                                GoTo Next_step_too
                            End If
                            Stop
                            Error_display(uL)
                            GoTo Next_step_too
Next_step_too:

                        ' Resume Next continues at the statement after the one that raised the
                        ' error.
                        Case 57
                            Stop
                            Resume Next

                        Case Else
                            Stop
                            Error_display(uL)
                    End Select
                End If
        End Select

        uOp.Subr = ""
        ' Any value other than True_ yields False.
        If uL.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
End Module
