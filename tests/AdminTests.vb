Imports Xunit

Public Class AdminTests
    Private Shared Function Main() As Global.Template.frmMain
        Return Global.Template.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>Help > Administrator login..., then the user name and password typed and each box
    ''' left (LostFocus enables Okay); gives whether Okay was enabled, then clicks it when it was.</summary>
    Private Shared Function Log_in(program As Driver, user_name As String, password As String) As Boolean
        Return CBool(program.Eval(Function(pair)
                                      Dim typed = CType(pair, String())
                                      Main().AdministratorLoginToolStripMenuItem.PerformClick()
                                      Main().txtPw_username.Focus()
                                      Main().txtPw_username.Text = typed(0)
                                      If Main().txtPw_password.Focus() Then Main().txtPw_password.Text = typed(1)
                                      Main().btnPw_cancel.Focus()
                                      Dim enabled = Main().btnPw_okay.Enabled
                                      If enabled Then Main().btnPw_okay.PerformClick()
                                      Return enabled
                                  End Function, {user_name, password}))
    End Function

    ' Issue 12: a wrong pair fails with the message; the pair the code's own decryption of its
    ' stored values gives logs in (the registration menu item shown); "logout" logs out; an empty
    ' user name leaves Okay disabled; each returns to the last tab.
    <Fact>
    Public Sub Administrator_login_and_logout()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Dim status = Function() CStr(program.Eval(Function() Main().ToolStripStatusLabel1.Text & " " & Main().tabControl_main.SelectedTab.Name & " " & uOp.Administer))

            Assert.True(Log_in(program, "admin", "wrong"))
            Assert.Equal("Template: Administration login attempt failed. tabHome False", status())

            Assert.True(Log_in(program, "<ENCRYPTED_ADMIN_USERNAME>", "<ENCRYPTED_ADMIN_PASSWORD>"))
            Assert.Equal("Template: Administrator successfully logged in. tabHome True", status())
            Assert.True(CBool(program.Eval(Function() Main().EnterRegistrationCodeToolStripMenuItem.Available AndAlso Not uReg.Registered)))

            Assert.True(Log_in(program, "logout", ""))
            Assert.Equal("Template: Administrator successfully logged out. tabHome False", status())

            Assert.False(Log_in(program, "", "<ENCRYPTED_ADMIN_PASSWORD>"))
            program.Run(Sub() Main().btnPw_cancel.PerformClick())
            Assert.Equal("tabHome False", CStr(program.Eval(Function() Main().tabControl_main.SelectedTab.Name & " " & uOp.Administer)))
        End Using
    End Sub
End Class
