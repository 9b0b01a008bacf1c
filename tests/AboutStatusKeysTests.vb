Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class AboutStatusKeysTests
    ''' <summary>A new user's start, then the first run wizard's Next until it is completed, so the
    ''' program is in its everyday state.</summary>
    Private Shared Function Start_past_wizard(machine As Machine) As Driver
        Dim program = Start_new_user(machine)
        For i = 1 To 6
            If CBool(program.Eval(Function() uUser.First_run_wizard_completed)) Then Exit For
            program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.btnFirst_run_next.PerformClick())
        Next
        Assert.True(CBool(program.Eval(Function() uUser.First_run_wizard_completed)), program.Report())
        Return program
    End Function

    ''' <summary>Raises a control's protected event method (OnMouseHover, OnKeyDown...), as Windows
    ''' Forms does when the mouse or the keyboard acts on it. Runs on the program's UI thread.</summary>
    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        c.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    Private Shared Sub Key(program As Driver, keyData As Keys)
        program.Eval(Function(k)
                         Raise(Global.Template.My.MyProject.Forms.frmMain, "OnKeyDown", New KeyEventArgs(CType(k, Keys)))
                         Return Nothing
                     End Function, keyData)
    End Sub

    Private Shared Function Selected_tab(program As Driver) As String
        Return CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab.Name))
    End Function

    ' Help > About shows this build's version; Okay goes back; a second visit works (no
    ' overlapping links, the caption does not grow); each link, and status label 3, hands its address
    ' to the browser stand-in.
    <Fact>
    Public Sub About_twice_and_its_links_reach_the_browser()
        Using machine As New Machine()
            Dim program = Start_past_wizard(machine)
            For visit = 1 To 2
                program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.AboutToolStripMenuItem.PerformClick())
                Assert.Equal("tabAbout", Selected_tab(program))
                Assert.Equal("About Template", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabAbout.Text)))
                program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.btnAbout_okay.PerformClick())
                Assert.Equal("tabHome", Selected_tab(program))
            Next
            Dim v = GetType(Global.Template.frmMain).Assembly.GetName().Version
            Assert.StartsWith("Application version: " & v.Major & "." & v.Minor & ", build number " & v.Build & ", build date ",
                              CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.lblAbout_version.Text)))
            Assert.Contains("Errors caught by the message loop: 0", program.Report())

            program.Run(Sub()
                            Dim f = Global.Template.My.MyProject.Forms.frmMain
                            For Each l In {f.lblAbout_link, f.lblAbout_email_support_link, f.lblAbout_support_web_page_link}
                                Raise(l, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(l.Links(0)))
                            Next
                            f.ToolStripStatusLabel3.PerformClick()
                        End Sub)
            Dim expected = {"www.kestrelworks.example", "Mailto:support@velnevel.example?subject=Support request.",
                            "https://forms.office.com/Pages/ResponsePage.aspx?id=YOUR_FORM_ID", "www.northwindsoftware.example"}
            Dim log = Path.Combine(machine.Profile, "browser.log"), opened As String() = {}
            For i = 1 To 100
                If File.Exists(log) Then opened = File.ReadAllLines(log)
                If opened.Length >= expected.Length Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(expected.OrderBy(Function(a) a), opened.OrderBy(Function(a) a))
        End Using
    End Sub

    ' Hovering the Settings Okay button shows its help and leaving restores the tab's; F1
    ' shows the F1 text; the wheel over the help box makes its font a point bigger.
    <Fact>
    Public Sub Context_help_hover_leave_F1_and_wheel()
        Using machine As New Machine()
            Dim program = Start_past_wizard(machine)
            Dim help = Function() CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.txtCon_help.Text))
            program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.SettingsToolStripMenuItem.PerformClick())
            Dim tab_help = help()
            Assert.StartsWith("This tab shows the options", tab_help)
            program.Run(Sub() Raise(Global.Template.My.MyProject.Forms.frmMain.btnSettings_okay, "OnMouseHover", EventArgs.Empty))
            Assert.StartsWith("Click the Okay button when you are happy with the settings", help())
            program.Run(Sub() Raise(Global.Template.My.MyProject.Forms.frmMain.btnSettings_okay, "OnMouseLeave", EventArgs.Empty))
            Assert.Equal(tab_help, help())
            Key(program, Keys.F1)
            Assert.StartsWith("GalnoTor Systems help is not accessed from the F1 key", help())
            Dim sizes = CType(program.Eval(Function()
                                               Dim t = Global.Template.My.MyProject.Forms.frmMain.txtCon_help, before = t.Font.Size
                                               Raise(t, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 120))
                                               Return New Single() {before, t.Font.Size}
                                           End Function), Single())
            Assert.Equal(Int(sizes(0)) + 1, sizes(1))
        End Using
    End Sub

    ' Ctrl+3 selects the third tab; Ctrl+PgUp and Ctrl+PgDn the next and previous tab, as the
    ' code has it: Ctrl+PgDn on the first wraps to the last and Ctrl+PgUp on the last to the first (under Mono KeyValue carries the Ctrl bit, so the keys are read by
    ' KeyCode); after a key's tab change status label 1 is back to ready, not "working...".
    <Fact>
    Public Sub Keys_select_tabs_with_wrap_around()
        Using machine As New Machine()
            Dim program = Start_past_wizard(machine)
            Key(program, Keys.Control Or Keys.D3)
            Assert.Equal(2, CInt(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedIndex)))
            Assert.Equal("Template: ready.", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel1.Text)))
            Key(program, Keys.Control Or Keys.D1)
            Key(program, Keys.Control Or Keys.PageDown)
            Assert.Equal(CInt(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.TabCount - 1)),
                         CInt(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedIndex)))
            Key(program, Keys.Control Or Keys.PageUp)
            Assert.Equal("tabHome", Selected_tab(program))
        End Using
    End Sub

    ' On the Memory Query tab with a result shown (status label 2 gives the records found),
    ' F5 clears the result and prepares the tab again; the status is ready afterwards.
    <Fact>
    Public Sub F5_on_memory_query_clears_its_result()
        Using machine As New Machine()
            Dim program = Start_past_wizard(machine)
            Dim result = CStr(program.Eval(Function()
                                               Dim f = Global.Template.My.MyProject.Forms.frmMain
                                               f.tabControl_main.SelectedTab = f.tabMemory_query
                                               f.cboMemory_query_subr.SelectedItem = "Form load, part 2"
                                               f.cboMemory_query_action.SelectedItem = "Start-up sequence completion."
                                               f.cboMemory_query_time.SelectedItem = "First time"
                                               Return f.txtMemory_query_result.Text
                                           End Function))
            Assert.NotEqual("", result)
            Assert.StartsWith("Records found: ", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel2.Text)))
            Key(program, Keys.F5)
            Assert.Equal("", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.txtMemory_query_result.Text)))
            Assert.Equal("tabMemory_query", Selected_tab(program))
            Assert.Equal("Template: ready.", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel1.Text)))
            Assert.Contains("Errors caught by the message loop: 0", program.Report())
        End Using
    End Sub
End Class
