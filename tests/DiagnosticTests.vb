Imports System.IO
Imports Xunit

Public Class DiagnosticTests
    Private Shared ReadOnly Today_label As String = Date.Today.ToString("yyyy.MM.dd")

    ''' <summary>Clicks a button of the Diagnostic tab and returns the result box's text.</summary>
    Private Shared Function Click(program As Driver, button As String) As String
        Return CStr(program.Eval(Function(n)
                                     Dim f = Global.Template.My.MyProject.Forms.frmMain
                                     If f.tabControl_main.SelectedTab IsNot f.tabDiagnostic Then f.tabControl_main.SelectedTab = f.tabDiagnostic
                                     CType(f.tabDiagnostic.Controls.Find(CStr(n), True)(0), System.Windows.Forms.Button).PerformClick()
                                     Return f.txtDiagnostic_result.Text
                                 End Function, button, 180000))
    End Function

    Private Shared Function Label(program As Driver, name As String) As String
        Return CStr(program.Eval(Function(n) Global.Template.My.MyProject.Forms.frmMain.tabDiagnostic.Controls.Find(CStr(n), True)(0).Text, name))
    End Function

    ''' <summary>Runs a command on the profile's memory file; the values go to @p1, @p2...</summary>
    Private Shared Sub Sql(machine As Machine, command As String, ParamArray values As Object())
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(machine.Profile, "GalnoTor Systems", "LIS_memory.mdb"))
            c.Open()
            Dim cmd As New Mono.Data.Sqlite.SqliteCommand(command, c)
            For i = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & (i + 1), values(i)) : Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' A day after the last dump, Settings > Diagnostics > Environment Dump writes the dump
    ' anew, shows it, mails it to support with the zipped profile, and the date shows and is kept.
    <Fact>
    Public Sub Environment_dump_a_day_later_is_written_shown_mailed_and_kept()
        Using machine As New Machine()
            Start_new_user(machine)
            machine.Stop()
            Dim company = "Dump" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Sql(machine, "UPDATE Preference SET Environment_dump_completed_date = @p1, Corporation = @p2", Date.Today.AddDays(-1).ToString("yyyy-MM-dd") & " 00:00:00", company)
            Dim program = machine.Start()
            program.Run(Sub()
                            Dim f = Global.Template.My.MyProject.Forms.frmMain
                            f.tabControl_main.SelectedTab = f.tabSettings
                            f.btnSettings_diagnostic.PerformClick()
                        End Sub)
            Dim result = Click(program, "btnDiagnostic_environment_dump")

            Dim dump = File.ReadAllText(Path.Combine(machine.Profile, "GalnoTor Systems", "Environment dump.txt"))
            Assert.StartsWith("Environment Dump.", dump)
            Assert.Contains("Date: " & Date.Today & ";", dump)
            Assert.Contains("Machine name: " & Environment.MachineName & ".", dump)
            Assert.Contains("End of report.", dump)
            Assert.Contains(dump & "Diagnostic environment dump check completion.", result)
            Assert.Equal(Today_label, Label(program, "lblDiagnostic_env_dump"))
            Dim mail = Assert.Single(Mail_holding("Company name: " & company))
            Assert.Contains("support@velnevel.example", mail)
            Assert.Matches("attachment; filename=""?" & Today_label.Replace(".", "\.") & " GalnoTor Systems appdata\.zip", mail)
            Assert.Equal(Date.Today, CDate(Assert.Single(Memory(machine, "SELECT Environment_dump_completed_date FROM Preference"))).Date)

            program = machine.Start()
            program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab = Global.Template.My.MyProject.Forms.frmMain.tabDiagnostic)
            Assert.Equal(Today_label, Label(program, "lblDiagnostic_env_dump"))
        End Using
    End Sub

    ' First Run reports each check and shows today; Clear results empties the box; Check
    ' All runs the dump, the first run and the memory check in that order.
    <Fact>
    Public Sub First_run_clear_and_check_all()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Dim result = Click(program, "btnDiagnostic_first_run")
            Assert.Contains("First run: check memory exists.", result)
            Assert.Contains("First run check resources: check resource 1 of 10: Alert.wav. Passed.", result)
            Assert.EndsWith("Diagnostic first run check completion." & vbCrLf, result)
            Assert.Equal(Today_label, Label(program, "lblDiagnostic_first_run"))

            Assert.Equal("", Click(program, "btnDiagnostic_clear_results"))

            result = Click(program, "btnDiagnostic_check_all")
            Dim order = {"Running system wide all diagnostic tests.", "End of report.", "Diagnostic environment dump check completion.",
                         "First run: check memory exists.", "Diagnostic first run check completion.",
                         "Running system wide memory diagnostic tests.", "Diagnostic check memory structure check completion.",
                         "Diagnostic check all check completion."}.Select(Function(s) result.IndexOf(s)).ToArray()
            Assert.DoesNotContain(-1, order)
            Assert.Equal(order.OrderBy(Function(i) i), order)
            Assert.DoesNotContain("failed", result)
            Assert.Equal(Today_label, Label(program, "lblDiagnostic_memory_check"))
        End Using
    End Sub

    ' A column dropped from the memory's Preference table is made again by Check Memory
    ' Structure and the program goes on (the next start asks nothing); so is the whole table, with
    ' the user's preferences written back into it. (International is not in the memory on this
    ' machine: the code checks it only on the development machine, in the program files memory.)
    <Fact>
    Public Sub Check_memory_structure_makes_a_dropped_column_and_table_again()
        Using machine As New Machine()
            Dim email = "repair" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Dim program = Start_new_user(machine, email)
            Sql(machine, "ALTER TABLE Preference DROP COLUMN Memory_check_completed_date")
            Sql(machine, "INSERT INTO Template_log ([User], Subr, Action) VALUES ('Test', 'Kept', 'Kept.')")
            Dim result = Click(program, "btnDiagnostic_check_memory_structure")
            Assert.Single(Memory(machine, "SELECT Id FROM Template_log WHERE Subr='Kept'")) ' a user's row that holds the test value stays
            Assert.Contains("Checking table Preference... Table Preference exists. Check all fields... Adding fields to Preference... Added field 'Memory_check_completed_date'. Check all fields... All fields exist.", result)
            Assert.EndsWith("Diagnostic check memory structure check completion." & vbCrLf, result)
            Assert.Equal(Today_label, Label(program, "lblDiagnostic_memory_check"))
            Assert.Contains("Memory_check_completed_date", Memory(machine, "SELECT name FROM pragma_table_info('Preference')"))

            program = machine.Start()
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())

            Sql(machine, "DROP TABLE Preference")
            result = Click(program, "btnDiagnostic_check_memory_structure")
            Assert.Contains("Checking table Preference...Create table Preference completion.", result)
            Assert.EndsWith("Diagnostic check memory structure check completion." & vbCrLf, result)
            Assert.Equal(email, Assert.Single(Memory(machine, "SELECT Reg_email FROM Preference")))
            Assert.Contains("Checking table Preference... Table Preference exists. Check all fields... All fields exist.", Click(program, "btnDiagnostic_check_memory_structure"))

            ' With the table lost while the program is closed, the start makes it again
            ' (the level 05 diagnostic), reads the row that the repair wrote and goes on, asking
            ' for the email that was lost with the table.
            machine.Stop()
            Sql(machine, "DROP TABLE Preference")
            Start_new_user(machine)
            Assert.Single(Memory(machine, "SELECT Id FROM Preference"))
        End Using
    End Sub
End Class
