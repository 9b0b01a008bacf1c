Imports System.IO
Imports Xunit

''' <summary>What tests of every job share: a new user's start, and reading the memory and the mail.</summary>
Public Module Started
    ''' <summary>The program's main window.</summary>
    Public Function Main() As Global.Template.frmMain
        Return Global.Template.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>Starts the program on the machine's fresh profile as a new user: the start asks for
    ''' the email address, the user types it and clicks Okay, and the start goes on to its end.</summary>
    Public Function Start_new_user(machine As Machine, Optional email As String = Nothing) As Driver
        Dim program = machine.Start()
        Assert.True(CBool(program.Eval(Function() uDialogue.Active AndAlso InStr(uDialogue.Prompt, "email address") > 0)), program.Report())
        Answer(program, If(email, "user" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"))
        Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())
        Return program
    End Function

    ''' <summary>Types an answer into the top dialogue and clicks its Okay button.</summary>
    Public Sub Answer(program As Driver, text As String)
        program.Eval(Function(t)
                         Global.Template.My.MyProject.Forms.frmMain.Top_dialogue_txtResponse.Text = CStr(t)
                         Global.Template.My.MyProject.Forms.frmMain.Top_dialogue_okay_button.PerformClick()
                         Return Nothing
                     End Function, text)
    End Sub

    ''' <summary>The first column of a query on the profile's memory file.</summary>
    Public Function Memory(machine As Machine, sql As String) As List(Of Object)
        Dim rows As New List(Of Object)
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(machine.Profile, "GalnoTor Systems", "LIS_memory.mdb"))
            c.Open()
            Using r = New Mono.Data.Sqlite.SqliteCommand(sql, c).ExecuteReader()
                While r.Read() : rows.Add(r(0)) : End While
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>The text of the program's log file for this year.</summary>
    Public Function Text_log(machine As Machine) As String
        Return File.ReadAllText(Path.Combine(machine.Profile, "GalnoTor Systems", "Template", "Template log " & Now.Year & ".txt"))
    End Function

    ''' <summary>The messages the local mail service kept that hold the text.</summary>
    Public Function Mail_holding(text As String) As List(Of String)
        Dim dir = If(Environment.GetEnvironmentVariable("TEMPLATE_MAIL_DIR"), "/tmp/template-mail")
        Return Directory.GetFiles(dir, "*.eml").Select(Function(f) File.ReadAllText(f)).Where(Function(m) m.Contains(text)).ToList()
    End Function
End Module

Public Class StartTests
    ' A new user's start comes up ready with the wizard, the main form's tabs and icons
    ' (its resources); the session is logged in the text
    ' log and the memory; the registration request reaches support; the second start asks for
    ' nothing and is in the trial. (Welcome back follows an exit: see ExitTests.)
    <Fact>
    Public Sub New_user_start_and_second_start()
        Using machine As New Machine()
            Dim email = "start" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Dim program = Start_new_user(machine, email)
            Assert.Equal("tabFirst_run_wizard", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_top.SelectedTab.Name)))
            Assert.StartsWith("First run wizard step 1 of 5.", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.txtFRW.Text)))
            Assert.Equal("Home", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab.Text)))
            Assert.Equal("Home About Diagnostic Password Memory Query Settings System Information Music Play Bot", CStr(program.Eval(Function() String.Join(" ", Global.Template.My.MyProject.Forms.frmMain.tabControl_main.TabPages.Cast(Of System.Windows.Forms.TabPage)().Select(Function(t) t.Text)))))
            Assert.True(CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.Icon IsNot Nothing AndAlso Global.Template.My.MyProject.Forms.frmMain.NotifyIcon1.Icon IsNot Nothing)))
            Assert.Contains("Template session begin", Text_log(machine))
            Assert.Single(Memory(machine, "SELECT Action FROM Template_log WHERE Action LIKE 'Template session begin%'"))
            Dim request = Assert.Single(Mail_holding(email))
            Assert.Contains("support@velnevel.example", request)
            Assert.Contains("Submision code:", request)

            program = machine.Start()
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())
            Assert.True(CBool(program.Eval(Function() uReg.Trial_30_day_from_date = Date.Today AndAlso Not uReg.Registered)))
            Assert.Equal(2, Memory(machine, "SELECT Action FROM Template_log WHERE Action LIKE 'Template session begin%'").Count)
        End Using
    End Sub
End Class
