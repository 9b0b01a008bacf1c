Module Email_Smtp

  Public Const cEmail_smtp_version As Date = #5/23/2021#

  '================================================================================================================================================
  '================================================================================================================================================

  Sub Email_smtp_test()

    Dim Locals As udtLocals

    Stop

    uOp.Subr = "Email smtp test"
    uOp.Called_from = uOp.Subr

    ' Forces the real send path, which is otherwise skipped while Smtp_working is False.
    uApp.Email_udt.Smtp_working = True
    uApp.Email_udt.Recipient_address = "test.recipient@mail.example"            ' Supply info for test email.
    uApp.Email_udt.Subject = "Test subject."
    uApp.Email_udt.Body = "Test body."
    uApp.Email_udt.Attachment_loc = Nothing

    If Not Email_smtp_send_fn() Then

      Stop
      Locals.Status = "Failed"
      Locals.Success = udtBoolean_extended.False_

    End If

    If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then

      Locals.Status = "Failed"
      Locals.Success = udtBoolean_extended.False_

    Else

      Locals.Status = "Completion"

    End If

    Log_write(Locals, 0, False)

    uOp.Subr = "Email smtp test"
    uOp.Called_from = ""

    uOp.Subr = ""

  End Sub

  '================================================================================================================================================
  '  Initiate (or Re-initiate if it's already working once) the SMTP client
  '================================================================================================================================================

  Public Function Email_smtp_send_fn() As Boolean

    ' Declare function variables

    Dim Error_ As udtError
    Dim Locals As New udtLocals
    Dim n As Integer

    '  Set function variables

    Locals.Subr = "Email smtp send"
    Locals.Status = "Initiation"

    Email_smtp_send_fn = False

    '  Bypass function for the development computer and initial product launch

    If uMachine.Name = "DEV-WORKSTATION.example" Or uApp.App_name = "GalnoTor Systems Server" Then

      uOp.Success = True
      ' Reports success without sending anything on the development machine or the named server
      ' app.
      Email_smtp_send_fn = True

    ElseIf Not uApp.Email_udt.Smtp_working Then

      ' This is first time through or last time there was an issue.
      ' Therefore, just set the done variable and leave

      Locals.Success = udtBoolean_extended.True_

    Else

      '-----------------------------------------------------------------------------------------------
      '  Test the prerequisites for an smtp connection
      '-----------------------------------------------------------------------------------------------

      Error_.Description = Nothing
      Error_.Message = Nothing

      Log_write(Locals, 0, False)                                               ' Write current details to the log

      uOp.Subr = Locals.Subr

      Locals.Status = ""
      Locals.Action = "Test email structure"

      ' Continue_ becomes True only when a sender address is set; each later check can only clear
      ' it, so all four fields must be non-empty. The password may be empty: a server that takes
      ' mail without a login needs none.
      If uApp.Email_udt.From_address <> "" Then Locals.Continue_ = True
      If uApp.Email_udt.Smtp_server = "" Then Locals.Continue_ = False
      If uApp.Email_udt.Recipient_address = "" Then Locals.Continue_ = False
      If uApp.Email_udt.Subject = "" Then Locals.Continue_ = False

      If Locals.Continue_ Then

        '-----------------------------------------------------------------------------------------------
        '  Prepare user name and password for the smtp client
        '-----------------------------------------------------------------------------------------------

        Locals.Action = "Call Prepare Email_message"

        uApp.Email_udt.Prepare_Email_message()

        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Then

          Stop

          Locals.Error_count += 1
          Locals.Status = "Failed"

          Locals.Success = udtBoolean_extended.False_

        Else

          ' Cleared here so uOp.Success is decided only by Locals.Success at the end.
          uOp.Success = False

          '-----------------------------------------------------------------------------------------------
          '  Initiate the email smtp client
          '-----------------------------------------------------------------------------------------------

          Dim New_message As System.Net.Mail.MailMessage = uApp.Email_udt.Email_message

          Locals.Action = "Form smtp structure"
          Dim Smtp_client As System.Net.Mail.SmtpClient = uApp.Email_udt.Smtp_client

          n = 0

          Do

            Locals.Action = "Send the message"

            Try

              Smtp_client.Send(uApp.Email_udt.Email_message)                       ' Send the message

              Email_smtp_send_fn = True                                            ' If no error, if successful

            Catch ex As Exception

              Locals.Error_description = ex.Message

              If Not IsNothing(ex.InnerException) Then

                ' The full inner exception text is kept, while the outer message goes to
                ' Locals.Error_description.
                Error_.Description = ex.InnerException.ToString()

              End If

              ' I forgot what problem this was for. Possibly only in Windows forms.
              ' Not used in console environment yet. Maybe never is.
              If uOp.Called_from <> "Preferences load" Then

                Internet_connection_check(uApp.Email_udt.Smtp_server)

                uOp.Subr = Locals.Subr                           ' Internet_connection_check resets uOp.Subr.

              End If

            End Try

            '  Repeat to ensure smtp has time to initiate

            If Email_smtp_send_fn Or n = 3 Then Exit Do

            ' n runs 0 to 3, so the send is tried up to four times before giving up.
            n += 1

          Loop

          '-----------------------------------------------------------------------------------------------
          '  Check that things worked
          '-----------------------------------------------------------------------------------------------

          Smtp_client = Nothing
          New_message = Nothing

          If Email_smtp_send_fn Then

            Locals.Success = udtBoolean_extended.True_

          Else

            '  Notify the user, stop the routine running, and leave

            Error_.Message = "Failure sending email. Please check that this computer is connected to the internet."

            frmMain.Statuslabel1_set(Error_.Message, True)

          End If

          uApp.Email_udt.Smtp_working = Email_smtp_send_fn                        ' Records whether the smtp connection worked

        End If

      End If

      ' This can mark the run failed even after a successful send; the function's return value
      ' stays True.
      If Locals.Error_count <> 0 Or uError.Number <> 0 Then

        Stop

        Locals.Success = udtBoolean_extended.False_

      End If

    End If

    ' Exit subroutine

    If Not Email_smtp_send_fn Then

      Stop
      ' While Smtp_working is False, later calls take the skip branch and send nothing until
      ' something sets it True again, as the test routine does.
      uApp.Email_udt.Smtp_working = False

    End If

    If Locals.Action <> "Cancelled" Then

      Locals.Action = "Completion"

    End If

    ' A closing log entry is written only when uOp.Subr still names this routine, which the bypass
    ' branch never sets.
    If uOp.Subr = Locals.Subr Then

      If Email_smtp_send_fn Then
        Locals.Success = udtBoolean_extended.True_
      End If

      Log_write(Locals, 0, False)

    End If

    ' This also clears the failure message set above, and failures are then shown through
    ' Statuslabel1_failed.
    frmMain.Statuslabel1_set("", True)

    ' On the skip branch Locals.Success is True, so uOp.Success is True even though the function
    ' returns False.
    If Locals.Success = udtBoolean_extended.True_ Then

      uOp.Success = True

    Else

      uOp.Success = False
      frmMain.Statuslabel1_failed(Locals.Subr)

    End If

  End Function

End Module
