' Holds the program's shared global state as module-level structure values (paths, machine
' identity, application settings, user parameters, e-mail, database holders), which other code
' reads and writes directly. It also holds constant tables of texts, routine labels and enums.
' Most structures have an Initialised flag and an Initialise method that does its setup once, so a
' repeat call leaves earlier values alone. The setups read one another: uMachine needs uLIS.Dev,
' uApp needs uLIS's paths and uMachine.Development_machine, and uTables, uCon_help and uUser read
' values uApp has already set. That fixes the order they must run in. Being structures, they
' change in place only when called on the global field itself.
Imports System.DirectoryServices.AccountManagement

Public Module Declarations_common

''' <summary>
''' These are value-type fields. A call such as uLIS.Initialise() changes the global in place, but
''' assigning one to a local makes an independent copy that later changes to the global do not
''' reach.
''' </summary>
Public uLIS As udtVelneVel
Public uMachine As udtMachine
Public uApp As udtApplication
Public uTables As udtTables
Public uError As udtError
Public uDialogue As udtDialogue
Public uOp As udtOperation
''' <summary>
''' Four field descriptions that share the udtMemory_Fields layout, one table name plus unbounded
''' arrays. The arrays are Nothing until some routine sizes them.
''' </summary>
Public uDef_Log As udtMemory_Fields
Public uDef_Preference As udtMemory_Fields
Public uDef_International As udtMemory_Fields
Public uDef_Preference_common As udtMemory_Fields
''' <summary>
''' Two OleDb holders of the same shape. Their Initialise only replaces Database when handed a
''' non-empty name.
''' </summary>
Public uMemory As udtDatabase_oledb
Public uMemory_ProgFiles As udtDatabase_oledb
Public uUser As udtUser_Parameters
Public uCon_help As udtCon_help
Public uCrypt As udtEncryption
Public uActive As udtActive
Public uReg As udtRegistration
Public uLog As udtLog

''' <summary>
''' ANSI Win32 call. The caller must pass a string already padded to the buffer length and that
''' length in nSize. On return nSize is updated by the API and the buffer holds a null-terminated
''' name.
''' </summary>
Public Declare Function Get_this_user_fn Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
''' <summary>
''' GetSystemMetrics of user32 for SM_CXSCREEN (0) and SM_CYSCREEN (1), the primary screen's size in
''' pixels, read through Windows Forms: user32 is not on every machine the program runs on.
''' </summary>
Public Function Get_system_metrics_fn(ByVal nIndex As Integer) As Integer
    ' Any index other than 0 returns the height, so 1 gives the height and so would 5.
    Return If(nIndex = 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
End Function

Public Const cDeclarations_common_version As Date = #5/22/2021#

''' <summary>
''' Holds only constants and no instance data, so it works as a shared name space for log actions,
''' SQL verbs, operation labels and sentinel dates.
''' </summary>
Structure udtuStandard_texts

    Public Const Alphabetical As String = "Alphabetical"
    Public Const Chronological As String = "Chronological"
    Public Const Continue_ As String = "Continue"
    Public Const Diagnostic As String = "Diagnostic"
    Public Const Initiation As String = "Initiation"
    Public Const Cancelled As String = "Cancelled"
    Public Const Failed As String = "Failed"
    Public Const Completion As String = "Completion"
    Public Const Loading As String = "Loading"
    Public Const Main_start As String = "Main start"
    Public Const Password_upgrade As String = "Password upgrade"
    Public Const Retry As String = "Retry"
    Public Const Session_begin As String = " session begin"
    ''' <summary>
    ''' Starts with a space so it can be appended straight after a name to make a readable phrase.
    ''' </summary>
    Public Const Upgrading As String = "Upgrading..."
    Public Const Upgrade As String = "Upgrade"

    ''' <summary>
    ''' Keyword fragments that SQL text is built from. Callers add the table, column and value parts
    ''' around them.
    ''' </summary>
    Public Const Sql_alter As String = "ALTER TABLE"
    Public Const Sql_create As String = "CREATE"
    Public Const Sql_delete As String = "DELETE"
    Public Const Sql_insert As String = "INSERT INTO"
    Public Const Sql_modify As String = "MODIFY COLUMN"
    Public Const Sql_select As String = "SELECT"
    Public Const Sql_show As String = "SHOW"
    Public Const Sql_update As String = "UPDATE"

    Public Const Sql_build_alter As String = "Sql build alter"
    Public Const Sql_build_delete As String = "Sql build delete"
    Public Const Sql_build_insert As String = "Sql build insert"
    Public Const Sql_build_select As String = "Sql build select"
    Public Const Sql_build_update As String = "Sql build update"
    Public Const Sql_build_upsert As String = "Sql build upsert"
    Public Const Sql_fill As String = "Sql fill"
    Public Const Sql_write As String = "Sql write"

    Public Const Dataset_clear As String = "Dataset clear"
    Public Const Dataset_fill As String = "Dataset fill"
    Public Const Dataset_read As String = "Dataset read"

    ''' <summary>
    ''' A sentinel meaning "not done yet". uApp.Initialise stores it in the completion dates, and it
    ''' differs from a Date's default value, so an unassigned Date field does not equal it.
    ''' </summary>
    Public Const Date_null As Date = #1/1/1904#
    ''' <summary>
    ''' A time-only literal takes the default date part, so this equals an unassigned Date
    ''' (Nothing). Unlike Date_null, it cannot tell "unset" apart from "set to midnight".
    ''' </summary>
    Public Const Time_null As Date = #12:00:00 AM#
End Structure

''' <summary>
''' Form colours for the application. Initialise fills them once, so colours changed later survive
''' further Initialise calls.
''' </summary>
Structure udtColours
    Public Highlight As Color 'Normally used for the selected control.
    Public On_ As Color
    Public Off_ As Color
    Public Okay As Color
    Public Cancel As Color

    Public Initialised As Boolean
    Public Sub Initialise()
        If Me.Initialised = False Then
            Me.Highlight = Color.LemonChiffon
            Me.On_ = Color.DarkGreen
            Me.Off_ = Color.Red
            Me.Okay = Color.LightGreen
            Me.Cancel = Color.OrangeRed

            Me.Initialised = True
        End If

    End Sub

End Structure

''' <summary>
''' Paths and names shared by every application in the suite. Initialise derives them in a chain:
''' program files folder, then Resources, then Config.xml. The Dev flag read there feeds
''' uMachine.Development_machine.
''' </summary>
Structure udtVelneVel 'GalnoTor Systems
    Public Const Name_short As String = "GalnoTor Systems"
    Public Const Name_long As String = "GalnoTor Systems Limited"
    Public Dev As Boolean
    Public Development_path As String
    Public Const Domain As String = "velnevel.example"
    Public Const LIS_memory As String = "LIS_memory.mdb"
    Public Const LIS_memory_populated_password As String = "LIS_memory_populated_password.mdb"
    Public Const LIS_memory_populated_no_password As String = "LIS_memory_populated_no_password.mdb"
    Public Const LIS_memory_common As String = "LIS_memory_common.mdb"
    Public LLC As String
    Public Prog_file_path As String
    Public Profile_path As String
    Public Resources_path As String
    Public Config_loc As String
    Public Support_email As String

    Public Initialised As Boolean
    Public Sub Initialise()
        If Me.Initialised = False Then
            Me.Development_path = "C:\GalnoTor Systems"

            ' Reads the Name_long constant through the uLIS instance. The value is the same as
            ' reading it from the type.
            Me.LLC = uLIS.Name_long
            ' The roaming application data folder of the current user, with a fixed sub-folder.
            ' uMachine.Environment_dump and uUser.Resources_path are built under it.
            Me.Profile_path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & _
                                                                            "\GalnoTor Systems"
            ' ProgramFilesX86 points at the 32-bit program files folder, and on a 32-bit Windows
            ' it returns the ordinary Program Files folder.
            Me.Prog_file_path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFilesX86) & _
                                                                            "\GalnoTor Systems"
            ' Config_loc is built from Resources_path, which is built from Prog_file_path, so
            ' these three lines must stay in this order.
            Me.Resources_path = Me.Prog_file_path & "\Resources"
            Me.Config_loc = Me.Resources_path & "\Config.xml"
            ' Any exception, whether from reading the file or converting the result to Boolean, is
            ' swallowed. Dev then keeps its prior value, False on a fresh structure, so a missing
            ' Config.xml means not development.
            Try
                Me.Dev = XML_read_fn(Me.Config_loc, "Dev")
            Catch ex As Exception

            End Try

            ' Also resets the shared operation result, so code testing uOp.Success right after
            ' this sees False.
            uOp.Success = False
            Me.Support_email = "support@velnevel.example"
            Me.Initialised = True
        End If
    End Sub

End Structure
''' <summary>
''' Machine identity. Initialise decides Development_machine from the machine name and uLIS.Dev, and
''' Motherboard_id_determine reads the board serial number through WMI and caches it in
''' Motherboard_id.
''' </summary>
Structure udtMachine
    Public Name As String
    Public Environment_known As Boolean
    Public Os_major As Single
    Public Os_minor As Int16
    Public Os_name As String
    Public Const Brivitia_Surface_01 As String = "BRIVITIA-SURFACE-01"
    Public Development_machine_name As String
    Public Development_machine As Boolean
    Public Const Lis_Vm_Test_01 = "LIS-VM-TEST-01"
    Public Const Lis_Vm_Test_02 = "LIS-VM-TEST-02"
    Public Testing_machine As Boolean
    Public Motherboard_id As String
    Public Environment_dump As String
    Public Date_format As String

    Public Initialised As Boolean
    Public Sub Initialise()
        ' Initialised here is the same field as Me.Initialised.
        If Initialised = False Then
            Me.Development_machine_name = Brivitia_Surface_01

            Me.Name = System.Environment.MachineName
            If Me.Name = Me.Development_machine_name Then
                Me.Development_machine = True
            End If
            ' uLIS.Initialise must have run before this point, otherwise Dev is still False and
            ' this check never sets the flag.
            If uLIS.Dev = True Then
                Me.Development_machine = True
            End If
            ' Prefix checks on the machine name. Left returns the whole string when the name is
            ' shorter, so a short name simply fails to match. For example, "LIS-DEV-PC" gives
            ' "LIS-DEV", which matches the next test.
            If Left(Me.Name, 7) = "LIS_DEV" Then
                Me.Development_machine = True
            End If
            If Left(Me.Name, 7) = "LIS-DEV" Then
                Me.Development_machine = True
            End If
            If Left(Me.Name, 8) = "BRIVITIA_DEV" Then
                Me.Development_machine = True
            End If
            If Left(Me.Name, 8) = "BRIVITIA-DEV" Then
                Me.Development_machine = True
            End If
            ' Depends on uLIS.Profile_path, so uLIS must be initialised first or the path starts
            ' with a bare backslash.
            Me.Environment_dump = uLIS.Profile_path & "\Environment dump.txt"

            Me.Initialised = True
        End If

    End Sub 'udtMachine.Initialise()

    ''' <summary>
    ''' Queries Win32_BaseBoard only when Motherboard_id is empty, so a found serial number is
    ''' reused on later calls. The outcome goes to uOp.Success, and a failure is also shown on
    ''' frmMain's status label under the routine's label.
    ''' </summary>
    Public Sub Motherboard_id_determine()

        With Me
            Dim tMachine_Object As System.Management.ManagementObject
            Dim tSelect_query As System.Management.SelectQuery
            Dim tSearcher_object As System.Management.ManagementObjectSearcher
            Dim tEx As Exception
            ' tLocal.Success starts at udtBoolean_extended.Null (0), and only the Catch block
            ' moves it to False_.
            Dim tLocal As New udtLocals

            tLocal.Subr = "Motherboard id"
            ' Action is updated before each step so that a failure record can tell which step was
            ' running.
            tLocal.Action = "Main start"

            If .Initialised = False Then .Initialise()

            If uMachine.Development_machine = True Or uMachine.Testing_machine = True Or _
                                    uMachine.Name = udtMachine.Lis_Vm_Test_01 Or _
                                    uMachine.Name = udtMachine.Lis_Vm_Test_02 Then
                'Do nothing.
            Else
                Stop
            End If
            If .Motherboard_id = "" Then
                .Motherboard_id = ""

                tLocal.Action = "Dim tQuery"
                ' A SelectQuery given only a class name selects every property of every instance
                ' of that class.
                tSelect_query = New Management.SelectQuery("Win32_BaseBoard")

                tLocal.Action = "Dim tSearch"
                tSearcher_object = New Management.ManagementObjectSearcher(tSelect_query)
                tLocal.Action = "Dim tInfo"
                Try
                    ' Get() runs the query, and enumeration is where WMI errors show up. That is
                    ' why the Try wraps the loop and not the constructors above.
                    For Each tMachine_Object In tSearcher_object.Get()
                        ' Each instance overwrites the previous one, so with several boards the
                        ' last one enumerated wins. If SerialNumber is Nothing, ToString throws,
                        ' and that is caught below as a failure.
                        .Motherboard_id = tMachine_Object.Item("SerialNumber").ToString
                        ' Trim removes leading and trailing spaces from the stored value.
                        .Motherboard_id = Trim(.Motherboard_id)
                    Next

                Catch tEx

                    Stop
                    ' The message is kept only in tLocal. The shared uError is not touched here.
                    tLocal.Error_description = tEx.Message
                    tLocal.Success = udtBoolean_extended.False_

                End Try

            End If

            ' Clears the shared routine name now that this routine is done.
            uOp.Subr = ""

            ' Worked case: when no exception occurred, Success is still Null (0), which is not
            ' False_ (1), so uOp.Success becomes True. Only the Catch path leads to the failure
            ' branch.
            If tLocal.Success <> udtBoolean_extended.False_ Then
                uOp.Success = True
            Else
                uOp.Success = False
                frmMain.Statuslabel1_failed(tLocal.Subr)
            End If

        End With 'Me

    End Sub
End Structure
''' <summary>
''' Per-application state. Short_name and App_name must be set before Initialise, because the paths
''' and the run-count messages are built from them. Log_loc is rebuilt on every call.
''' </summary>
Structure udtApplication
    Public App_name As String
    Public Internal_name As String
    Public Short_name As String
    Public Name_for_log As String
    Public Name_for_preferences As String
    Public English_name As String
    Public App_build_number As Decimal
    Public App_revision_date As DateTime

    Public Const App_Template As String = "Template"
    Public Const App_Contacts_merge As String = "Contacts Merge"
    Public Const App_Financier_Personal_Edition As String = "Financier Personal Edition"
    Public Const App_Financier_Commercial_Edition As String = "Financier Commercial Edition"
    Public Const App_GalnoTor_Systems_Server As String = "GalnoTor Systems Server"
    Public Const App_Seer As String = "Seer"

    Public Appdata_path As String
    Public Colours As udtColours
    Public Debug As Boolean
    Public Default_left As Int16
    ''' <summary>
    ''' Fixed-width custom .NET format, four-digit year then two-digit month and day. Dates written
    ''' this way sort in date order when sorted as text.
    ''' </summary>
    Public Const Default_date_format As String = "yyyy.MM.dd"
    Public Const Default_date_long_format As String = "yyyy MMMM d"
    Public Default_top As Int16
    Public Default_tab As String
    Public Email_udt As udtEmail
    Public End_game As Boolean
    Public Environment_dump_emailed As Boolean
    Public Environment_dump_completed_date As DateTime
    Public Error_log_loc As String
    Public First_log_completed As Boolean
    Public First_run_completed_date As DateTime
    Public First_run_in_progress As Boolean
    Public Initialising As Boolean
    Public Log_loc As String
    Public Me_ As String
    Public Memory_check_completed_date As DateTime
    Public Preferences_loaded As Boolean
    Public Prog_file_path As String
    Public Resources() As String
    Public Run_count As udtRun_count_wizard
    Public Startup_sequence As Integer
    Public Shutdown As Boolean
    Public Sql_last_loc As String

    Public Progressbar_show As Boolean
    Public Progressbar_step As Integer
    Public Progressbar_steps_difference As Integer
    Public Progressbar_steps_total As Integer

    Public Terminating As Int16
    Public Upgraded As Boolean

    Public Initialised As Boolean
    Public Sub Initialise()
        If Me.Initialised = False Then
            ' Colours depend on nothing else, so they are set up first.
            Me.Colours.Initialise()

            ' The program-file and profile paths used below come from uLIS.
            If uLIS.Initialised = False Then uLIS.Initialise()
            ' Kernel_local_pre is called while no log name is set yet. The Log_loc built at the
            ' end needs Name_for_log to be non-empty.
            If Me.Name_for_log = "" Then Kernel_local_pre()

            ' Refers to frmMain's default instance, so the main form and its tabs are reached from
            ' here. They are also needed by the run-count messages below.
            frmMain.Statuslabel1_set("", False)
            Me.Default_tab = frmMain.tabHome.Name

            Me.Default_top = 0
            ' The screen height minus the working area height, which is the space the taskbar
            ' takes when it sits at the top or bottom. For example, 1080 - 1040 = 40 gives
            ' Default_top 40, while a side taskbar gives 0 and leaves it at 0.
            If (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) > Me.Default_top Then Me.Default_top = CShort(My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height)
            Me.Default_tab = frmMain.tabHome.Name
            ' Marks SMTP as working so the first send gets tried.
            Me.Email_udt.Smtp_working = True
            ' Completion dates start at the sentinel, meaning never done.
            Me.Environment_dump_completed_date = udtuStandard_texts.Date_null
            Me.First_run_completed_date = udtuStandard_texts.Date_null
            Me.Memory_check_completed_date = udtuStandard_texts.Date_null
            ' ReDim (9) gives indices 0 to 9. Names go into 1 to 9, and element 0 stays Nothing.
            ReDim Me.Resources(9)
            Me.Resources(1) = "Alert.wav"
            Me.Resources(2) = "Critical.png"
            Me.Resources(3) = "Exclamation.jpg"
            Me.Resources(4) = "Gear.png"
            Me.Resources(5) = "Info_tree.jpg"
            Me.Resources(6) = "Information.jpg"
            Me.Resources(7) = "LIS.gif"
            Me.Resources(8) = "Ready.wav"
            Me.Resources(9) = "LIS_memory_populated_password.mdb"

            If uMachine.Development_machine = True Then
                ' The array grows by one. GetLength(0) is 10, so ReDim Preserve (10) gives 11
                ' elements, and the new name goes to index 11 - 1 = 10 while the existing entries
                ' are kept.
                ReDim Preserve Me.Resources(Me.Resources.GetLength(0))
                Me.Resources(Me.Resources.GetLength(0) - 1) = "LIS_memory_populated_no_password.mdb"
            End If
            Me.Me_ = uLIS.Prog_file_path & "\" & Me.Short_name

            ' Uses the global uApp.Short_name rather than Me.Short_name. The two match only when
            ' Initialise is called on uApp itself.
            Me.Appdata_path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & _
                                          "\GalnoTor Systems\" & uApp.Short_name
            Me.Error_log_loc = Me.Appdata_path & "\" & Me.Short_name & " error log.txt"
            ' Same path as Me_ above.
            Me.Prog_file_path = uLIS.Prog_file_path & "\" & Me.Short_name
            Me.Sql_last_loc = Me.Appdata_path & "\" & Me.Short_name & " sql last.txt"
            ' Both arrays are sized only once, with indices 0 to 2. Slot 0 is left unused, and
            ' slots 1 and 2 pair a run count with its message.
            If Me.Run_count.Iteration Is Nothing Then
                ReDim Me.Run_count.Iteration(2)
                ReDim Me.Run_count.Iteration_message(2)
            End If
            ' Run counts at which the two questions are asked. The messages below read App_name
            ' and the settings tab caption at this moment, so a later rename does not reach them.
            Me.Run_count.Iteration(1) = 3
            Me.Run_count.Iteration_message(1) = "Looks like you've run " & uApp.App_name & " a few times. Do you want to start at the Home tab (or the last tab you used)?" & vbNewLine
            Me.Run_count.Iteration_message(1) &= "You can set this in Edit menu: " & frmMain.tabSettings.Text & "."
            Me.Run_count.Iteration(2) = 7
            Me.Run_count.Iteration_message(2) = "Looks like you've run " & uApp.App_name & " a few times. Do you want to set the amount of speech " & uApp.App_name & " uses?" & vbNewLine
            Me.Run_count.Iteration_message(2) &= "You can set this in Edit menu: " & frmMain.tabSettings.Text & "."
            ' Worked values: a total of 0 or 24 becomes 26, while 25 or 30 is left as it is.
            If Me.Progressbar_steps_total < 25 Then Me.Progressbar_steps_total = 26 'This arrangement is so the registration form can come up automatically if necessary.

            Me.Initialised = True

        End If

        ' Runs outside the Initialised guard, so every call rebuilds Log_loc. Because the name
        ' contains the current year, a call in a new year points logging at a new file.
        If Me.Appdata_path = "" Or Me.Name_for_log = "" Then
            Stop
            Me.Log_loc = ""
        Else
            ' For example, Appdata_path "...\Demo" and Name_for_log "Demo" give "...\Demo\Demo log
            ' <year>.txt".
            Me.Log_loc = Me.Appdata_path & "\" & Me.Name_for_log & " log " & CStr(Year(Now)) & ".txt"

        End If

    End Sub
End Structure

''' <summary>
''' Table names. Log is derived from uApp.Name_for_log, so uApp must carry that name first. For
''' example, "Demo" gives "Demo_log".
''' </summary>
Structure udtTables
    Public Log As String
    Public Const Preference As String = "Preference"
    Public Const Information_Schema_Columns As String = "Information_Schema.Columns"

    Public Initialised As Boolean
    Public Sub Initialise()
        If Me.Initialised = False Then
            Me.Log = uApp.Name_for_log & "_log"
            Me.Initialised = True
        End If
    End Sub

End Structure

Structure udtError
    Public Number As Decimal
    Public Source As String
    Public Description As String
    Public Last_error_sub As String
    Public Message As String
    Public Reported As Boolean
    Public Count As Int32
    Public Extra As String

    ''' <summary>
    ''' A Const, so it is shared by every udtError value and is not stored in each instance.
    ''' </summary>
    Public Const Infinite_loop_limit As Int32 = 20
    Public Speech_error_reported As Boolean

End Structure

''' <summary>
''' The result of the latest shared operation. Initialise resets only the name, caller, success and
''' result fields, and leaves the form flags and Diagnostics as they are.
''' </summary>
Structure udtOperation
    Public Subr As String
    Public Called_from As String
    Public Event_ As String
    Public Success As Boolean
    Public Administer As Boolean
    Public Diagnostics As udtDiagnostic
    Public Form_initialising As Boolean
    Public Form_updating As Boolean
    Public Form_refreshing As Boolean
    Public Form_loaded As Boolean 'It is not used an test if Me.form_load() has started running again this Session.
    Public Result As String

    Public Sub Initialise()
        Me.Subr = ""
        Me.Called_from = ""
        Me.Success = False
        Me.Result = ""

    End Sub

End Structure

''' <summary>
''' Holds one Access database through OleDb: its file, connection, command, adapter and dataset,
''' plus upgrade and error bookkeeping.
''' </summary>
Structure udtDatabase_oledb 'Connected to oleDBC tables in Microsoft ACE Access 2007+.

    Public Database As String
    Public Database_version As Integer
    Public Table_name As String
    Public Conn_str As String
    Public Cmd_str As String
    Public Conn As Data.OleDb.OleDbConnection
    Public Cmd As Data.OleDb.OleDbCommand
    Public Data_adapter As OleDb.OleDbDataAdapter
    Public Dataset As Data.DataSet
    Public Attempt As Integer
    Public Changed As Boolean
    Public Error_ As String
    Public Error_table As String
    Public Indent As String
    Public Rows_affected As Int16
    Public Speech_marks_required As Boolean
    Public Success As Boolean
    Public Upgrade_table As String
    Public Upgrade_counter As Integer
    Public Upgrade_in_progress As Boolean
    Public Use_password As Boolean

    Public Initialised As Boolean
    ''' <summary>
    ''' The argument is not changed despite ByRef. An empty name keeps whatever Database held
    ''' before, so a repeat call with "" is harmless.
    ''' </summary>
    Public Sub Initialise(ByRef tDatabase As String)
        If Me.Initialised = False Then
            Me.Initialised = True
        End If
        If tDatabase <> "" Then
            Me.Database = tDatabase
        End If

    End Sub 'udtMemory.Initialise()
End Structure

''' <summary>
''' User-specific values. Initialisation fills the paths, speech level, first name and window
''' position once, and can raise the wizard step maximum.
''' </summary>
Structure udtUser_Parameters
    Public Appdata_path As String
    Public Cancel As Boolean
    Public First_name As String
    Public First_run_wizard As Boolean
    Public First_run_wizard_max As Int16
    Public First_run_wizard_step As Short
    Public First_run_wizard_loading As Boolean
    Public First_run_wizard_completed As Boolean
    Public Main_top As Short
    Public Main_left As Short
    Public Main_width As Short
    Public Main_height As Short
    Public Min_sys_tray As Boolean
    Public My_dox As String 'Empty means choosable from the selection of direcs = drive:.
    Public Preferences_changed As Boolean
    Public Profile_path As String
    Public Resources_path As String
    Public Speech As Integer
    ''' <summary>
    ''' Null means no choice recorded yet, which is different from Off.
    ''' </summary>
    Public Start_home_tab As udtStandard_off_on
    Public Start_maximised As Boolean
    Public Taskbar_location As Taskbar_Location
    Public Tab_last As String
    Public Theme As udtTheme

    Public Initialised As Boolean
    Public Sub Initialisation(Optional ByRef tFirst_run_wizard_max As Int16 = 0)

        ' Initialised is set only inside the inner Appdata_path test. If Appdata_path was already
        ' filled, Initialised stays False, so the next call enters again, while the wizard maximum
        ' below is still applied.
        If Me.Initialised = False Then
            Dim tString As String

            If Me.Appdata_path = "" Then
                Me.Appdata_path = Environ("APPDATA")
                ' The roaming application data folder.
                Me.Appdata_path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
                Me.Profile_path = Environ("UserProfile")
                ' Built under uLIS.Profile_path in the user's application data, which is a
                ' different folder from uLIS.Resources_path under program files.
                Me.Resources_path = uLIS.Profile_path & "\Resources"
                Me.Speech = 2
                ' No Try here, so any exception from the directory lookup goes to the caller.
                tString = UserPrincipal.Current.DisplayName()
                Me.First_name = Environ("USERNAME")
                Me.First_name = tString
                ' Keeps the first word. For example, "first second" has its space at position 6,
                ' so Left takes 5 characters and gives "first", which Title_case_fn then changes.
                If InStr(Me.First_name, " ") > 0 Then
                    Me.First_name = Left(Me.First_name, CInt(InStr(Me.First_name, " ")) - 1)
                End If
                Me.First_name = Title_case_fn(Me.First_name)
                ' Copies uApp's defaults, so uApp.Initialise should run first or both stay 0.
                Me.Main_top = uApp.Default_top
                Me.Main_left = uApp.Default_left

                Me.Initialised = True
            End If
            ' Only a positive argument replaces the stored maximum. The default 0 leaves it
            ' unchanged.
            If tFirst_run_wizard_max > 0 Then Me.First_run_wizard_max = tFirst_run_wizard_max

        End If

    End Sub

End Structure

''' <summary>
''' Context-help texts for each tab. They embed uApp.App_name and uLIS.Support_email as they are
''' when Initialise runs.
''' </summary>
Structure udtCon_help
    Public Default_ As String
    Public Brought As String
    Public F1_default As String
    Public Home_default As String
    Public FRW_default As String
    Public About_default As String
    Public Diagnostic_default As String
    Public Memory_query_default As String
    Public Password_default As String
    Public Settings_default As String
    Public System_information_default As String
    Public Initialised As Boolean
    ''' <summary>
    ''' Writes the texts to the global uCon_help but sets Me.Initialised. Called on the global, both
    ''' land on the same value. Called on a copy, only the copy is marked done.
    ''' </summary>
    Public Sub Initialise()
        If Me.Initialised = False Then
            uCon_help.FRW_default = "This is the First Run Wizard tab. This guides you through learning to use " & uApp.App_name & "."
            uCon_help.Default_ = _
                  "This text box is context-sensitive help. The help shown here dependends on what you point to, or what you select." & vbNewLine
            uCon_help.Default_ &= "Try pointing to the items in this window, to see."
            uCon_help.F1_default = "GalnoTor Systems help is not accessed from the F1 key, but is on screen at all times in this field, Context Sensitive Help." & vbNewLine
            uCon_help.F1_default &= "If you have a question that has not been answered by that, please email GalnoTor Systems Support, at " & uLIS.Support_email & "."
            uCon_help.Home_default = "This the Home tab. It shows a brief introduction to " & uApp.App_name & "."
            uCon_help.About_default = "This tab shows information about GalnoTor Systems, and about " & uApp.App_name & "."
            uCon_help.Diagnostic_default = "This tab lets you run diagnostic tests, and shows the results of them."
            uCon_help.Memory_query_default = "This tab lets you remember something."
            uCon_help.Password_default = "This tab lets you enter a password."
            uCon_help.Settings_default = "This tab shows the options (settings, preferences) available to you in " & uApp.App_name & ", and the status of some values."
            uCon_help.System_information_default = "This tab gives detailed system information."
            Me.Initialised = True
        End If

    End Sub

End Structure


Structure udtEncryption
    Public Plaintext As String
    Public Cyphertext As String
    Public Private_key As String
    Public Test As Boolean
    Public Temp As String
    Public i As Int32 'Used in For loops.
    Public j As Int32 'Used in For loops.
    Public User_name As String
    Public Password As String

    Public Initialised As Boolean
    ''' <summary>
    ''' Sets Private_key once. udtEmail.Initialise calls this when the key is still empty.
    ''' </summary>
    Public Sub Initialise()
        If Me.Initialised = False Then
            Me.Private_key = _
                                  "PRIVATE_KEY_PLACEHOLDER"
            Me.Initialised = True
        End If

    End Sub

End Structure


''' <summary>
''' Settings for the active country and currency. Initialise only supplies the currency number
''' format.
''' </summary>
Structure udtActive
    Public Country As String
    Public Currency_tla As String
    Public Currency_symbol As String
    Public Currency_format As String
    Public Corporation_name As String
    Public Branch_name As String

    Public Initialised As Boolean
    Public Sub Initialise()
        If Me.Initialised = False Then
            ' A custom .NET numeric format: group separators, at least one integer digit and
            ' exactly two decimals. For example, 1234.5 gives "1,234.50" and 0 gives "0.00", with
            ' the current culture's separators.
            Me.Currency_format = "##,###,###,##0.00"
            Me.Initialised = True
        End If

    End Sub
End Structure

''' <summary>
''' Settings for outgoing e-mail. Initialise resets the message fields on every call and builds the
''' SMTP client once, and Prepare_Email_message fills the current MailMessage.
''' </summary>
Structure udtEmail

    Public Recipient_address As String
    Public From_address As String
    Public Subject As String
    Public Body As String
    Public Attachment_loc As String
    Public Attachment As System.Net.Mail.Attachment
    Public From_password As String
    Public Smtp_working As Boolean
    Public Smtp_server As String
    Public Smtp_client As System.Net.Mail.SmtpClient
    Public Email_message As System.Net.Mail.MailMessage

    Public Initialised As Boolean
    Public Sub Initialise()

        ' These resets run on every call, before the guard, so each Initialise starts a fresh
        ' MailMessage with no recipients or attachment.
        Me.Recipient_address = ""
        Me.Subject = ""
        Me.Body = ""
        Me.Attachment_loc = ""
        Me.Attachment = Nothing
        Me.Smtp_working = True 'so it tests during the first instance.
        Me.Email_message = New System.Net.Mail.MailMessage

        'If this is not put in place strange, hard-to-pin-down error occur. Probably a result of one of the bits of code being executed only once, but not after that,
        '  depending on whether it assumes "that" hasn't already been called.
        If Me.Initialised = False Then
            ' The key must exist before Crypt_rc4_fn uses it just below.
            If uCrypt.Private_key = "" Then uCrypt.Initialise()

            Me.From_address = "sender@mail.example"
            uCrypt.Plaintext = "ENCRYPTED_PASSWORD_PLACEHOLDER"
            ' uCrypt.Plaintext is left holding the input string after this call.
            Me.From_password = Crypt_rc4_fn(uCrypt.Plaintext, uCrypt.Private_key, False)
            ' TEMPLATE_SMTP_SERVER, where it is set, points the program at another mail server.
            Me.Smtp_server = If(Environ("TEMPLATE_SMTP_SERVER") <> "", Environ("TEMPLATE_SMTP_SERVER"), "smtp.live.com")

            ' Host and credentials are read from uApp.Email_udt, not Me. This method must
            ' therefore be called on uApp.Email_udt, or the client gets whatever that instance
            ' holds.
            Me.Smtp_client = New System.Net.Mail.SmtpClient
            With Me.Smtp_client
                .Host = uApp.Email_udt.Smtp_server
                .EnableSsl = True
                .Credentials = New System.Net.NetworkCredential(uApp.Email_udt.From_address, uApp.Email_udt.From_password)
                ' With EnableSsl, SmtpClient upgrades the connection on port 587 through STARTTLS
                ' before sending the credentials.
                .Port = 587
            End With

            Me.Initialised = True

        End If

    End Sub

    ''' <summary>
    ''' Always fills uApp.Email_udt's message, whatever instance it is called on. Call Initialise
    ''' first, because To.Add appends and a second call on the same message would add a second
    ''' recipient.
    ''' </summary>
    Public Sub Prepare_Email_message()

        With uApp.Email_udt.Email_message
            ' MailAddress throws on an empty or malformed address, and To.Add throws on an empty
            ' recipient string, so these fields must be filled beforehand.
            .From = New System.Net.Mail.MailAddress(uApp.Email_udt.From_address, "GalnoTor Systems")
            .To.Add(uApp.Email_udt.Recipient_address)
            .Subject = uApp.Email_udt.Subject
            If uApp.Email_udt.Attachment_loc IsNot Nothing Then
                If uApp.Email_udt.Attachment_loc <> "" Then
                    ' Opening the attachment reads the file path now. A missing file throws here,
                    ' before anything is sent.
                    uApp.Email_udt.Attachment = New Net.Mail.Attachment(uApp.Email_udt.Attachment_loc)
                End If
            End If
            ' If Attachment_loc is empty but Attachment is left from earlier, that attachment is
            ' still added. Initialise clears it to prevent this.
            If uApp.Email_udt.Attachment IsNot Nothing Then .Attachments.Add(uApp.Email_udt.Attachment)
            .Body = uApp.Email_udt.Body
        End With

    End Sub

End Structure

Enum Taskbar_Location As Integer
    Top = 0
    Bottom = 1
    Left = 2
    Right = 3
End Enum

''' <summary>
''' Warning has the same value as Exclamation. The two compare equal, and Enum.ToString on that
''' value may give either name.
''' </summary>
Enum udtAlert_types As Integer
    Null = 0
    Critical = 1
    Exclamation = 2
    Information = 3
    Warning = Exclamation
End Enum

''' <summary>
''' Labels for routines, stored in Subr and Action fields and in status and log messages.
''' Motherboard_id_fn matches the literal label Motherboard_id_determine uses.
''' </summary>
Structure udtApplication_subroutine_names
    Public Const Environment_determine As String = "Detect environment"
    Public Const Operating_system_determine As String = "Detect operating system"
    Public Const Detect_country As String = "Detect country"
    Public Const First_run As String = "First run"
    Public Const First_run_make_folders As String = "First run make folders"
    Public Const First_run_check_resources As String = "First run check resources"
    Public Const Installed_check As String = "Installed check"
    Public Const Check_run_count As String = "Check run count"
    Public Const Check_run_count_after_dialogue_tab As String = "Check run count after dialogue tab"
    Public Const Speak_it As String = "Speak it"
    Public Const Speak_greeting As String = "Speak greeting"
    Public Const English_convert_fn As String = "Convert to English"
    Public Const Title_case_fn As String = "Convert to Title Case"
    Public Const Clipboard_copy_to As String = "Clipboard copy to"
    Public Const Sound_alert As String = "Sound alert"
    Public Const Ready As String = "Ready"
    Public Const Get_taskbar_location As String = "Get taskbar location"
    Public Const Msgbox_LIS_top As String = "Msgbox LIS top"
    Public Const Msgbox_LIS As String = "Msgbox LIS"
    Public Const Inputbox_LIS_top As String = "Inputbox LIS top"
    Public Const Inputbox_LIS As String = "Inputbox LIS"
    Public Const Input_chooser_top_LIS As String = "Input chooser top LIS"
    Public Const Dialogue_clear As String = "Dialogue clear"
    Public Const XML_read_fn As String = "XML read"
    Public Const Environment_dump As String = "Environment dump"
    Public Const Environment_dump_email As String = "Environment dump email"
    Public Const Log_write As String = "Log write"
    Public Const Sql_write As String = "Sql write"
    Public Const Config_xml_create As String = "Config.xml create"
    Public Const File_properties_determine_fn As String = "File properties determine"
    Public Const Me_update As String = "Me update"
    Public Const Motherboard_id_fn As String = "Motherboard id"
    Public Const Registry_get_value_fn As String = "Registry get value"
    Public Const Registration As String = "Registration"
    Public Const Registration_request As String = "Registration request"
    Public Const Registration_request_email As String = "Registration request email"
    Public Const Registration_request_detail As String = "Registration request detail"
    Public Const Registration_code_submission_fn As String = "Registration code submission"
    Public Const Registration_code_fn As String = "Registration code"
    Public Const Registration_validate_email_fn As String = "Registration validate email"
    Public Const Register As String = "Register"
    Public Const Error_clear As String = "Error clear"
    Public Const Error_display As String = "Error display"
    Public Const Error_email As String = "Email the error file"
    Public Const Error_write_micron As String = "Error write micron"
    Public Const Error_write_mega As String = "Error write mega"
    Public Const Infinite_loop As String = "Infinite loop"
    Public Const Version_check As String = "Version check"
    Public Const Version_check_after_dialogue_tab As String = "Version check after dialogue tab"
    Public Const Version_check_sub_01 As String = "Version check sub 01"
    Public Const Version_check_sub_02 As String = "Version check sub 02"
    Public Const Extract_transform_load_Kernel_vb As String = "Extract transform load Kernel_vb"
    Public Const Module_list_load As String = "Module list load"
    Public Const App_revision_upgrade As String = "App_revision upgrade"
    Public Const End_game As String = "End game"
    Public Const Memory_create As String = "Memory create"
    Public Const uMemory_copy_from_progfiles As String = "uMemory copy from progfiles"
    Public Const Database_password_upgrade As String = "Database password update"
    Public Const Database_table_create As String = "Database table create"
    Public Const Database_instantiate As String = "Database instantiate"
    Public Const Memory_instantiate As String = "Memory instantiate"
    Public Const tDb_point_to_uMemory As String = "tDb point to uMemory"
    ''' <summary>
    ''' This text and the next one are identical, so they cannot tell the two routines apart in a
    ''' log.
    ''' </summary>
    Public Const Memory_Define_log As String = "(Specific to that sub-routine.)"
    Public Const Memory_define_International As String = "(Specific to that sub-routine.)"
    Public Const Database_diagnostic_00 As String = "Database diagnostic 00"
    Public Const Database_diagnostic_level_05 As String = "Database diagnostic level 05"
    Public Const Database_diagnostic_level_05_part_01 As String = "Database diagnostic level 05, part 01"
    Public Const Database_diagnostic_level_05_part_02 As String = "Database diagnostic level 05, part 02"
    Public Const Database_diagnostic_level_05_part_03 As String = "Database diagnostic level 05, part 03"
    Public Const Database_diagnostic_level_05_part_04 As String = "Database diagnostic level 05, part 04"
    Public Const Database_upgrade_insert As String = "Database upgrade insert"
    Public Const Database_upgrade_insert_one As String = "Database upgrade insert one"
    Public Const Diagnostic_all_tables As String = "Diagnostic all tables"
    Public Const Data_fix_currency_sign_to_currency_symbol As String = "Data fix currency_sign to currency_symbol"
    Public Const Data_fix_currency_to_currency_ As String = "Data fix Currency to Currency_"
    Public Const Data_fix_field_rename As String = "Data fix field rename"
    Public Const Preference_insert_first As String = "Preference insert first"
    Public Const Preferences_load As String = "Preferences load"
    Public Const Preferences_write As String = "Preferences write"
    Public Const Preferences_write_one As String = "Preferences write one"
    Public Const Preferences_duplicate_fix As String = "Preferences duplicate fix"
    Public Const Log_write_memory As String = "Log write memory"
    Public Const Database_general As String = "Database general"
    Public Const Database_general_detect_table As String = "Database general detect table"
    Public Const Sql_conditioning As String = "Sql conditioning"
    Public Const Database_error_handler As String = "Database error handler"
    Public Const Database_query_one_fn As String = "Database query one"
    Public Const Memory_query_one_fn As String = "Memory query one"
    Public Const Last_use_fn As String = "Last use"
    Public Const Country_detect_from_uMemory_ProgFiles As String = "Country detect from uMemory_ProgFiles"
    Public Const Database_clear_partial As String = "Database clear partial"
    Public Const Ftp_download_prep As String = "Ftp download preparation"
    Public Const Ftp_download As String = "Ftp download"
    Public Const Internet_connection_check As String = "Internet connection check"
    Public Const Get_default_browser_fn As String = "Get default browser"
    Public Const Url_validate_fn As String = "Url validate"
    Public Const Email_validate_fn As String = "Email validate"
    Public Const Me_web_update As String = "Me web update"
    Public Const Country_settings_scrape As String = "Country settings scrape"
    Public Const Check_run_count_local As String = "Check run count local"
    Public Const Insert_sample_data As String = "Insert sample data"
    Public Const Encrypt_or_decrypt_fn As String = "Encrypt or decrypt"
    Public Const Encrypt_array_fn As String = "Encrypt array"
    Public Const Encrypt_byte_fn As String = "Encrypt byte"
    Public Const String_to_byte_array_fn As String = "String to byte array"
    Public Const Unicode_bytes_to_string_fn As String = "Unicode bytes to string"
    Public Const Encrypt_LIS_fn As String = "Encrypt LIS"
    Public Const Encrypt_LIS_two_fn As String = "Encrypt LIS two"
    Public Const Encrypt_it_fn As String = "Encrypt it"
    Public Const Crypt_rc4_fn As String = "Crypt rc4"
    Public Const RC4_processor_fn As String = "RC4 processor"
    Public Const Email_smtp_test As String = "Email smtp test"
    Public Const Email_smtp_send_fn As String = "Email smtp send"
    Public Const Memory_create_local As String = "Memory create local"
    Public Const Database_instantiate_local As String = "Database instantiate local"
    Public Const Database_diagnostic_local As String = "Database diagnostic local"
    Public Const Preferences_load_local As String = "Preferences load local"
    Public Const Preferences_write_local As String = "Preferences write local"
    Public Const Credit_card_number_check As String = "Credit card number check"
    Public Const Luhn_check As String = "Luhn check"
    Public Const Nested_if_01 As String = "Nested if 01"
    Public Const Nested_if_02 As String = "Nested if 02"
    Public Const Geo_location_get_location_info_fn As String = "Geo location get location info"
    Public Const Geo_location_detect As String = "Geo location detect"
    Public Const Geo_location_get_location_property As String = "Get location property"
    Public Const Read_id3_v2_tag As String = "Read id3 v2 tag"
    Public Const Read_id3_v2_tag_v2 As String = "Read id3 v2 tag v2"
    Public Const Form_load As String = "Form load"
    Public Const frmMain_FormClosed As String = "frmMain_FormClosed"
    Public Const Form_refresh As String = "Form refresh"
    Public Const btnContext_more_Click As String = "btnContext_more_Click"
    Public Const Enter_registration_code As String = "Enter registration code"
    Public Const Key_handle As String = "Key handle"
    Public Const tabControl_top_tabs_show As String = "TabControl_top tabs show"
    Public Const tabControl_top_SelectedIndexChanged As String = "TabControl_top_SelectedIndexChanged"
    Public Const Top_dialogue_preparation As String = "Top dialogue preparation"
    Public Const top_dialogue_okay_button_Click_handler As String = "Top dialogue_okay_button_Click_handler"
    Public Const top_dialogue_cancel_button_Click As String = "Top dialogue_cancel_button_Click"
    Public Const tabFirst_run_wizard_preparation As String = "tabFirst_run_wizard preparation"
    Public Const First_run_wizard_set As String = "First run wizard set"
    Public Const btnFirst_run_next_Click As String = "btnFirst_run_next_Click"
    Public Const tabControl_main_show_tabs As String = "tabControl_main tabs show"
    Public Const tabControl_main_SelectedIndexChanged As String = "tabControl_main_SelectedIndexChanged"
    Public Const Variable_update As String = "Variable update"
    Public Const Form_fill As String = "Form fill"
    Public Const btnDiagnostic_environment_dump_Click As String = "btnDiagnostic_environment_dump_Click"
    Public Const btnDiagnostic_first_run_Click As String = "btnDiagnostic_first_run_Click"
    Public Const btnDiagnostic_check_memory_structure_Click As String = "btnDiagnostic_check_memory_structure_Click"
    Public Const btnDiagnostic_check_all_Click As String = "btnDiagnostic_check_all_Click"
    Public Const tabMemory_query_preparation As String = "tabMemory_query preparation"
    Public Const tabClient_registration_preparation As String = "tabClient registration preparation"
    Public Const txtReg_rcv_code_LostFocus As String = "txtReg_rcv_code_LostFocus"
End Structure

''' <summary>
''' Null is 0, the default of any Integer-based enum, so a new udtLocals starts with Success Null.
''' Tests therefore compare against False_ rather than True_.
''' </summary>
Enum udtBoolean_extended As Integer
    Null = 0
    False_ = 1
    True_ = 2
End Enum

Structure udtDiagnostic
    Public In_progress As Boolean
    Public All_tables_in_progress As Boolean
    Public All_tables_done As Boolean
End Structure

''' <summary>
''' State for one dialogue: its type, alert, prompt, position and response. The hover texts are
''' constants shared by every dialogue.
''' </summary>
Structure udtDialogue
    Public Dialogue_type As udtDialogue_types
    Public Alert As udtAlert_types
    Public Combobox_last As Declarations.udtDialogue_combobox_items
    Public Parent As Object
    Public Prompt As String
    Public Dialogue_result As DialogResult
    Public Position As udtDialogue_position
    Public Response_num As Integer
    Public Response_str As String
    Public Active As Boolean
    Public Called_from As String
    Public Const txtPrompt_MouseHover As String = "This is asking you a question."
    Public Const txtResponse_MouseHover As String = "This is a suggested response."
    Public Const cboResponse_MouseHover As String = "Select from one of the available options."
    Public Const Okay_button_MouseHover As String = "Click the Okay button when you are happy with your response."
    Public Const Cancel_button_MouseHover As String = "Click the Cancel button to cancel this choice."
End Structure

''' <summary>
''' The aliases reuse the first five values, so Centre_on_form = Full. A Select Case that lists both
''' names as separate cases only ever reaches the first one.
''' </summary>
Enum udtDialogue_position As Integer
    Null = 0
    Full = 1
    Top_left = 2
    Top_right = 3
    Bottom_left = 4
    Bottom_right = 5
    ' The names frmDialogue_Load places the dialogue by, joined to the positions the callers pass.
    Centre_on_form = Full
    Under_parent_control = Top_left
    Under_dialogue_box = Top_right
    Under_HTML_edit = Bottom_left
    Under_right_edge_of_HTML_edit = Bottom_right
End Enum

''' <summary>
''' Combo_list, Combo_box and Yes_no_cancel all equal Chooser (1), so code cannot tell them apart.
''' Memory_query, Password and ProgressBar carry on from 6.
''' </summary>
Enum udtDialogue_types As Integer
    Null = 0
    Chooser = 1
    Okay_only = 2
    Okay_cancel = 3
    Yes_no = 4
    Question = 5
    ' The names the dialogue code tests, joined to the types the callers set.
    Combo_list = Chooser
    Combo_box = Chooser
    Yes_no_cancel = Chooser
    Ok_or_Cancel = Okay_cancel
    Yes_or_no = Yes_no
    Text_entry = Question
    Text_box = Question
    Free_text = Question
    Memory_query = 6
    Password = 7
    ProgressBar = 8
End Enum

''' <summary>
''' The stages of frmMain_Load_part_02. They follow frmMain_Load's stages 1 to 6 and
''' Environment_determine's stages 7 to 26, in the order they run.
''' </summary>
Enum StartupSequenceType As Integer
    ''' <summary>
    ''' The values run contiguously from 27 to 38 in order, so inserting a stage means renumbering
    ''' every member after it.
    ''' </summary>
    Environment_determined = 27
    Preset_form_elements = 28
    Preset_form_locations = 29
    Set_or_hide_form_elements_part_2 = 30
    Show_tabs = 31
    Speak_greeting = 32
    Greeting_part_2 = 33
    Greeting_part_3 = 34
    Test_for_key_press = 35
    Take_command_line_arguments = 36
    Fill_details_controls = 37
    StartupSequenceComplete = 38
End Enum

''' <summary>
''' From Memory_instantiate's stage on, the memory exists and Log_write also writes to it.
''' </summary>
Enum e_Startup_sequence As Integer
    MEMORY_check_database_prefix_table_exists = 18
End Enum

''' <summary>
''' Log_write's speech levels, on the scale of the speech setting: 0 mute, 1 some, 2 verbose.
''' </summary>
Enum e_Speech_level As Integer
    Minimal = 1
End Enum

Structure udtLog
    ''' <summary>
    ''' Diagnostic messages are logged at speech level 1.
    ''' </summary>
    Public Const Diagnostic As Integer = e_Speech_level.Minimal
End Structure

''' <summary>
''' uApp.Terminating counts requests to terminate, one at a time, so not terminating is 0 in each.
''' </summary>
Enum e_Termination_state As Integer
    ''' <summary>
    ''' There is no member for the value 2.
    ''' </summary>
    [Continue] = 0
    Terminating_phase_1 = 1
    Terminating_phase_3 = 3
End Enum

''' <summary>
''' This enum and the next two each name only 0, the default value of an Integer-based enum, so a
''' field of these types starts at that member.
''' </summary>
Enum udtTerminating_levels As Integer
    none = 0
End Enum

Enum udtTerminating As Integer
    No = 0
End Enum

Enum udtTerminate As Integer
    No = 0
End Enum

''' <summary>
''' Which form phase termination is in, with 0 meaning not terminating.
''' </summary>
Enum ENUM_TERMINATING As Integer
    False_ = 0
    Form_loading = 1
    Form_unloading = 2
    Form_closing = 3
End Enum

''' <summary>
''' Holds the properties of one file and the source and destination of a copy.
''' </summary>
Structure udtFile
    Public File_attributes As String
    Public File_creation_time As DateTime
    Public File_exists As Boolean
    Public File_extension As String
    Public File_full_name As String
    Public File_is_read_only As Boolean
    Public File_last_access_time As DateTime
    Public File_last_write_time As DateTime
    Public File_length As Long
    Public File_name As String
    Public File_path As String
    Public File_short_name As String
    Public Path_delimiter As String
    Public Free_file As Short
    Public Extended As Object
    Public Copy_source As String
    Public Copy_source_path As String
    Public Copy_destination As String
    Public Copy_destination_path As String
    Public Open_file As String
    Public Text_read_line As String
End Structure

Structure udtInternet
    Public Remote_host As System.Net.IPHostEntry
    Public Server_address As System.Net.IPAddress
End Structure

''' <summary>
''' A routine's own working record: its label, current step, outcome and error details.
''' Motherboard_id_determine uses it and copies only the outcome to uOp.
''' </summary>
Structure udtLocals
    Public Subr As String
    Public Action As String
    Public Changed As Boolean
    Public Status As String
    ''' <summary>
    ''' A three-state result that starts at Null. Only an explicit False_ counts as failure.
    ''' </summary>
    Public Success As udtBoolean_extended
    Public Continue_ As Boolean
    Public Msg As String
    Public Response As String
    Public Steps_completed As Short
    Public Steps_to_complete As Short
    Public Error_number As Decimal
    Public Error_source As String
    Public Error_description As String
    Public Error_count As Integer
End Structure

''' <summary>
''' The arrays are declared without bounds, so they are Nothing until a routine sizes them. Length
''' is a separate field, and no code here ties it to their sizes.
''' </summary>
Structure udtMemory_Fields
    Public Table As String
    Public Length As Integer
    Public Name_() As String
    Public Type_() As String
    Public Value() As Object
    Public Condition_operator() As String
    Public Condition_value() As Object
    Public Test_field As String
End Structure

Structure udtRegistration
    Public Email_address As String
    Public Trial_30_day As Boolean
    Public Trial_30_day_from_date As DateTime
    Public Trial_30_day_20_days_notified As Boolean
    Public Code As String
    Public Code_sent As Boolean
    Public Message_reported As Boolean
    Public Registered As Boolean

End Structure

Structure udtRun_count_wizard
    Public Count As Short
    ''' <summary>
    ''' Sized together with Iteration_message in uApp.Initialise. Indices 1 and 2 are used and 0 is
    ''' left empty.
    ''' </summary>
    Public Iteration() As Short
    Public Iteration_message() As String
End Structure

Structure udtSearch
    Public Keyword As String
    Public Sub_keyword As String
End Structure

''' <summary>
''' Null marks a setting never chosen, which is different from Off.
''' </summary>
Enum udtStandard_off_on As Integer
    Null = 0
    Off = 1
    On_ = 2
End Enum

Enum udtTheme As Integer
    Null = 0
    Light = 1
    Dark = 2
    System = 3
End Enum

End Module
