Imports Xunit

Public Class AdminTests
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

    ' The placeholders of the code's hidden values, or any other pair, are refused
    ' with the message, and so is an empty pair (the hidden values do not decrypt here); "logout"
    ' logs out; an empty password leaves Okay disabled; each returns to the last tab and keeps its
    ' message.
    <Fact>
    Public Sub Administrator_login_is_refused_and_logout_works()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            ' Settings, then Cancel: Home is the last tab, where the login returns.
            program.Run(Sub()
                            Main().SettingsToolStripMenuItem.PerformClick()
                            Main().btnSettings_cancel.PerformClick()
                        End Sub)
            Dim status = Function() CStr(program.Eval(Function() Main().ToolStripStatusLabel1.Text & " " & Main().tabControl_main.SelectedTab.Name & " " & uOp.Administer))

            For Each pair In {({"admin", "wrong"}), ({"<ENCRYPTED_ADMIN_USERNAME>", "<ENCRYPTED_ADMIN_PASSWORD>"}), ({"logout", ""})}
                Assert.True(Log_in(program, pair(0), pair(1)))
                If pair(0) = "logout" Then
                    Assert.Equal("Template: Administrator successfully logged out. tabHome False", status())
                Else
                    Assert.Equal("Template: Administration login attempt failed. tabHome False", status())
                End If
            Next

            ' "logout" enables Okay; the user name then emptied leaves an empty pair.
            program.Run(Sub()
                            Main().AdministratorLoginToolStripMenuItem.PerformClick()
                            Main().txtPw_username.Text = "logout"
                            Main().txtPw_password.Focus()
                            Main().txtPw_username.Text = ""
                            Main().btnPw_okay.PerformClick()
                        End Sub)
            Assert.Equal("Template: Administration login attempt failed. tabHome False", status())

            Assert.False(Log_in(program, "admin", ""))
            program.Run(Sub() Main().btnPw_cancel.PerformClick())
            Assert.Equal("tabHome False", CStr(program.Eval(Function() Main().tabControl_main.SelectedTab.Name & " " & uOp.Administer)))
        End Using
    End Sub
End Class
