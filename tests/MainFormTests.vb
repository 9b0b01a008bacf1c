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

    ' Starts the program on a fresh profile and reports where the start got to. It fails while the
    ' start ends with a dialogue open (such as "Template failed to load fully and properly.").
    <Fact>
    Public Sub Start_on_a_fresh_profile()
        Using machine As New Machine()
            Dim program = machine.Start()
            Dim report = "Start on the fresh profile " & machine.Profile & ":" & vbLf & program.Report()
            Output.WriteLine(report)
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), report)
        End Using
    End Sub
End Class
