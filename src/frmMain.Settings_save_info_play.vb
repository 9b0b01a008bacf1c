' Partial frmMain code that saves the settings tab, applies the chosen theme, fills the system
' information tab, and prepares the play and music tabs. Settings flow from the tab's controls
' into the shared uUser, uActive and uApp.Email_udt records. Any difference sets
' uUser.Preferences_changed, and that flag decides whether Preferences_write runs once at the end.
' Most routines put their name in uOp.Subr while they run and clear it on exit. uOp.Success
' reports the outcome of the preparation routines. The system information list is built by
' reflection over SystemInformation, and System_information_get_property_value_fn supplies each
' row's value.
Imports System.Management
Imports System.IO
Imports System.ComponentModel
Imports Devart.Data.SQLite
Imports System.Speech.Synthesis
Imports System.Device.Location
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.DirectoryServices.AccountManagement
Imports System.IO.Compression
Imports System.Drawing.Drawing2D
Imports System.Reflection

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

#Region "Display settings"

  ''' <summary>
  ''' Compares each settings control with its stored value, copies changed values across and flags
  ''' the change. It then applies the theme, writes preferences only if something changed, and
  ''' returns to the tab named in uUser.Tab_last.
  ''' </summary>
  Private Sub btnSettings_okay_click(sender As Object, e As EventArgs) Handles btnSettings_okay.Click
    '/// Save settings and return to the tab from whence we came.
    Dim udtLocal As New udtLocals

    ' Records this routine in the shared uOp fields for status and log output; Subr is cleared
    ' near the end and Event_ only as the last step.
    uOp.Event_ = "btnSettings_okay_click"
    udtLocal.Subr = uOp.Event_
    uOp.Subr = udtLocal.Subr
    uOp.Called_from = udtLocal.Subr

    Statuslabel1_set("Saving settings...", False)

    DialogResult = Windows.Forms.DialogResult.OK                                'Show other code the proper response

    '/// Common settings first
    udtLocal.Action = "Check settings common"

    ' A blank name box is ignored, so the stored first name can never be cleared from here, and
    ' the greeting is spoken only when the name really changes.
    If txtSettings_first_name.Text <> "" And uUser.First_name <> txtSettings_first_name.Text
      '/// Update the user's fisrt name.
      uUser.First_name = txtSettings_first_name.Text
      uUser.Preferences_changed = True
      Speak_it(uOp.Subr, "Hello " & uUser.First_name, 2)
    End If

    udtLocal.Action = "Check minimise to system tray"

    ' Each setting follows the same pattern: the flag is raised only on a real difference, so
    ' saving unchanged settings writes nothing.
    If uUser.Min_sys_tray <> chkSettings_min_sys_tray.Checked
      uUser.Min_sys_tray = chkSettings_min_sys_tray.Checked                     'New value
      uUser.Preferences_changed = True
    End If

    udtLocal.Action = "Check speech value"

    If uUser.Speech <> scrolSettings_speech.Value
      uUser.Speech = scrolSettings_speech.Value
      uUser.Preferences_changed = True
    End If

    udtLocal.Action = "Check start home tab"

    ' If neither start-tab option is checked, Start_home_tab keeps its old value; otherwise the
    ' value is assigned every time, but the change flag is set only when it differs.
    If rdoSettings_start_home_tab.Checked Or rdoSettings_start_last_tab.Checked
      If rdoSettings_start_home_tab.Checked
        If uUser.Start_home_tab <> udtStandard_off_on.On_
          uUser.Preferences_changed = True
        End If
        uUser.Start_home_tab = udtStandard_off_on.On_
      ElseIf rdoSettings_start_last_tab.Checked
        If uUser.Start_home_tab <> udtStandard_off_on.Off
          uUser.Preferences_changed = True
        End If
        uUser.Start_home_tab = udtStandard_off_on.Off
      End If
    End If

    udtLocal.Action = "Check error reporting"

    ' The error-reporting checkbox maps onto the email record's Smtp_working value, yet a change
    ' still raises the user's Preferences_changed flag so it is saved with the preferences.
    If uApp.Email_udt.Smtp_working <> chkSettings_error_reporting.Checked
      uApp.Email_udt.Smtp_working = chkSettings_error_reporting.Checked          'New value
      uUser.Preferences_changed = True
    End If

    udtLocal.Action = "Check regional settings"

    ' Regional values live on uActive and are compared as exact text, so changing only the letter
    ' case of a country counts as a change.
    If uActive.Country <> cboSettings_country.Text
      uUser.Preferences_changed = True
      uActive.Country = cboSettings_country.Text
    End If

    If uActive.Currency_symbol <> txtSettings_currency_symbol.Text
      uUser.Preferences_changed = True
      uActive.Currency_symbol = txtSettings_currency_symbol.Text
    End If

    If uActive.Currency_format <> txtSettings_currency_format.Text
      uUser.Preferences_changed = True
      uActive.Currency_format = txtSettings_currency_format.Text
    End If

    udtLocal.Action = "Check theme"
    ' Keeps the theme value from before any change in Msg.
    udtLocal.Msg = uUser.Theme

    ' The same pattern as the start tab: with no theme option checked, uUser.Theme is left
    ' untouched.
    If rdoSettings_theme_light.Checked Or rdoSettings_theme_dark.Checked Or rdoSettings_theme_system.Checked
      If rdoSettings_theme_light.Checked
        If uUser.Theme <> udtTheme.Light
          uUser.Preferences_changed = True
        End If
        uUser.Theme = udtTheme.Light
      ElseIf rdoSettings_theme_dark.Checked
        If uUser.Theme <> udtTheme.Dark
          uUser.Preferences_changed = True
        End If
        uUser.Theme = udtTheme.Dark
      ElseIf rdoSettings_theme_system.Checked
        If uUser.Theme <> udtTheme.System
          uUser.Preferences_changed = True
        End If
        uUser.Theme = udtTheme.System
      Else
        uUser.Theme = udtTheme.Null
      End If
    End If

    ' Settings_theme_set reads the radio buttons itself rather than uUser.Theme, so the theme is
    ' re-applied even when unchanged; it also clears uOp.Subr, which is why Subr is restored
    ' afterwards.
    Settings_theme_set()

    'Restore uOp.Subr.
    uOp.Subr = udtLocal.Subr

    '/// Program specific settings
    udtLocal.Action = "Check settings application specific"

    '/// Write settings if necessary.
    If uUser.Preferences_changed
      ' One write covers every change detected above, however many there were.
      Preferences_write()
    End If


    ' SelectTab with a string selects the tab page by name; an empty Tab_last leaves the current
    ' tab showing.
    If uUser.Tab_last <> ""  'Just in case the user has not selected any.
      tabControl_main.SelectTab(uUser.Tab_last)
    End If

    uOp.Subr = ""

    Statuslabel1_set("", False)

    uOp.Event_ = ""
  End Sub

  ''' <summary>
  ''' Hover help for the Okay button; MouseLeave restores the general help through
  ''' Context_sensitive_help_set.
  ''' </summary>
  Private Sub btnSettings_okay_MouseHover(sender As Object, e As EventArgs) Handles btnSettings_okay.MouseHover
    txtCon_help.Text = "Click the Okay button when you are happy with the settings, " & _
      "and they will be saved; then you will be returned to the tab you came from."
  End Sub

  Private Sub btnSettings_okay_MouseLeave(sender As Object, e As EventArgs) Handles btnSettings_okay.MouseLeave
    Context_sensitive_help_set()
  End Sub

  Private Sub btnSettings_cancel_click(sender As Object, e As EventArgs) Handles btnSettings_cancel.Click
    '/// Return to the tab from whence we came.
    DialogResult = Windows.Forms.DialogResult.Cancel                            'Show other code the proper response
    ' Cancel only raises the flag and navigates away; the stored values and the controls are left
    ' as they are, so edits in the controls remain until the tab is reloaded.
    uUser.Cancel = True

    If uUser.Tab_last <> ""  'Just in case the user has not selected any.
      tabControl_main.SelectTab(uUser.Tab_last)
    End If
  End Sub

  Private Sub btnSettings_cancel_MouseHover(sender As Object, e As EventArgs) Handles btnSettings_cancel.MouseHover
    txtCon_help.Text = "Click the Cancel button to not save any changes to the settings; " & _
      "you will be returned to the tab you came from."
  End Sub

  Private Sub btnSettings_cancel_MouseLeave(sender As Object, e As EventArgs) Handles btnSettings_cancel.MouseLeave
    Context_sensitive_help_set()
  End Sub

  ''' <summary>
  ''' Applies the theme from the radio buttons by setting the form's BackColor: SystemColors.Window
  ''' for light and Color.Black for dark. With System checked nothing is changed. It sets and clears
  ''' uOp.Subr, so a caller must restore its own name afterwards.
  ''' </summary>
  Sub Settings_theme_set()
    uOp.Subr = "Theme set"

    If rdoSettings_theme_light.Checked
      For Each ctlThis As Control In Me.Controls
        Dim strName As String = ctlThis.Name
        Dim strCaption As String = ""


        If TypeOf ctlThis Is Form
          Debugger.Break()
        ElseIf TypeOf ctlThis Is Label
          Debugger.Break()
        ElseIf TypeOf ctlThis Is Control
          Continue For
        ElseIf TypeOf ctlThis Is IComponent
          Debugger.Break()
        Else
          Debugger.Break()

        End If

      Next

      BackColor = SystemColors.Window

    ElseIf rdoSettings_theme_dark.Checked
      For Each ctlThis As Control In Me.Controls
        Dim strName As String = ctlThis.Name
        Dim strCaption As String = ""


        If TypeOf ctlThis Is Form
          Debugger.Break()
        ElseIf TypeOf ctlThis Is Label
          Debugger.Break()
        ElseIf TypeOf ctlThis Is Control
          Continue For
        ElseIf TypeOf ctlThis Is IComponent
          Debugger.Break()
        Else
          Debugger.Break()

        End If

      Next

      BackColor = Color.Black

    ElseIf rdoSettings_theme_system.Checked

    End If

    uOp.Subr = ""
  End Sub

