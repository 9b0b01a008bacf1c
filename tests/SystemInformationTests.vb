Imports System.IO
Imports Xunit

Public Class SystemInformationTests
    ''' <summary>Opens the System Information tab and returns the left pane's text and the list's
    ''' rows as "name = value".</summary>
    Private Shared Function Open_tab(program As Driver) As String()
        Return CType(program.Eval(Function()
                                      Dim f = Global.Template.My.MyProject.Forms.frmMain
                                      f.tabControl_main.SelectedTab = f.tabHome
                                      f.tabControl_main.SelectedTab = f.tabSystem_information
                                      Dim rows = f.lstvSystem_information.Items.Cast(Of System.Windows.Forms.ListViewItem)().Select(Function(li) li.Text & " = " & li.SubItems(1).Text)
                                      Return {f.txtSystem_information_environment_dump.Text}.Concat(rows).ToArray()
                                  End Function), String())
    End Function

    ' The tab shows the environment dump and every SystemInformation property with its
    ' value; with the dump file gone, opening the tab makes it again.
    <Fact>
    Public Sub Shows_the_dump_and_the_properties_and_makes_a_missing_dump_again()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            Dim shown = Open_tab(program)
            Assert.StartsWith("Environment Dump.", shown(0))
            Assert.Contains("Machine name: " & Environment.MachineName & ".", shown(0))
            Dim screen = CStr(program.Eval(Function() System.Windows.Forms.SystemInformation.PrimaryMonitorSize.ToString()))
            Assert.Contains("PrimaryMonitorSize = " & screen, shown)
            Assert.Contains("ComputerName = " & Environment.MachineName, shown)
            Assert.Equal(GetType(System.Windows.Forms.SystemInformation).GetProperties().Length, shown.Length - 1)

            Dim dump = Path.Combine(machine.Profile, "GalnoTor Systems", "Environment dump.txt")
            File.Delete(dump)
            shown = Open_tab(program)
            Assert.True(File.Exists(dump))
            Assert.StartsWith("Environment Dump.", shown(0))
            Assert.Equal(File.ReadAllText(dump), shown(0))
        End Using
    End Sub
End Class
