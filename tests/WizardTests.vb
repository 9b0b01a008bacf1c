Imports System.Windows.Forms
Imports Xunit

Public Class WizardTests
    ' A new user's start shows step 1 of 5; Next, Enter and Back give steps 2, 3 and 2, each
    ' kept in the memory, and a restart resumes there; step 4's button reads "&Show me", then
    ' "&Start"; Start hides the wizard, selects Home and stores the completion, so the next start
    ' shows no wizard; View > First run wizard... brings it back at step 1.
    <Fact>
    Public Sub Wizard_steps_are_kept_and_Start_completes_it()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Assert.Equal("First run wizard step 1 of 5." & vbCrLf & "Step 1, initial introduction to Template.", Wizard(program))
            Press(program, "Next") : Assert.StartsWith("First run wizard step 2 of 5.", Wizard(program))
            Press(program, "Enter") : Assert.StartsWith("First run wizard step 3 of 5.", Wizard(program))
            Press(program, "Back") : Assert.StartsWith("First run wizard step 2 of 5.", Wizard(program))
            Assert.Equal(2, CInt(Memory(machine, "SELECT First_run_wizard_step FROM Preference")(0)))

            program = machine.Start()
            Assert.StartsWith("First run wizard step 2 of 5.", Wizard(program))
            Press(program, "Next") : Press(program, "Next")
            Assert.Equal("&Show me", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.btnFirst_run_next.Text)))
            Press(program, "Next")
            Assert.Equal("&Start", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.btnFirst_run_next.Text)))
            Press(program, "Next")
            Assert.Equal("(hidden)", Wizard(program))
            Assert.Equal("tabHome", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab.Name)))
            Assert.True(CBool(Memory(machine, "SELECT First_run_wizard_completed FROM Preference")(0)))

            program = machine.Start()
            Assert.Equal("(hidden)", Wizard(program))
            program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.FirstRunWizardToolStripMenuItem.PerformClick())
            Assert.StartsWith("First run wizard step 1 of 5.", Wizard(program))
        End Using
    End Sub

    ' Once completed, the wizard opened again (here from the View menu on the Memory Query tab,
    ' where Form_minimum_size has no case) is only hidden by Cancel, the help pane back in its
    ' place, and the program goes on;
    ' Settings > "Run First Run wizard." opens it again at step 1, kept in the memory.
    <Fact>
    Public Sub After_completion_Cancel_only_hides_the_wizard_and_Settings_reopens_it()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            For i = 1 To 5 : Press(program, "Next") : Next
            program.Run(Sub()
                            Dim f = Global.Template.My.MyProject.Forms.frmMain
                            f.tabControl_main.SelectedTab = f.tabMemory_query
                            f.FirstRunWizardToolStripMenuItem.PerformClick()
                        End Sub)
            Assert.StartsWith("First run wizard step 1 of 5.", Wizard(program))
            program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.btnFirst_run_cancel.PerformClick())
            Assert.Equal("(hidden)", Wizard(program))
            Assert.True(CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.txtCon_help.Visible)), "The help pane is not back.")
            Assert.Equal("Template: ready.", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel1.Text)))
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not Global.Template.My.MyProject.Forms.frmMain.IsDisposed)))
            Assert.False(CBool(Memory(machine, "SELECT First_run_wizard FROM Preference")(0)))

            program.Run(Sub()
                            Dim f = Global.Template.My.MyProject.Forms.frmMain
                            f.tabControl_main.SelectedTab = f.tabSettings
                            f.btnSettings_first_run_wizard.PerformClick()
                        End Sub)
            Assert.StartsWith("First run wizard step 1 of 5.", Wizard(program))
            Assert.Equal("True 1", String.Join(" ", CBool(Memory(machine, "SELECT First_run_wizard FROM Preference")(0)), Memory(machine, "SELECT First_run_wizard_step FROM Preference")(0)))
        End Using
    End Sub

    ''' <summary>The wizard's text, or "(hidden)" when its panel is collapsed.</summary>
    Private Shared Function Wizard(program As Driver) As String
        Return CStr(program.Eval(Function()
                                     Dim f = Global.Template.My.MyProject.Forms.frmMain
                                     Return If(f.top_split_container.Panel1Collapsed, "(hidden)", f.txtFRW.Text)
                                 End Function))
    End Function

    ''' <summary>Clicks the wizard's Next or Back button, or presses Enter on the form.</summary>
    Private Shared Sub Press(program As Driver, key As String)
        program.Eval(Function(k)
                         Dim f = Global.Template.My.MyProject.Forms.frmMain
                         Select Case CStr(k)
                             Case "Next" : f.btnFirst_run_next.PerformClick()
                             Case "Back" : f.btnFirst_run_back.PerformClick()
                             Case "Enter" : GetType(Form).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Keys.Enter})
                         End Select
                         Return Nothing
                     End Function, key)
    End Sub
End Class
