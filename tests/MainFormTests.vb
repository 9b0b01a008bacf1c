Imports System.Windows.Forms
Imports Xunit
Imports Xunit.Abstractions

Public Class MainFormTests
    Private ReadOnly Output As ITestOutputHelper

    Public Sub New(output As ITestOutputHelper)
        Me.Output = output
    End Sub

    ' Issue: the main form is created, InitializeComponent runs with the resources, and the main tab
    ' control holds its tabs.
    <Fact>
    Public Sub Main_form_is_created_with_its_resources_and_tabs()
        Using machine As New Machine()
            Dim program = machine.Start(show:=False)
            Dim tabs = CType(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text).ToArray()), String())
            Assert.Equal({"Home", "About", "Diagnostic", "Password", "Memory Query", "Settings", "System Information", "Music", "Play", "Bot"}, tabs)
            Assert.True(CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.NotifyIcon1.Icon IsNot Nothing)), "NotifyIcon1 has no icon")
            Assert.True(CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.Icon IsNot Nothing)), "frmMain has no icon")
        End Using
    End Sub
End Class
