Imports System.IO
Imports Xunit

''' <summary>Exit ends the process (End), so these tests run Template.exe as a child process on a
''' started machine's profile, under the test's Xvfb display, and drive its window with xdotool.</summary>
Public Class ExitTests
    ' After a move and a resize, Alt+F4 (File > Exit) ends the process with code 0; the
    ' text log and the memory hold the shut-down rows and the salutation; the next start opens the
    ' window where it was left, and greets "Welcome back" (Last_use_fn: when no session has ended
    ' today and the last use before today is more than 7 days old).
    <Fact>
    Public Sub Exit_saves_logs_and_ends_with_code_0()
        Using machine As New Machine()
            Start_new_user(machine)
            machine.Stop()
            Dim child = Start_child(machine)
            Dim window = Xdotool("search", "--name", "^Template$")
            Xdotool("windowmove", "--sync", window, "150", "120")
            Xdotool("windowsize", "--sync", window, "900", "700")
            Xdotool("windowfocus", "--sync", window)
            Xdotool("key", "alt+F4")
            Assert_exit_0(child)

            Assert.Matches("Shut-down sequence begins[\s\S]*Template session end[\s\S]*Good (bye|night), \w+\.[\s\S]*Shut-down sequence completion", Text_log(machine))
            Dim rows = Memory(machine, "SELECT Action FROM Template_log WHERE Subr IN ('frmMain_FormClosing', 'End game') ORDER BY Id")
            Assert.Equal({"Shut-down sequence begins.", "Template session end.", "Shut-down sequence completion."}, rows.Where(Function(r) Not IsDBNull(r) AndAlso CStr(r) <> "").Select(Function(r) CStr(r)).ToArray())
            Dim saved = CStr(Memory(machine, "SELECT Main_left || ',' || Main_top || ',' || Main_width || ',' || Main_height FROM Preference")(0))
            Assert.StartsWith("150,120,", saved)

            ' The next start, as if 8 days later, by the memory's log dates.
            Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(machine.Profile, "GalnoTor Systems", "LIS_memory.mdb"))
                c.Open()
                Call New Mono.Data.Sqlite.SqliteCommand("UPDATE Template_log SET Date_ = datetime(Date_, '-8 days')", c).ExecuteNonQuery()
            End Using
            Dim program = machine.Start()
            Assert.Equal(saved, CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.Left & "," & Global.Template.My.MyProject.Forms.frmMain.Top & "," & Global.Template.My.MyProject.Forms.frmMain.Width & "," & Global.Template.My.MyProject.Forms.frmMain.Height)))
            Assert.Equal("Welcome back to Template.", Greeting(machine))
        End Using
    End Sub

    ' Before the wizard's first completion, its Cancel (Escape) closes the program, which
    ' ends with code 0 and keeps the wizard for the next start.
    <Fact>
    Public Sub Wizard_Cancel_before_the_first_completion_ends_the_program()
        Using machine As New Machine()
            Start_new_user(machine)
            machine.Stop()
            Dim child = Start_child(machine)
            Xdotool("windowfocus", "--sync", Xdotool("search", "--name", "^Template$"))
            Xdotool("key", "Escape")
            Assert_exit_0(child)
            Assert.Contains("Shut-down sequence completion", Text_log(machine))
            Assert.False(CBool(Memory(machine, "SELECT First_run_wizard_completed FROM Preference")(0)))
        End Using
    End Sub

    ''' <summary>The last greeting spoken, from "Welcome", as the text log keeps it ("Speak it ...
    ''' Extra: Good morning, Ann. Welcome back to Template. Success: ...").</summary>
    Private Shared Function Greeting(machine As Machine) As String
        Dim said = Text_log(machine).Substring(Text_log(machine).LastIndexOf("Welcome"))
        Return said.Substring(0, said.IndexOf(" Success:"))
    End Function

    ''' <summary>Starts Template.exe on the machine's profile and waits until its start completes.</summary>
    Private Shared Function Start_child(machine As Machine) As Process
        Dim starts = Count(Text_log(machine), "Start-up sequence completion")
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.exe") & """") With {.UseShellExecute = False, .RedirectStandardError = True}
        info.EnvironmentVariables("XDG_CONFIG_HOME") = machine.Profile
        Dim child = Process.Start(info)
        Dim until = Now.AddSeconds(60)
        While Count(Text_log(machine), "Start-up sequence completion") = starts
            If Now > until OrElse child.HasExited Then
                If Not child.HasExited Then child.Kill()
                Assert.Fail("The child's start did not complete: " & child.StandardError.ReadToEnd())
            End If
            Threading.Thread.Sleep(200)
        End While
        Return child
    End Function

    Private Shared Sub Assert_exit_0(child As Process)
        Dim errors = child.StandardError.ReadToEndAsync()
        If Not child.WaitForExit(20000) Then child.Kill() : Assert.Fail("Template did not end in 20 s.")
        Assert.True(child.ExitCode = 0, "Exit code " & child.ExitCode & ": " & errors.Result)
    End Sub

    Private Shared Function Count(text As String, part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ''' <summary>Runs xdotool and returns the first line it prints.</summary>
    Private Shared Function Xdotool(ParamArray args As String()) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim result = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return result.Split({vbLf}, StringSplitOptions.None)(0)
        End Using
    End Function
End Class
