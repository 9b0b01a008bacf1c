Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Tests of the Settings tab. Each test starts a fresh Machine profile and drives the form through
''' Driver.Run and Eval, then checks both the in-memory values and the Preference row read by
''' Memory.
''' </summary>
Public Class SettingsTests
    ''' <summary>What a window manager does when the user minimises the window (sets
    ''' _NET_WM_STATE_HIDDEN on it) or restores it (removes it): there is none under Xvfb.</summary>
    Private Shared Sub Window_manager_minimise(program As Driver, minimised As Boolean)
        ' Finds the X window behind the main form. It runs inside Eval so the lookup happens in
        ' the program's process: the internal Hwnd type's ObjectFromHandle maps Main().Handle to
        ' its Hwnd, and the private whole_window field gives the outer X window id.
        Dim window = CLng(program.Eval(Function()
                                           Dim hwnd = GetType(Form).Assembly.GetType("System.Windows.Forms.Hwnd")
                                           Dim h = hwnd.GetMethod("ObjectFromHandle").Invoke(Nothing, {Main().Handle})
                                           Return CType(hwnd.GetField("whole_window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(h), IntPtr).ToInt64()
                                       End Function))
        ' A null name opens a second connection to the default display. _NET_WM_STATE is interned
        ' with onlyIfExists False, so the atom is created if the server lacks it.
        Dim display = XOpenDisplay(IntPtr.Zero), state = XInternAtom(display, "_NET_WM_STATE", False)
        If minimised Then
            ' In Xlib terms, type 4 is XA_ATOM and mode 0 is PropModeReplace, so the property
            ' becomes exactly one 32-bit atom, the hidden state. The ByRef argument makes the
            ' single IntPtr serve as a one-element array.
            XChangeProperty(display, New IntPtr(window), state, New IntPtr(4), 32, 0, XInternAtom(display, "_NET_WM_STATE_HIDDEN", False), 1)
        Else
            ' Deleting the property clears every state atom at once, not only the hidden one.
            XDeleteProperty(display, New IntPtr(window), state)
        End If
        ' Closing the display flushes the queued property request to the server.
        XCloseDisplay(display)
        ' The pause lets the program's own X event handling see the property change before the
        ' caller checks Visible.
        Threading.Thread.Sleep(500)
    End Sub
    <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' The Boolean is marshalled as a four-byte value, which matches the int that Xlib uses for
    ''' Bool.
    ''' </summary>
    <DllImport("libX11.so.6")> Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XChangeProperty(display As IntPtr, window As IntPtr, [property] As IntPtr, type As IntPtr, format As Integer, mode As Integer, ByRef data As IntPtr, count As Integer) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XDeleteProperty(display As IntPtr, window As IntPtr, [property] As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ' A new user sets name, tray, dark and New Zealand; Okay keeps them in the Preference
    ' row and darkens the form; minimising hides the window to the tray and a click on the icon
    ' brings it back; after a restart Settings shows them again.
    <Fact>
    Public Sub Settings_are_kept_and_come_back_after_a_restart()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            ' All four edits and Okay happen in one Run, so Okay saves them together.
            program.Run(Sub()
                            Main().SettingsToolStripMenuItem.PerformClick()
                            Main().txtSettings_first_name.Text = "Ann"
                            Main().chkSettings_min_sys_tray.Checked = True
                            Main().rdoSettings_theme_dark.Checked = True
                            Main().cboSettings_country.Text = "New Zealand"
                            Main().btnSettings_okay.PerformClick()
                        End Sub)
            Assert.Equal("tabHome", CStr(program.Eval(Function() Main().tabControl_main.SelectedTab.Name)))
            ' The dark theme paints the form black; ToArgb compares colours by value rather than
            ' by name.
            Assert.Equal(Drawing.Color.Black.ToArgb(), CInt(program.Eval(Function() Main().BackColor.ToArgb())))
            ' Assert.Single needs exactly one Preference row matching all four values; the dark
            ' radio button is stored as Theme 2.
            Assert.Single(Memory(machine, "SELECT Id FROM Preference WHERE User_first_name = 'Ann' AND Min_sys_tray AND Theme = 2 AND Country = 'New Zealand'"))

            ' Because Min_sys_tray is now on, the hidden state should hide the form and show the
            ' tray icon, giving "False True".
            Window_manager_minimise(program, True)
            Assert.Equal("False True", CStr(program.Eval(Function() Main().Visible & " " & Main().NotifyIcon1.Visible)))
            Window_manager_minimise(program, False)
            ' OnClick is not public, so the icon click is raised through reflection on the UI
            ' thread.
            program.Run(Sub() GetType(NotifyIcon).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main().NotifyIcon1, {EventArgs.Empty}))
            Assert.Equal("True False", CStr(program.Eval(Function() Main().Visible & " " & Main().NotifyIcon1.Visible)))

            ' An unset speech level (-1) shows as 2; a country that is not this machine's region,
            ' with its currency missing, is kept and not swapped for the region's.
            program = machine.Start()
            ' The second start must reach a loaded form with no dialogue, because the email was
            ' kept at the first start.
            Assert.True(CBool(program.Eval(Function() uOp.Form_loaded AndAlso Not uDialogue.Active)), program.Report())
            program.Run(Sub()
                            ' These in-memory values are set before Settings opens, so the tab
                            ' fills from -1 for speech and an empty currency symbol.
                            uUser.Speech = -1
                            uActive.Currency_symbol = ""
                            Main().SettingsToolStripMenuItem.PerformClick()
                        End Sub)
            ' Expected in order: name, tray, dark, combo text, the speech bar at 2, then
            ' uActive.Country still New Zealand.
            Assert.Equal("Ann True True New Zealand 2 New Zealand", CStr(program.Eval(Function() String.Join(" ", Main().txtSettings_first_name.Text, Main().chkSettings_min_sys_tray.Checked,
                Main().rdoSettings_theme_dark.Checked, Main().cboSettings_country.Text, Main().scrolSettings_speech.Value, uActive.Country))))
        End Using
    End Sub

    ' Cancel after changes keeps every old value, in memory and in the row, and the next visit
    ' shows them; a theme changed alone is saved by Okay.
    <Fact>
    Public Sub Cancel_keeps_the_old_values_and_a_theme_alone_is_saved()
        Using machine As New Machine()
            Dim program = Start_new_user(machine)
            ' The values are joined with spaces; Split(" "c)(0) below recovers the first name only
            ' while it contains no space.
            Dim before = CStr(program.Eval(Function() uUser.First_name & " " & uUser.Min_sys_tray & " " & uUser.Theme & " " & uActive.Country))
            program.Run(Sub()
                            Main().SettingsToolStripMenuItem.PerformClick()
                            Main().txtSettings_first_name.Text = "Bob"
                            Main().chkSettings_min_sys_tray.Checked = True
                            Main().rdoSettings_theme_dark.Checked = True
                            Main().cboSettings_country.Text = "France"
                            Main().btnSettings_cancel.PerformClick()
                        End Sub)
            Assert.Equal(before, CStr(program.Eval(Function() uUser.First_name & " " & uUser.Min_sys_tray & " " & uUser.Theme & " " & uActive.Country)))
            ' The row must hold none of the cancelled values. France is checked through
            ' uActive.Country in the previous assertion.
            Assert.Empty(Memory(machine, "SELECT Id FROM Preference WHERE User_first_name = 'Bob' OR Min_sys_tray OR Theme = 2"))

            program.Run(Sub() Main().SettingsToolStripMenuItem.PerformClick())
            ' A new user's tray and dark boxes are both off, as "False False" shows.
            Assert.Equal(before.Split(" "c)(0) & " False False", CStr(program.Eval(Function() String.Join(" ", Main().txtSettings_first_name.Text, Main().chkSettings_min_sys_tray.Checked, Main().rdoSettings_theme_dark.Checked))))
            program.Run(Sub()
                            ' Only the theme differs from the saved values, so Okay must save even
                            ' a single changed field.
                            Main().rdoSettings_theme_dark.Checked = True
                            Main().btnSettings_okay.PerformClick()
                        End Sub)
            Assert.Single(Memory(machine, "SELECT Id FROM Preference WHERE Theme = 2"))
        End Using
    End Sub
End Class
