Imports Xunit

Public Class MemoryQueryTests
    ''' <summary>Sets the Memory query tab's controls as a user would and returns the result box and
    ''' status label 2: tab, then sub-routine, action, time (each skipped when Nothing), then "How many".</summary>
    Private Shared Function Query(program As Driver, choice As String()) As String()
        Return CType(program.Eval(Function(c)
                                      Dim f = Global.Template.My.MyProject.Forms.frmMain, a = CType(c, String())
                                      f.tabControl_main.SelectedTab = f.tabMemory_query
                                      If a(3) = "How many" Then f.rdoMemory_query_how_many.Checked = True
                                      If a(0) IsNot Nothing Then f.cboMemory_query_subr.SelectedItem = a(0)
                                      If a(1) IsNot Nothing Then f.cboMemory_query_action.SelectedItem = a(1)
                                      If a(2) IsNot Nothing Then f.cboMemory_query_time.SelectedItem = a(2)
                                      Return New String() {f.txtMemory_query_result.Text, f.ToolStripStatusLabel2.Text, CStr(f.cboMemory_query_subr.Items.Count), CStr(f.cboMemory_query_action.Items.Count)}
                                  End Function, choice), String())
    End Function

    ' After two starts the log holds the sub-routine "Form load, part 2" with the action
    ' "Start-up sequence completion." twice; First time lists the earliest first, Last time the
    ' latest first, How many times gives the count, and the status shows the records found.
    <Fact>
    Public Sub When_and_how_many_times_after_two_starts()
        Using machine As New Machine()
            Start_new_user(machine)
            Threading.Thread.Sleep(1100) ' the two starts' log rows differ in time
            Dim program = machine.Start()
            Dim first = Query(program, {"Form load, part 2", "Start-up sequence completion.", "First time", ""})
            Dim lines = first(0).Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(2, lines.Length)
            Assert.True(Date.Parse(lines(0).Replace(",", "").TrimEnd("."c)) < Date.Parse(lines(1).Replace(",", "").TrimEnd("."c)), first(0))
            Assert.Equal("Records found: 2.", first(1))
            Dim last = Query(program, {Nothing, Nothing, "Last time", ""})
            Assert.Equal(lines(1) & vbNewLine & lines(0) & vbNewLine, last(0))
            Dim count = Query(program, {"Form load, part 2", "Start-up sequence completion.", Nothing, "How many"})
            Assert.Equal({"2 times.", "Records found: 2."}, count.Take(2))
        End Using
    End Sub

    ' A sub-routine logged only with an empty action gives an empty action list and no query; the
    ' time choice with nothing chosen runs none either; "How many" reloads the sub-routines without
    ' doubling them. None of it raises an error.
    <Fact>
    Public Sub Empty_choices_give_no_error()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Memory(machine, "INSERT INTO Template_log (Subr, Action) VALUES ('Blank action', '')")
            Dim shown = Query(program, {Nothing, Nothing, "Last time", ""})
            Assert.Equal("", shown(0))
            Dim blank = Query(program, {"Blank action", Nothing, "First time", ""})
            Assert.Equal({"", "0"}, {blank(0), blank(3)})
            Dim subrs = Memory(machine, "SELECT DISTINCT Subr FROM Template_log WHERE Subr <> ''").Count
            Assert.Equal(subrs, CInt(Query(program, {Nothing, Nothing, Nothing, "How many"})(2)))
            Assert.Contains("Errors caught by the message loop: 0", program.Report())
        End Using
    End Sub

    ' Rows kept with no sub-routine or no action are left out of the lists, and a sub-routine whose
    ' name holds "insert" is queried like any other.
    <Fact>
    Public Sub Null_values_and_insert_in_a_name_are_queried()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Memory(machine, "INSERT INTO Template_log (Subr, Action) VALUES (NULL, 'No sub-routine.'), ('No action', NULL), ('Music insert', 'Completion.')")
            Dim shown = Query(program, {"Music insert", "Completion.", "First time", ""})
            Assert.Equal("Records found: 1.", shown(1))
            Assert.Contains("Errors caught by the message loop: 0", program.Report())
        End Using
    End Sub
End Class
