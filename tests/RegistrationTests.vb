Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class RegistrationTests
    Private Shared Function Status(program As Driver) As String
        Return CStr(program.Eval(Function() Main().ToolStripStatusLabel1.Text))
    End Function

    ' Settings > Request Registration mails support the submission (again, after the
    ' start's); after a restart, a wrong code from Help > Enter registration code is refused with
    ' the code's message, which stays in status 1 from the first time, the help pane back beside the
    ' wizard's step 1, and so is one from
    ' Settings (frmDialogue); the program stays unregistered and the Settings label shows the trial.
    <Fact>
    Public Sub Request_is_mailed_and_wrong_codes_are_refused()
        Using machine As New Machine()
            Dim email = "reg" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Dim program = Start_new_user(machine, email)
            program.Run(Sub()
                            Main().SettingsToolStripMenuItem.PerformClick()
                            Main().btnSettings_request_registration.PerformClick()
                        End Sub)
            Assert.Equal("Template: Registration request sent.", Status(program))
            Dim code = CStr(program.Eval(Function() uReg.Code))
            Dim request = Mail_holding(email).Last(Function(m) m.Contains("Submision code: " & code & "."))
            Assert.Equal(2, Mail_holding(email).Count)
            For Each field In {"Machine name: ", "Motherboard id: ", "User: ", "Email: " & email, "Software: Template"}
                Assert.Contains(field, request)
            Next
            Assert.Contains("This is a trial. You have 30 days from " & Date.Today.ToShortDateString(), CStr(program.Eval(Function() Main().lblSettings_registration_status.Text)))

            ' Settings' Okay keeps the email for the next start.
            program.Run(Sub() Main().btnSettings_okay.PerformClick())
            program = machine.Start()
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())
            program.Run(Sub() Main().EnterRegistrationCodeToolStripMenuItem.PerformClick())
            Assert.True(CBool(program.Eval(Function() uDialogue.Active AndAlso uDialogue.Prompt = "Please enter a registration code.")))
            Answer(program, "ABCD-1234-EF56")
            Assert.StartsWith("Your registration submission failed.", Status(program))
            Assert.True(CBool(program.Eval(Function() Main().txtCon_help.Visible)), "The help pane is not back after the dialogue.")

            program.Run(Sub()
                            Main().SettingsToolStripMenuItem.PerformClick()
                            Main().ToolStripStatusLabel1.Text = ""
                        End Sub)
            program.Run(Sub() Main().BeginInvoke(New MethodInvoker(Sub() Main().btnSettings_enter_registration_code.PerformClick())))
            Dim until = Now.AddSeconds(10)
            While Not CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmDialogue.Visible)) AndAlso Now < until
                Threading.Thread.Sleep(100)
            End While
            program.Run(Sub()
                            Global.Template.My.MyProject.Forms.frmDialogue.txtDialogue_response.Text = "1234-5678-9ABC"
                            Global.Template.My.MyProject.Forms.frmDialogue.btnDialogue_okay_button.PerformClick()
                        End Sub)
            Threading.Thread.Sleep(500)
            Assert.StartsWith("Your registration submission failed.", Status(program))

            Assert.True(CBool(program.Eval(Function() Not uReg.Registered AndAlso Main().EnterRegistrationCodeToolStripMenuItem.Available)))
            Assert.Empty(Memory(machine, "SELECT Id FROM Preference WHERE Registered"))
        End Using
    End Sub

    ' With no email kept, Request asks for it; with no mail server (after a restart) the request
    ' can't be mailed: the message, the support address on the clipboard and the submission
    ' written to "<Documents>\Template registration submission.txt"; the label still shows the trial.
    <Fact>
    Public Sub Request_that_cannot_be_mailed_is_written_to_a_file()
        Using machine As New Machine()
            Dim email = "nomail" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Start_new_user(machine, email)
            Memory(machine, "UPDATE Preference SET Reg_email = NULL")
            Dim server = Environment.GetEnvironmentVariable("TEMPLATE_SMTP_SERVER")
            Environment.SetEnvironmentVariable("TEMPLATE_SMTP_SERVER", "mail.invalid")
            Try
                Dim program = machine.Start()
                Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())
                program.Run(Sub()
                                Main().SettingsToolStripMenuItem.PerformClick()
                                Main().btnSettings_request_registration.PerformClick()
                            End Sub)
                Assert.Contains("Please enter your email address", CStr(program.Eval(Function() uDialogue.Prompt)))
                Answer(program, email)
                Assert.Equal("Registration request failed.", Status(program))
                Assert.Contains("please email the following file to " & vbCr & "support@velnevel.example", CStr(program.Eval(Function() uDialogue.Prompt)).ToLower())
                Assert.Equal("support@velnevel.example", CStr(program.Eval(Function() Clipboard.GetText())))
                Dim file = CStr(program.Eval(Function() uUser.My_dox & "\Template registration submission.txt")).Replace("\", "/")
                Assert.Contains("Email: " & email & ".", IO.File.ReadAllText(file))
                Assert.Contains("This is a trial.", CStr(program.Eval(Function() Main().lblSettings_registration_status.Text)))
                Assert.Single(Mail_holding(email))
            Finally
                Environment.SetEnvironmentVariable("TEMPLATE_SMTP_SERVER", server)
            End Try
        End Using
    End Sub
End Class