#End Region

#Region "Info"

  ''' <summary>
  ''' Fills the system information tab with two things: the text of the environment dump file, and a
  ''' sorted list of SystemInformation property names, each with its current value.
  ''' </summary>
  Private Sub tabSystem_information_preparation()
    '///
    '/// Create a list with dictionary of the names of the current properties of the SystemInfo
    '/// object with its values.
    '///
    Dim udtThis As New udtLocals

    udtThis.Subr = "tabSystem_information preparation"
    uOp.Subr = udtThis.Subr
    Statuslabel1_set("Loading...", False)

    Form_minimum_size()

    'Starting to load up the form.
    uOp.Subr = udtThis.Subr
    uOp.Called_from = udtThis.Subr
    udtThis.Action = "Main start"

    udtThis.Action = "Set form elements"

    '/////////////////////////////////////////
    '/// System information initialization ///
    '/////////////////////////////////////////
    uApp.Progressbar_show = True

    ' During form start-up the seven steps are added to the running total shared by the other tab
    ' preparations; otherwise the total restarts at seven for this tab alone.
    If uOp.Form_initialising
      uApp.Progressbar_steps_total += 7
    Else
      uApp.Progressbar_steps_total = 7
    End If

    ToolStripProgressBar1_set(True)

    udtThis.Action = "Populating environment dump"

    ' Dir returns an empty string when the file does not exist, so the dump is created first and
    ' counted as one more progress step.
    If Dir(uMachine.Environment_dump) = ""
      If uOp.Form_initialising
        uApp.Progressbar_steps_total += 1
      Else
        uApp.Progressbar_steps_total += 1
      End If

      Environment_dump(False)
      ToolStripProgressBar1_set(True)
    End If

    ' ReadAllText needs the dump file to exist at this point.
    txtSystem_information_environment_dump.Text = System.IO.File.ReadAllText(uMachine.Environment_dump)
    ' Puts the caret at the start with nothing selected, so the box shows the top of the dump.
    txtSystem_information_environment_dump.Select(0, 0)

    udtThis.Action = "Populating System Information list"
    Statuslabel1_set(udtThis.Subr & ", " & udtThis.Action & "...", False)

    ' Property names are added only on the first visit; later visits reuse the rows and only
    ' refresh their values.
    If lstvSystem_information.Items.Count = 0
      udtThis.Action = "Add each property of the SystemInformation class to the list box:"
      Dim typThis As Type = GetType(SystemInformation)
      Dim info As PropertyInfo() = typThis.GetProperties()

      For ii As Integer = 0 To info.Length - 1
        lstvSystem_information.Items.Add(info(ii).Name)
      Next
    End If

    ToolStripProgressBar1_set(True)

    lstvSystem_information.Sort()                                               'Tidies up
    lstvSystem_information.Columns.Item(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

    udtThis.Msg = lstvSystem_information.Items.Count

    ' After the first pass each row already has a value column, so it is updated in place; on the
    ' first pass the value is added as a new subitem.
    For Each li As ListViewItem In lstvSystem_information.Items
      If li.SubItems.Count > 1
        li.SubItems(1).Text = System_information_get_property_value_fn(li.Text).ToString
      Else
        li.SubItems.Add(System_information_get_property_value_fn(li.Text).ToString)
      End If
    Next

    ' Resized after the values are in place so the column fits the longest value.
    lstvSystem_information.Columns.Item(1).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

    ToolStripProgressBar1_set(True)

    udtThis.Action = "Configure the list item selected handler for the list box to invoke a method that displays the value of each property"

    ToolStripProgressBar1_set(True)

    'As a last step, set focus to anything but the list box.
    txtSystem_information_environment_dump.Focus()

    uOp.Subr = ""
    Statuslabel1_set("", False)

    uOp.Success = True

  End Sub

  ''' <summary>
  ''' Returns the current value of the named SystemInformation property, found by a linear scan of
  ''' its public properties. "PowerStatus" is special: every PowerStatus property is read, and the
  ''' result is always the placeholder text "(See text box for details.)". A name that matches no
  ''' property leaves the result as Nothing.
  ''' </summary>
  Private Function System_information_get_property_value_fn(tProperty_name As String) As Object
    Dim objOutput = Nothing

    If tProperty_name Is Nothing
      'Nothing to look up.
    ElseIf tProperty_name = "PowerStatus"
      Dim typThis As Type = GetType(PowerStatus)
      Dim infos As PropertyInfo() = typThis.GetProperties()

      For ii As Integer = 0 To infos.Length - 1
        Dim info As PropertyInfo = infos(ii)
        Dim value As Object = Nothing
        Try
          ' Power status properties are read through the shared SystemInformation.PowerStatus
          ' instance; the NotImplementedException catch lets the loop finish on a platform without
          ' power status.
          value = info.GetValue(SystemInformation.PowerStatus, Nothing)
        Catch ex As NotImplementedException
          ' Mono's Windows Forms has no power status on this platform; the row still points to
          ' the text box.
        End Try
        objOutput = "(See text box for details.)"
      Next
    Else
      'Find the property that corresponds:
      Dim typThis As Type = GetType(SystemInformation)
      Dim infos As PropertyInfo() = typThis.GetProperties()

      Dim info As PropertyInfo = Nothing
      For ii As Integer = 0 To infos.Length - 1
        If infos(ii).Name = tProperty_name
          info = infos(ii)
          Exit For
        End If
      Next

      If info Is Nothing
        Debugger.Break()
      Else
        ' SystemInformation properties are Shared, so no target object and no index arguments are
        ' needed.
        objOutput = info.GetValue(Nothing, Nothing)
      End If
    End If

    Return objOutput
  End Function

#End Region

#Region "Play"

  ''' <summary>
  ''' FlatButtons, a fixed item size and an item height of 1 shrink the tab headers to almost
  ''' nothing, so pages of TabControl1 are switched from code rather than by clicking tabs.
  ''' </summary>
  Public Sub tabPlay_preparation()
    '/// Set everything up first.
    TabControl1.Appearance = TabAppearance.FlatButtons
    TabControl1.ItemSize = New Size(0, 1)
    TabControl1.SizeMode = TabSizeMode.Fixed

    uOp.Success = True
  End Sub

  ''' <summary>
  ''' Logs an initiation and a completion entry around a body that runs only on the machine named
  ''' LIS_SERVER or on the development machine.
  ''' </summary>
  Sub Template_testing()
    '///
    '/// For testing.
    '///
    Dim udtThis As New udtLocals

    udtThis.Subr = "Template testing"
    uOp.Subr = udtThis.Subr

    udtThis.Status = "Initiation"
    Log_write(udtThis, 0, False)

    udtThis.Action = "Main start"
    udtThis.Status = ""

    Select Case uMachine.Name
      Case "LIS_SERVER", uMachine.Development_machine_name

        uOp.Subr = udtThis.Subr

      Case Else
        'Do nothing, or play somebody else.

    End Select

    ' Success needs all four: an event in progress, no local errors, no global error number and no
    ' termination under way.
    If uOp.Event_ <> "" And _
      udtThis.Error_count = 0 And _
      uError.Number = 0 And _
      uApp.Terminating = udtTerminate.No
      udtThis.Success = udtBoolean_extended.True_
    End If

    ' A Cancelled or Failed status forces failure; otherwise the status becomes Completion for the
    ' closing log entry.
    If udtThis.Status = "Cancelled" Or _
      udtThis.Status = "Failed"
      udtThis.Success = udtBoolean_extended.False_
    Else
      udtThis.Status = "Completion"
    End If

    Log_write(udtThis, 0, False)

    uOp.Subr = ""

    '/// Set the Boolean Success value based on udtThis.Success.
    If udtThis.Success = udtBoolean_extended.True_
      uOp.Success = True
    Else
      uOp.Success = False
    End If
  End Sub

#End Region

#Region "Music"

  ''' <summary>
  ''' Prepares the music tab: sets the starting folder, sets the grid-dependent buttons, and makes
  ''' the save-one button the form's Enter-key default.
  ''' </summary>
  Public Sub tabMusic_preparation()
    Dim udtThis As New udtLocals
    Dim udtFile_this As New udtFile

    udtThis.Subr = "tabMusic preparation"

    ' The extended record is created here, so code that uses it, such as
    ' File_extended_properties_null, does not find Nothing.
    udtFile_this.Extended = New udtFile_extended_properties

    uOp.Subr = udtThis.Subr
    udtThis.Status = "Initiation"

    Statuslabel1_set("Loading...", False)

    uOp.Result = ""

    udtThis.Action = "Main start"

    udtThis.Action = "Set form elements"

    ' A path that starts with a backslash and has no drive letter resolves against the root of the
    ' current drive.
    gMusic.Path_start = "\Users\pat_q\OneDrive\New stuff and to do's"

    udtFile_this.File_path = gMusic.Path_start

    ' These buttons use the grid's current row, so they start disabled unless rows are listed
    ' from an earlier visit.
    btnMusic_swap.Enabled = dgvMusic_naming.Rows.Count > 0
    btnMusic_save_one.Enabled = dgvMusic_naming.Rows.Count > 0
    btnMusic_Google_it.Enabled = dgvMusic_naming.Rows.Count > 0

    'Set button defaults:
    Me.AcceptButton = btnMusic_save_one                                         'Save

    '/// Success
    uOp.Success = True
    uOp.Subr = ""
  End Sub

  ''' <summary>
  ''' Resets all 35 extended properties, suffixes 0 to 34, of the passed file record to Nothing, so
  ''' no value from a previous file carries over. tFile.Extended must already exist, or the With
  ''' block fails on Nothing.
  ''' </summary>
  Private Sub File_extended_properties_null(ByRef tFile As udtFile)
    uOp.Subr = "File extended properties null"
    With tFile.Extended
      .Name_0 = Nothing
      .Size_1 = Nothing
      .Item_type_2 = Nothing  'Correct
      .Date_modified_3 = Nothing
      .Date_created_4 = Nothing
      .Date_accessed_5 = Nothing  'in notepad++
      .Attributes_6 = Nothing  'in Paint.net
      .Offline_status_7 = Nothing  'Correct
      .Availability_8 = Nothing  'Correct
      .Perceived_type_9 = Nothing  'Correct
      .Owner_10 = Nothing  'Correct
      .Kind_11 = Nothing  'Correct
      .Date_taken_12 = Nothing  'Correct
      .Contributing_artists_13 = Nothing
      .Album_14 = Nothing
      .Year_15 = Nothing  'Correct, matches the Date Taken item.
      .Genre_16 = Nothing  'Correct
      .Conductors_17 = Nothing
      .Tags_18 = Nothing  'Correct
      .Rating_19 = Nothing  'Correct
      .Authors_20 = Nothing  'Correct
      .Title_21 = Nothing  'Correct
      .Subject_22 = Nothing  'Correct
      .Categories_23 = Nothing  'Correct
      .Comments_24 = Nothing  'Correct
      .Copyright_25 = Nothing  'Correct
      .Hash_26 = Nothing  'in Paind.net
      .Length_27 = Nothing  'Correct
      .Bit_rate_28 = Nothing  'Correct
      .Protected_29 = Nothing  'Correct, Paint.net shows all unchecked.
      .Camera_model_30 = Nothing  'Correct
      .Dimensions_31 = Nothing  'Correct
      .Camera_maker_32 = Nothing  'Correct
      .Company_33 = Nothing  'Correct
      .File_description_34 = Nothing  'Correct
    End With
    uOp.Subr = ""
  End Sub

#End Region

End Class
