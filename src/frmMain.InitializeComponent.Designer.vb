Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.staStatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirstRunWizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnterRegistrationCodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdministratorLoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabControl_main = New System.Windows.Forms.TabControl()
        Me.tabHome = New System.Windows.Forms.TabPage()
        Me.txtHome_description = New System.Windows.Forms.TextBox()
        Me.lblKernel_distribution = New System.Windows.Forms.Label()
        Me.txtKernel_distribute = New System.Windows.Forms.TextBox()
        Me.btnKernel_distribute = New System.Windows.Forms.Button()
        Me.lblHome_brought = New System.Windows.Forms.Label()
        Me.lblHome_LIS = New System.Windows.Forms.Label()
        Me.picHome_LIS = New System.Windows.Forms.PictureBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.tabAbout = New System.Windows.Forms.TabPage()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanelAbout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblAbout_product_name = New System.Windows.Forms.Label()
        Me.lblAbout_version = New System.Windows.Forms.Label()
        Me.txtAbout_description = New System.Windows.Forms.TextBox()
        Me.lblAbout_link = New System.Windows.Forms.LinkLabel()
        Me.btnAbout_okay = New System.Windows.Forms.Button()
        Me.txtAbout_copyright = New System.Windows.Forms.TextBox()
        Me.lblAbout_email_support_link = New System.Windows.Forms.LinkLabel()
        Me.lblAbout_support_web_page_link = New System.Windows.Forms.LinkLabel()
        Me.tabDiagnostic = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDiagnostic_memory_check = New System.Windows.Forms.Label()
        Me.lblDiagnostic_first_run = New System.Windows.Forms.Label()
        Me.lblDiagnostic_env_dump = New System.Windows.Forms.Label()
        Me.btnDiagnostic_clear_results = New System.Windows.Forms.Button()
        Me.grpDiagnostic = New System.Windows.Forms.GroupBox()
        Me.lblDiagnostic_run_count = New System.Windows.Forms.Label()
        Me.chkDiagnostic_testing_machine = New System.Windows.Forms.CheckBox()
        Me.chkDiagnostic_development_machine = New System.Windows.Forms.CheckBox()
        Me.lblDiagnostic_results = New System.Windows.Forms.Label()
        Me.txtDiagnostic_result = New System.Windows.Forms.TextBox()
        Me.lblDiagnostic_actions = New System.Windows.Forms.Label()
        Me.btnDiagnostic_check_all = New System.Windows.Forms.Button()
        Me.btnDiagnostic_check_memory_structure = New System.Windows.Forms.Button()
        Me.btnDiagnostic_first_run = New System.Windows.Forms.Button()
        Me.btnDiagnostic_environment_dump = New System.Windows.Forms.Button()
        Me.tabPassword = New System.Windows.Forms.TabPage()
        Me.btnPw_cancel = New System.Windows.Forms.Button()
        Me.btnPw_okay = New System.Windows.Forms.Button()
        Me.txtPw_password = New System.Windows.Forms.TextBox()
        Me.txtPw_username = New System.Windows.Forms.TextBox()
        Me.lblPw_password = New System.Windows.Forms.Label()
        Me.lblPw_username = New System.Windows.Forms.Label()
        Me.lblPs_heading = New System.Windows.Forms.Label()
        Me.tabMemory_query = New System.Windows.Forms.TabPage()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.lblMemory_query_action = New System.Windows.Forms.Label()
        Me.lblMemory_query_sub_routine = New System.Windows.Forms.Label()
        Me.txtMemory_query_result = New System.Windows.Forms.TextBox()
        Me.lblMemory_query_result = New System.Windows.Forms.Label()
        Me.cboMemory_query_action = New System.Windows.Forms.ComboBox()
        Me.cboMemory_query_subr = New System.Windows.Forms.ComboBox()
        Me.lblI = New System.Windows.Forms.Label()
        Me.cboMemory_query_time = New System.Windows.Forms.ComboBox()
        Me.rdoMemory_query_how_many = New System.Windows.Forms.RadioButton()
        Me.rdoMemory_query_when = New System.Windows.Forms.RadioButton()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.grpSettings_registration_status = New System.Windows.Forms.GroupBox()
        Me.lblSettings_registration_status = New System.Windows.Forms.Label()
        Me.btnSettings_request_registration = New System.Windows.Forms.Button()
        Me.btnSettings_enter_registration_code = New System.Windows.Forms.Button()
        Me.btnSettings_cancel = New System.Windows.Forms.Button()
        Me.btnSettings_okay = New System.Windows.Forms.Button()
        Me.btnSettings_write_config = New System.Windows.Forms.Button()
        Me.grpSettings_theme = New System.Windows.Forms.GroupBox()
        Me.rdoSettings_theme_system = New System.Windows.Forms.RadioButton()
        Me.rdoSettings_theme_dark = New System.Windows.Forms.RadioButton()
        Me.rdoSettings_theme_light = New System.Windows.Forms.RadioButton()
        Me.grpSettings_country = New System.Windows.Forms.GroupBox()
        Me.lblSettings_system_date_format_value = New System.Windows.Forms.Label()
        Me.lblSettings_system_country_value = New System.Windows.Forms.Label()
        Me.lblSettings_system_date_format = New System.Windows.Forms.Label()
        Me.lblSettings_country_user = New System.Windows.Forms.Label()
        Me.cboSettings_date_format = New System.Windows.Forms.ComboBox()
        Me.lblSettings_date_format = New System.Windows.Forms.Label()
        Me.txtSettings_currency_format = New System.Windows.Forms.TextBox()
        Me.txtSettings_currency_symbol = New System.Windows.Forms.TextBox()
        Me.lblSettings_currency_format = New System.Windows.Forms.Label()
        Me.lblSettings_currency_symbol = New System.Windows.Forms.Label()
        Me.lblSettings_system_country = New System.Windows.Forms.Label()
        Me.cboSettings_country = New System.Windows.Forms.ComboBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.grpSettings_speech_level = New System.Windows.Forms.GroupBox()
        Me.scrolSettings_speech = New System.Windows.Forms.HScrollBar()
        Me.lblSettings_speech_level_result = New System.Windows.Forms.Label()
        Me.grpSettings_start_home = New System.Windows.Forms.GroupBox()
        Me.rdoSettings_start_last_tab = New System.Windows.Forms.RadioButton()
        Me.rdoSettings_start_home_tab = New System.Windows.Forms.RadioButton()
        Me.grpSettings_error_reporting = New System.Windows.Forms.GroupBox()
        Me.chkSettings_error_reporting = New System.Windows.Forms.CheckBox()
        Me.btnSettings_diagnostic = New System.Windows.Forms.Button()
        Me.btnSettings_update_me = New System.Windows.Forms.Button()
        Me.btnSettings_first_run_wizard = New System.Windows.Forms.Button()
        Me.txtSettings_first_name = New System.Windows.Forms.TextBox()
        Me.lblSettings_first_name = New System.Windows.Forms.Label()
        Me.chkSettings_min_sys_tray = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.tabSystem_information = New System.Windows.Forms.TabPage()
        Me.grpSystem_information = New System.Windows.Forms.GroupBox()
        Me.tabSystem_information_split_container = New System.Windows.Forms.SplitContainer()
        Me.txtSystem_information_environment_dump = New System.Windows.Forms.TextBox()
        Me.lstvSystem_information = New System.Windows.Forms.ListView()
        Me.colProperty = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tabMusic = New System.Windows.Forms.TabPage()
        Me.btnMusic_mp3_tag_clear_artist = New System.Windows.Forms.Button()
        Me.btnMusic_mp3_tag_clear_album = New System.Windows.Forms.Button()
        Me.btnMusic_gmusic_clear_album = New System.Windows.Forms.Button()
        Me.lblMusic_genre = New System.Windows.Forms.Label()
        Me.dgvMusic_details = New System.Windows.Forms.DataGridView()
        Me.dgvMusic_details_gMusic = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMusic_details_Mp3_tag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMusic_naming = New System.Windows.Forms.DataGridView()
        Me.dgvMusic_naming_Original_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMusic_naming_New_name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblMusic_year = New System.Windows.Forms.Label()
        Me.lblMusic_comment = New System.Windows.Forms.Label()
        Me.lblMusic_title = New System.Windows.Forms.Label()
        Me.lblMusic_track_number = New System.Windows.Forms.Label()
        Me.lblMusic_album = New System.Windows.Forms.Label()
        Me.lblMusic_artist = New System.Windows.Forms.Label()
        Me.btnMusic_Google_it = New System.Windows.Forms.Button()
        Me.btnMusic_swap = New System.Windows.Forms.Button()
        Me.btnMusic_save_one = New System.Windows.Forms.Button()
        Me.LblMusic_found = New System.Windows.Forms.Label()
        Me.tabPlay = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabBot = New System.Windows.Forms.TabPage()
        Me.txtCon_help = New System.Windows.Forms.TextBox()
        Me.btnContext_more = New System.Windows.Forms.Button()
        Me.grpCon_help = New System.Windows.Forms.GroupBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.top_split_container = New System.Windows.Forms.SplitContainer()
        Me.tabControl_top = New System.Windows.Forms.TabControl()
        Me.tabMain = New System.Windows.Forms.TabPage()
        Me.Top_dialogue_groupbox = New System.Windows.Forms.GroupBox()
        Me.Top_dialogue_okay_button = New System.Windows.Forms.Button()
        Me.Top_dialogue_txtPrompt = New System.Windows.Forms.TextBox()
        Me.Top_dialogue_cancel_button = New System.Windows.Forms.Button()
        Me.Top_dialogue_PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Top_dialogue_txtResponse = New System.Windows.Forms.TextBox()
        Me.Top_dialogue_cboResponse = New System.Windows.Forms.ComboBox()
        Me.tabFirst_run_wizard = New System.Windows.Forms.TabPage()
        Me.grpFRW = New System.Windows.Forms.GroupBox()
        Me.txtFRW = New System.Windows.Forms.TextBox()
        Me.btnFirst_run_cancel = New System.Windows.Forms.Button()
        Me.btnFirst_run_back = New System.Windows.Forms.Button()
        Me.btnFirst_run_next = New System.Windows.Forms.Button()
        Me.frmMain_splitcontainer = New System.Windows.Forms.SplitContainer()
        Me.tmrRotate = New System.Windows.Forms.Timer(Me.components)
        Me.staStatusStrip1.SuspendLayout()
        Me.MainMenu1.SuspendLayout()
        Me.tabControl_main.SuspendLayout()
        Me.tabHome.SuspendLayout()
        CType(Me.picHome_LIS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAbout.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanelAbout.SuspendLayout()
        Me.tabDiagnostic.SuspendLayout()
        Me.grpDiagnostic.SuspendLayout()
        Me.tabPassword.SuspendLayout()
        Me.tabMemory_query.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.grpSettings_registration_status.SuspendLayout()
        Me.grpSettings_theme.SuspendLayout()
        Me.grpSettings_country.SuspendLayout()
        Me.grpSettings_speech_level.SuspendLayout()
        Me.grpSettings_start_home.SuspendLayout()
        Me.grpSettings_error_reporting.SuspendLayout()
        Me.tabSystem_information.SuspendLayout()
        Me.grpSystem_information.SuspendLayout()
        CType(Me.tabSystem_information_split_container, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSystem_information_split_container.Panel1.SuspendLayout()
        Me.tabSystem_information_split_container.Panel2.SuspendLayout()
        Me.tabSystem_information_split_container.SuspendLayout()
        Me.tabMusic.SuspendLayout()
        CType(Me.dgvMusic_details, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvMusic_naming, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPlay.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.grpCon_help.SuspendLayout()
        CType(Me.top_split_container, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.top_split_container.Panel1.SuspendLayout()
        Me.top_split_container.Panel2.SuspendLayout()
        Me.top_split_container.SuspendLayout()
        Me.tabControl_top.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.Top_dialogue_groupbox.SuspendLayout()
        CType(Me.Top_dialogue_PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFirst_run_wizard.SuspendLayout()
        Me.grpFRW.SuspendLayout()
        CType(Me.frmMain_splitcontainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmMain_splitcontainer.Panel1.SuspendLayout()
        Me.frmMain_splitcontainer.Panel2.SuspendLayout()
        Me.frmMain_splitcontainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'staStatusStrip1
        '
        Me.staStatusStrip1.AllowMerge = False
        Me.staStatusStrip1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staStatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3})
        Me.staStatusStrip1.Location = New System.Drawing.Point(0, 612)
        Me.staStatusStrip1.Name = "staStatusStrip1"
        Me.staStatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 18, 0)
        Me.staStatusStrip1.Size = New System.Drawing.Size(1194, 22)
        Me.staStatusStrip1.TabIndex = 0
        Me.staStatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripStatusLabel1.Margin = New System.Windows.Forms.Padding(0)
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(571, 22)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Status 1."
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel1.ToolTipText = "Status."
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.AutoSize = False
        Me.ToolStripProgressBar1.CausesValidation = False
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(200, 16)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.ToolStripStatusLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel2.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripStatusLabel2.Text = "Status 2."
        Me.ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel2.ToolTipText = "Status."
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.AutoSize = False
        Me.ToolStripStatusLabel3.AutoToolTip = True
        Me.ToolStripStatusLabel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel3.IsLink = True
        Me.ToolStripStatusLabel3.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.ToolStripStatusLabel3.Margin = New System.Windows.Forms.Padding(0)
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripStatusLabel3.Tag = "www.northwindsoftware.example"
        Me.ToolStripStatusLabel3.Text = "www.northwindsoftware.example"
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolStripStatusLabel3.ToolTipText = "Visit www.northwindsoftware.example."
        '
        'MainMenu1
        '
        Me.MainMenu1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.mnuView, Me.mnuWindow, Me.HelpToolStripMenuItem})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MainMenu1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MainMenu1.Size = New System.Drawing.Size(1194, 24)
        Me.MainMenu1.TabIndex = 12
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.toolStripSeparator1, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.toolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(154, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(154, 6)
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(154, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.toolStripSeparator3, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.toolStripSeparator4, Me.SelectAllToolStripMenuItem, Me.ToolStripSeparator6, Me.SettingsToolStripMenuItem})
        Me.EditToolStripMenuItem.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(43, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(180, 6)
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Image = CType(resources.GetObject("CutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Image = CType(resources.GetObject("PasteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PasteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(180, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select &All"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(180, 6)
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Image = My.Resources.Resources.Gear
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+k"
        Me.SettingsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.SettingsToolStripMenuItem.Text = "&Settings..."
        Me.SettingsToolStripMenuItem.ToolTipText = "Display the Settings dialogue."
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshToolStripMenuItem, Me.FirstRunWizardToolStripMenuItem})
        Me.mnuView.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(49, 20)
        Me.mnuView.Text = "&View"
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.ShortcutKeyDisplayString = "F5"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.RefreshToolStripMenuItem.Text = "&Refresh"
        '
        'FirstRunWizardToolStripMenuItem
        '
        Me.FirstRunWizardToolStripMenuItem.AutoToolTip = True
        Me.FirstRunWizardToolStripMenuItem.Name = "FirstRunWizardToolStripMenuItem"
        Me.FirstRunWizardToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.FirstRunWizardToolStripMenuItem.Text = "&First run wizard..."
        '
        'mnuWindow
        '
        Me.mnuWindow.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuWindow.Name = "mnuWindow"
        Me.mnuWindow.Size = New System.Drawing.Size(70, 20)
        Me.mnuWindow.Text = "&Window"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.toolStripSeparator5, Me.AboutToolStripMenuItem, Me.EnterRegistrationCodeToolStripMenuItem, Me.AdministratorLoginToolStripMenuItem})
        Me.HelpToolStripMenuItem.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(47, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(228, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'EnterRegistrationCodeToolStripMenuItem
        '
        Me.EnterRegistrationCodeToolStripMenuItem.Name = "EnterRegistrationCodeToolStripMenuItem"
        Me.EnterRegistrationCodeToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.EnterRegistrationCodeToolStripMenuItem.Text = "&Enter registration code..."
        '
        'AdministratorLoginToolStripMenuItem
        '
        Me.AdministratorLoginToolStripMenuItem.Name = "AdministratorLoginToolStripMenuItem"
        Me.AdministratorLoginToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.AdministratorLoginToolStripMenuItem.Text = "A&dministrator login..."
        '
        'tabControl_main
        '
        Me.tabControl_main.Controls.Add(Me.tabHome)
        Me.tabControl_main.Controls.Add(Me.tabAbout)
        Me.tabControl_main.Controls.Add(Me.tabDiagnostic)
        Me.tabControl_main.Controls.Add(Me.tabPassword)
        Me.tabControl_main.Controls.Add(Me.tabMemory_query)
        Me.tabControl_main.Controls.Add(Me.tabSettings)
        Me.tabControl_main.Controls.Add(Me.tabSystem_information)
        Me.tabControl_main.Controls.Add(Me.tabMusic)
        Me.tabControl_main.Controls.Add(Me.tabPlay)
        Me.tabControl_main.Controls.Add(Me.tabBot)
        Me.tabControl_main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl_main.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControl_main.Location = New System.Drawing.Point(0, 0)
        Me.tabControl_main.Name = "tabControl_main"
        Me.tabControl_main.SelectedIndex = 0
        Me.tabControl_main.Size = New System.Drawing.Size(1190, 435)
        Me.tabControl_main.TabIndex = 13
        '
        'tabHome
        '
        Me.tabHome.Controls.Add(Me.txtHome_description)
        Me.tabHome.Controls.Add(Me.lblKernel_distribution)
        Me.tabHome.Controls.Add(Me.txtKernel_distribute)
        Me.tabHome.Controls.Add(Me.btnKernel_distribute)
        Me.tabHome.Controls.Add(Me.lblHome_brought)
        Me.tabHome.Controls.Add(Me.lblHome_LIS)
        Me.tabHome.Controls.Add(Me.picHome_LIS)
        Me.tabHome.Controls.Add(Me.ShapeContainer1)
        Me.tabHome.Location = New System.Drawing.Point(4, 23)
        Me.tabHome.Name = "tabHome"
        Me.tabHome.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHome.Size = New System.Drawing.Size(1182, 408)
        Me.tabHome.TabIndex = 0
        Me.tabHome.Text = "Home"
        Me.tabHome.ToolTipText = "Main Page"
        Me.tabHome.UseVisualStyleBackColor = True
        '
        'txtHome_description
        '
        Me.txtHome_description.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHome_description.BackColor = System.Drawing.SystemColors.Window
        Me.txtHome_description.CausesValidation = False
        Me.txtHome_description.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHome_description.Location = New System.Drawing.Point(3, 3)
        Me.txtHome_description.Multiline = True
        Me.txtHome_description.Name = "txtHome_description"
        Me.txtHome_description.ReadOnly = True
        Me.txtHome_description.Size = New System.Drawing.Size(1173, 266)
        Me.txtHome_description.TabIndex = 12
        Me.txtHome_description.TabStop = False
        Me.txtHome_description.Text = "txtHome_description"
        '
        'lblKernel_distribution
        '
        Me.lblKernel_distribution.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKernel_distribution.AutoSize = True
        Me.lblKernel_distribution.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKernel_distribution.Location = New System.Drawing.Point(183, 283)
        Me.lblKernel_distribution.Name = "lblKernel_distribution"
        Me.lblKernel_distribution.Size = New System.Drawing.Size(120, 16)
        Me.lblKernel_distribution.TabIndex = 10
        Me.lblKernel_distribution.Text = "Last distribution:"
        '
        'txtKernel_distribute
        '
        Me.txtKernel_distribute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtKernel_distribute.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKernel_distribute.Location = New System.Drawing.Point(313, 278)
        Me.txtKernel_distribute.Name = "txtKernel_distribute"
        Me.txtKernel_distribute.Size = New System.Drawing.Size(172, 23)
        Me.txtKernel_distribute.TabIndex = 8
        '
        'btnKernel_distribute
        '
        Me.btnKernel_distribute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKernel_distribute.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKernel_distribute.Location = New System.Drawing.Point(3, 278)
        Me.btnKernel_distribute.Name = "btnKernel_distribute"
        Me.btnKernel_distribute.Size = New System.Drawing.Size(174, 26)
        Me.btnKernel_distribute.TabIndex = 7
        Me.btnKernel_distribute.Text = "&Distribute Kernel."
        Me.btnKernel_distribute.UseVisualStyleBackColor = True
        '
        'lblHome_brought
        '
        Me.lblHome_brought.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblHome_brought.AutoSize = True
        Me.lblHome_brought.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHome_brought.Location = New System.Drawing.Point(0, 313)
        Me.lblHome_brought.Name = "lblHome_brought"
        Me.lblHome_brought.Size = New System.Drawing.Size(134, 16)
        Me.lblHome_brought.TabIndex = 5
        Me.lblHome_brought.Text = "Brought to you by:"
        '
        'lblHome_LIS
        '
        Me.lblHome_LIS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHome_LIS.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHome_LIS.Location = New System.Drawing.Point(-2, 386)
        Me.lblHome_LIS.Name = "lblHome_LIS"
        Me.lblHome_LIS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHome_LIS.Size = New System.Drawing.Size(1184, 20)
        Me.lblHome_LIS.TabIndex = 4
        Me.lblHome_LIS.Text = "Software development. Information and communications technology consulting. "
        Me.lblHome_LIS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picHome_LIS
        '
        Me.picHome_LIS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picHome_LIS.Image = My.Resources.Resources.LIS
        Me.picHome_LIS.InitialImage = My.Resources.Resources.LIS
        Me.picHome_LIS.Location = New System.Drawing.Point(-2, 331)
        Me.picHome_LIS.Name = "picHome_LIS"
        Me.picHome_LIS.Size = New System.Drawing.Size(1180, 52)
        Me.picHome_LIS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHome_LIS.TabIndex = 3
        Me.picHome_LIS.TabStop = False
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 3)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(1176, 402)
        Me.ShapeContainer1.TabIndex = 6
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 0
        Me.LineShape1.X2 = 1180
        Me.LineShape1.Y1 = 309
        Me.LineShape1.Y2 = 309
        '
        'tabAbout
        '
        Me.tabAbout.Controls.Add(Me.LogoPictureBox)
        Me.tabAbout.Controls.Add(Me.TableLayoutPanelAbout)
        Me.tabAbout.Location = New System.Drawing.Point(4, 23)
        Me.tabAbout.Name = "tabAbout"
        Me.tabAbout.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAbout.Size = New System.Drawing.Size(1182, 408)
        Me.tabAbout.TabIndex = 2
        Me.tabAbout.Text = "About"
        Me.tabAbout.UseVisualStyleBackColor = True
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.ErrorImage = My.Resources.Resources.Info_tree
        Me.LogoPictureBox.Image = My.Resources.Resources.Info_tree
        Me.LogoPictureBox.InitialImage = My.Resources.Resources.Info_tree
        Me.LogoPictureBox.Location = New System.Drawing.Point(8, 9)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(300, 325)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'TableLayoutPanelAbout
        '
        Me.TableLayoutPanelAbout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanelAbout.ColumnCount = 1
        Me.TableLayoutPanelAbout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelAbout.Controls.Add(Me.lblAbout_product_name, 0, 0)
        Me.TableLayoutPanelAbout.Controls.Add(Me.lblAbout_version, 0, 1)
        Me.TableLayoutPanelAbout.Controls.Add(Me.txtAbout_description, 0, 6)
        Me.TableLayoutPanelAbout.Controls.Add(Me.lblAbout_link, 0, 3)
        Me.TableLayoutPanelAbout.Controls.Add(Me.btnAbout_okay, 0, 7)
        Me.TableLayoutPanelAbout.Controls.Add(Me.txtAbout_copyright, 0, 2)
        Me.TableLayoutPanelAbout.Controls.Add(Me.lblAbout_email_support_link, 0, 4)
        Me.TableLayoutPanelAbout.Controls.Add(Me.lblAbout_support_web_page_link, 0, 5)
        Me.TableLayoutPanelAbout.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanelAbout.Location = New System.Drawing.Point(314, 3)
        Me.TableLayoutPanelAbout.Name = "TableLayoutPanelAbout"
        Me.TableLayoutPanelAbout.RowCount = 8
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TableLayoutPanelAbout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelAbout.Size = New System.Drawing.Size(666, 331)
        Me.TableLayoutPanelAbout.TabIndex = 1
        '
        'lblAbout_product_name
        '
        Me.lblAbout_product_name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAbout_product_name.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbout_product_name.Location = New System.Drawing.Point(6, 0)
        Me.lblAbout_product_name.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.lblAbout_product_name.MaximumSize = New System.Drawing.Size(0, 17)
        Me.lblAbout_product_name.Name = "lblAbout_product_name"
        Me.lblAbout_product_name.Size = New System.Drawing.Size(657, 17)
        Me.lblAbout_product_name.TabIndex = 0
        Me.lblAbout_product_name.Text = "Product Name"
        Me.lblAbout_product_name.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAbout_version
        '
        Me.lblAbout_version.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAbout_version.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbout_version.Location = New System.Drawing.Point(6, 25)
        Me.lblAbout_version.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.lblAbout_version.MaximumSize = New System.Drawing.Size(0, 17)
        Me.lblAbout_version.Name = "lblAbout_version"
        Me.lblAbout_version.Size = New System.Drawing.Size(657, 17)
        Me.lblAbout_version.TabIndex = 0
        Me.lblAbout_version.Text = "Version"
        Me.lblAbout_version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAbout_description
        '
        Me.txtAbout_description.BackColor = System.Drawing.SystemColors.Window
        Me.txtAbout_description.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAbout_description.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAbout_description.Location = New System.Drawing.Point(6, 173)
        Me.txtAbout_description.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.txtAbout_description.Multiline = True
        Me.txtAbout_description.Name = "txtAbout_description"
        Me.txtAbout_description.ReadOnly = True
        Me.txtAbout_description.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtAbout_description.Size = New System.Drawing.Size(657, 69)
        Me.txtAbout_description.TabIndex = 0
        Me.txtAbout_description.TabStop = False
        Me.txtAbout_description.Text = resources.GetString("txtAbout_description.Text")
        '
        'lblAbout_link
        '
        Me.lblAbout_link.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAbout_link.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbout_link.Location = New System.Drawing.Point(3, 100)
        Me.lblAbout_link.Name = "lblAbout_link"
        Me.lblAbout_link.Size = New System.Drawing.Size(478, 20)
        Me.lblAbout_link.TabIndex = 1
        Me.lblAbout_link.TabStop = True
        Me.lblAbout_link.Text = "LinkLabel1"
        '
        'btnAbout_okay
        '
        Me.btnAbout_okay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbout_okay.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAbout_okay.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbout_okay.Location = New System.Drawing.Point(483, 248)
        Me.btnAbout_okay.Name = "btnAbout_okay"
        Me.btnAbout_okay.Size = New System.Drawing.Size(180, 30)
        Me.btnAbout_okay.TabIndex = 8
        Me.btnAbout_okay.Text = "&Okay"
        '
        'txtAbout_copyright
        '
        Me.txtAbout_copyright.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAbout_copyright.Location = New System.Drawing.Point(3, 53)
        Me.txtAbout_copyright.Multiline = True
        Me.txtAbout_copyright.Name = "txtAbout_copyright"
        Me.txtAbout_copyright.Size = New System.Drawing.Size(660, 44)
        Me.txtAbout_copyright.TabIndex = 9
        '
        'lblAbout_email_support_link
        '
        Me.lblAbout_email_support_link.AutoSize = True
        Me.lblAbout_email_support_link.Location = New System.Drawing.Point(3, 125)
        Me.lblAbout_email_support_link.Name = "lblAbout_email_support_link"
        Me.lblAbout_email_support_link.Size = New System.Drawing.Size(75, 16)
        Me.lblAbout_email_support_link.TabIndex = 10
        Me.lblAbout_email_support_link.TabStop = True
        Me.lblAbout_email_support_link.Text = "LinkLabel1"
        '
        'lblAbout_support_web_page_link
        '
        Me.lblAbout_support_web_page_link.AutoSize = True
        Me.lblAbout_support_web_page_link.Location = New System.Drawing.Point(3, 150)
        Me.lblAbout_support_web_page_link.Name = "lblAbout_support_web_page_link"
        Me.lblAbout_support_web_page_link.Size = New System.Drawing.Size(75, 16)
        Me.lblAbout_support_web_page_link.TabIndex = 11
        Me.lblAbout_support_web_page_link.TabStop = True
        Me.lblAbout_support_web_page_link.Text = "LinkLabel1"
        '
        'tabDiagnostic
        '
        Me.tabDiagnostic.Controls.Add(Me.Label4)
        Me.tabDiagnostic.Controls.Add(Me.lblDiagnostic_memory_check)
        Me.tabDiagnostic.Controls.Add(Me.lblDiagnostic_first_run)
        Me.tabDiagnostic.Controls.Add(Me.lblDiagnostic_env_dump)
        Me.tabDiagnostic.Controls.Add(Me.btnDiagnostic_clear_results)
        Me.tabDiagnostic.Controls.Add(Me.grpDiagnostic)
        Me.tabDiagnostic.Controls.Add(Me.lblDiagnostic_actions)
        Me.tabDiagnostic.Controls.Add(Me.btnDiagnostic_check_all)
        Me.tabDiagnostic.Controls.Add(Me.btnDiagnostic_check_memory_structure)
        Me.tabDiagnostic.Controls.Add(Me.btnDiagnostic_first_run)
        Me.tabDiagnostic.Controls.Add(Me.btnDiagnostic_environment_dump)
        Me.tabDiagnostic.Location = New System.Drawing.Point(4, 23)
        Me.tabDiagnostic.Name = "tabDiagnostic"
        Me.tabDiagnostic.Size = New System.Drawing.Size(1182, 408)
        Me.tabDiagnostic.TabIndex = 11
        Me.tabDiagnostic.Text = "Diagnostic"
        Me.tabDiagnostic.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(226, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 14)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Last checked:"
        '
        'lblDiagnostic_memory_check
        '
        Me.lblDiagnostic_memory_check.AutoSize = True
        Me.lblDiagnostic_memory_check.Location = New System.Drawing.Point(226, 156)
        Me.lblDiagnostic_memory_check.Name = "lblDiagnostic_memory_check"
        Me.lblDiagnostic_memory_check.Size = New System.Drawing.Size(49, 14)
        Me.lblDiagnostic_memory_check.TabIndex = 11
        Me.lblDiagnostic_memory_check.Text = "Label3"
        '
        'lblDiagnostic_first_run
        '
        Me.lblDiagnostic_first_run.AutoSize = True
        Me.lblDiagnostic_first_run.Location = New System.Drawing.Point(226, 105)
        Me.lblDiagnostic_first_run.Name = "lblDiagnostic_first_run"
        Me.lblDiagnostic_first_run.Size = New System.Drawing.Size(49, 14)
        Me.lblDiagnostic_first_run.TabIndex = 10
        Me.lblDiagnostic_first_run.Text = "Label2"
        '
        'lblDiagnostic_env_dump
        '
        Me.lblDiagnostic_env_dump.AutoSize = True
        Me.lblDiagnostic_env_dump.Location = New System.Drawing.Point(226, 54)
        Me.lblDiagnostic_env_dump.Name = "lblDiagnostic_env_dump"
        Me.lblDiagnostic_env_dump.Size = New System.Drawing.Size(49, 14)
        Me.lblDiagnostic_env_dump.TabIndex = 9
        Me.lblDiagnostic_env_dump.Text = "Label1"
        '
        'btnDiagnostic_clear_results
        '
        Me.btnDiagnostic_clear_results.Location = New System.Drawing.Point(9, 253)
        Me.btnDiagnostic_clear_results.Name = "btnDiagnostic_clear_results"
        Me.btnDiagnostic_clear_results.Size = New System.Drawing.Size(180, 30)
        Me.btnDiagnostic_clear_results.TabIndex = 8
        Me.btnDiagnostic_clear_results.Text = "Clear results"
        Me.btnDiagnostic_clear_results.UseVisualStyleBackColor = True
        '
        'grpDiagnostic
        '
        Me.grpDiagnostic.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDiagnostic.Controls.Add(Me.lblDiagnostic_run_count)
        Me.grpDiagnostic.Controls.Add(Me.chkDiagnostic_testing_machine)
        Me.grpDiagnostic.Controls.Add(Me.chkDiagnostic_development_machine)
        Me.grpDiagnostic.Controls.Add(Me.lblDiagnostic_results)
        Me.grpDiagnostic.Controls.Add(Me.txtDiagnostic_result)
        Me.grpDiagnostic.Location = New System.Drawing.Point(354, 3)
        Me.grpDiagnostic.Name = "grpDiagnostic"
        Me.grpDiagnostic.Size = New System.Drawing.Size(822, 402)
        Me.grpDiagnostic.TabIndex = 7
        Me.grpDiagnostic.TabStop = False
        Me.grpDiagnostic.Text = "Results:"
        '
        'lblDiagnostic_run_count
        '
        Me.lblDiagnostic_run_count.AutoSize = True
        Me.lblDiagnostic_run_count.Location = New System.Drawing.Point(456, 24)
        Me.lblDiagnostic_run_count.Name = "lblDiagnostic_run_count"
        Me.lblDiagnostic_run_count.Size = New System.Drawing.Size(75, 14)
        Me.lblDiagnostic_run_count.TabIndex = 13
        Me.lblDiagnostic_run_count.Text = "Run count:"
        '
        'chkDiagnostic_testing_machine
        '
        Me.chkDiagnostic_testing_machine.AutoCheck = False
        Me.chkDiagnostic_testing_machine.AutoSize = True
        Me.chkDiagnostic_testing_machine.CausesValidation = False
        Me.chkDiagnostic_testing_machine.Location = New System.Drawing.Point(241, 20)
        Me.chkDiagnostic_testing_machine.Name = "chkDiagnostic_testing_machine"
        Me.chkDiagnostic_testing_machine.Size = New System.Drawing.Size(127, 18)
        Me.chkDiagnostic_testing_machine.TabIndex = 10
        Me.chkDiagnostic_testing_machine.Text = "Testing machine"
        Me.chkDiagnostic_testing_machine.UseVisualStyleBackColor = True
        '
        'chkDiagnostic_development_machine
        '
        Me.chkDiagnostic_development_machine.AutoCheck = False
        Me.chkDiagnostic_development_machine.AutoSize = True
        Me.chkDiagnostic_development_machine.CausesValidation = False
        Me.chkDiagnostic_development_machine.Location = New System.Drawing.Point(15, 20)
        Me.chkDiagnostic_development_machine.Name = "chkDiagnostic_development_machine"
        Me.chkDiagnostic_development_machine.Size = New System.Drawing.Size(165, 18)
        Me.chkDiagnostic_development_machine.TabIndex = 9
        Me.chkDiagnostic_development_machine.Text = "Development machine"
        Me.chkDiagnostic_development_machine.UseMnemonic = False
        Me.chkDiagnostic_development_machine.UseVisualStyleBackColor = True
        '
        'lblDiagnostic_results
        '
        Me.lblDiagnostic_results.AutoSize = True
        Me.lblDiagnostic_results.Location = New System.Drawing.Point(12, 59)
        Me.lblDiagnostic_results.Name = "lblDiagnostic_results"
        Me.lblDiagnostic_results.Size = New System.Drawing.Size(85, 14)
        Me.lblDiagnostic_results.TabIndex = 6
        Me.lblDiagnostic_results.Text = "Test results:"
        '
        'txtDiagnostic_result
        '
        Me.txtDiagnostic_result.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDiagnostic_result.Location = New System.Drawing.Point(15, 76)
        Me.txtDiagnostic_result.Multiline = True
        Me.txtDiagnostic_result.Name = "txtDiagnostic_result"
        Me.txtDiagnostic_result.ReadOnly = True
        Me.txtDiagnostic_result.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDiagnostic_result.Size = New System.Drawing.Size(801, 320)
        Me.txtDiagnostic_result.TabIndex = 0
        '
        'lblDiagnostic_actions
        '
        Me.lblDiagnostic_actions.AutoSize = True
        Me.lblDiagnostic_actions.Location = New System.Drawing.Point(6, 13)
        Me.lblDiagnostic_actions.Name = "lblDiagnostic_actions"
        Me.lblDiagnostic_actions.Size = New System.Drawing.Size(209, 14)
        Me.lblDiagnostic_actions.TabIndex = 5
        Me.lblDiagnostic_actions.Text = "These are actions you can take:"
        '
        'btnDiagnostic_check_all
        '
        Me.btnDiagnostic_check_all.Location = New System.Drawing.Point(9, 199)
        Me.btnDiagnostic_check_all.Name = "btnDiagnostic_check_all"
        Me.btnDiagnostic_check_all.Size = New System.Drawing.Size(180, 30)
        Me.btnDiagnostic_check_all.TabIndex = 4
        Me.btnDiagnostic_check_all.Text = "Check &All"
        Me.btnDiagnostic_check_all.UseVisualStyleBackColor = True
        '
        'btnDiagnostic_check_memory_structure
        '
        Me.btnDiagnostic_check_memory_structure.Location = New System.Drawing.Point(9, 148)
        Me.btnDiagnostic_check_memory_structure.Name = "btnDiagnostic_check_memory_structure"
        Me.btnDiagnostic_check_memory_structure.Size = New System.Drawing.Size(180, 30)
        Me.btnDiagnostic_check_memory_structure.TabIndex = 3
        Me.btnDiagnostic_check_memory_structure.Text = "Check &Memory Structure"
        Me.btnDiagnostic_check_memory_structure.UseVisualStyleBackColor = True
        '
        'btnDiagnostic_first_run
        '
        Me.btnDiagnostic_first_run.Location = New System.Drawing.Point(9, 97)
        Me.btnDiagnostic_first_run.Name = "btnDiagnostic_first_run"
        Me.btnDiagnostic_first_run.Size = New System.Drawing.Size(180, 30)
        Me.btnDiagnostic_first_run.TabIndex = 2
        Me.btnDiagnostic_first_run.Text = "&First Run"
        Me.btnDiagnostic_first_run.UseVisualStyleBackColor = True
        '
        'btnDiagnostic_environment_dump
        '
        Me.btnDiagnostic_environment_dump.Location = New System.Drawing.Point(9, 46)
        Me.btnDiagnostic_environment_dump.Name = "btnDiagnostic_environment_dump"
        Me.btnDiagnostic_environment_dump.Size = New System.Drawing.Size(180, 30)
        Me.btnDiagnostic_environment_dump.TabIndex = 1
        Me.btnDiagnostic_environment_dump.Text = "&Environment Dump"
        Me.btnDiagnostic_environment_dump.UseVisualStyleBackColor = True
        '
        'tabPassword
        '
        Me.tabPassword.Controls.Add(Me.btnPw_cancel)
        Me.tabPassword.Controls.Add(Me.btnPw_okay)
        Me.tabPassword.Controls.Add(Me.txtPw_password)
        Me.tabPassword.Controls.Add(Me.txtPw_username)
        Me.tabPassword.Controls.Add(Me.lblPw_password)
        Me.tabPassword.Controls.Add(Me.lblPw_username)
        Me.tabPassword.Controls.Add(Me.lblPs_heading)
        Me.tabPassword.Location = New System.Drawing.Point(4, 23)
        Me.tabPassword.Name = "tabPassword"
        Me.tabPassword.Size = New System.Drawing.Size(1182, 408)
        Me.tabPassword.TabIndex = 5
        Me.tabPassword.Text = "Password"
        Me.tabPassword.UseVisualStyleBackColor = True
        '
        'btnPw_cancel
        '
        Me.btnPw_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnPw_cancel.Location = New System.Drawing.Point(194, 94)
        Me.btnPw_cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPw_cancel.Name = "btnPw_cancel"
        Me.btnPw_cancel.Size = New System.Drawing.Size(180, 30)
        Me.btnPw_cancel.TabIndex = 3
        Me.btnPw_cancel.Text = "&Cancel"
        '
        'btnPw_okay
        '
        Me.btnPw_okay.Location = New System.Drawing.Point(6, 94)
        Me.btnPw_okay.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPw_okay.Name = "btnPw_okay"
        Me.btnPw_okay.Size = New System.Drawing.Size(180, 30)
        Me.btnPw_okay.TabIndex = 2
        Me.btnPw_okay.Text = "&Okay"
        '
        'txtPw_password
        '
        Me.txtPw_password.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPw_password.Location = New System.Drawing.Point(83, 64)
        Me.txtPw_password.Name = "txtPw_password"
        Me.txtPw_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPw_password.Size = New System.Drawing.Size(291, 23)
        Me.txtPw_password.TabIndex = 1
        Me.txtPw_password.WordWrap = False
        '
        'txtPw_username
        '
        Me.txtPw_username.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPw_username.Location = New System.Drawing.Point(83, 34)
        Me.txtPw_username.Name = "txtPw_username"
        Me.txtPw_username.Size = New System.Drawing.Size(291, 23)
        Me.txtPw_username.TabIndex = 0
        Me.txtPw_username.WordWrap = False
        '
        'lblPw_password
        '
        Me.lblPw_password.AutoSize = True
        Me.lblPw_password.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPw_password.Location = New System.Drawing.Point(3, 72)
        Me.lblPw_password.Name = "lblPw_password"
        Me.lblPw_password.Size = New System.Drawing.Size(76, 16)
        Me.lblPw_password.TabIndex = 2
        Me.lblPw_password.Text = "Password:"
        '
        'lblPw_username
        '
        Me.lblPw_username.AutoSize = True
        Me.lblPw_username.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPw_username.Location = New System.Drawing.Point(3, 42)
        Me.lblPw_username.Name = "lblPw_username"
        Me.lblPw_username.Size = New System.Drawing.Size(83, 16)
        Me.lblPw_username.TabIndex = 1
        Me.lblPw_username.Text = "User name:"
        '
        'lblPs_heading
        '
        Me.lblPs_heading.AutoSize = True
        Me.lblPs_heading.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPs_heading.Location = New System.Drawing.Point(3, 10)
        Me.lblPs_heading.Name = "lblPs_heading"
        Me.lblPs_heading.Size = New System.Drawing.Size(150, 16)
        Me.lblPs_heading.TabIndex = 0
        Me.lblPs_heading.Text = "Enter your password:"
        '
        'tabMemory_query
        '
        Me.tabMemory_query.Controls.Add(Me.MonthCalendar1)
        Me.tabMemory_query.Controls.Add(Me.lblMemory_query_action)
        Me.tabMemory_query.Controls.Add(Me.lblMemory_query_sub_routine)
        Me.tabMemory_query.Controls.Add(Me.txtMemory_query_result)
        Me.tabMemory_query.Controls.Add(Me.lblMemory_query_result)
        Me.tabMemory_query.Controls.Add(Me.cboMemory_query_action)
        Me.tabMemory_query.Controls.Add(Me.cboMemory_query_subr)
        Me.tabMemory_query.Controls.Add(Me.lblI)
        Me.tabMemory_query.Controls.Add(Me.cboMemory_query_time)
        Me.tabMemory_query.Controls.Add(Me.rdoMemory_query_how_many)
        Me.tabMemory_query.Controls.Add(Me.rdoMemory_query_when)
        Me.tabMemory_query.Location = New System.Drawing.Point(4, 23)
        Me.tabMemory_query.Name = "tabMemory_query"
        Me.tabMemory_query.Size = New System.Drawing.Size(1182, 408)
        Me.tabMemory_query.TabIndex = 7
        Me.tabMemory_query.Text = "Memory Query"
        Me.tabMemory_query.UseVisualStyleBackColor = True
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MonthCalendar1.FirstDayOfWeek = System.Windows.Forms.Day.Monday
        Me.MonthCalendar1.Location = New System.Drawing.Point(920, 9)
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.ShowTodayCircle = False
        Me.MonthCalendar1.TabIndex = 18
        '
        'lblMemory_query_action
        '
        Me.lblMemory_query_action.AutoSize = True
        Me.lblMemory_query_action.CausesValidation = False
        Me.lblMemory_query_action.Location = New System.Drawing.Point(10, 91)
        Me.lblMemory_query_action.Name = "lblMemory_query_action"
        Me.lblMemory_query_action.Size = New System.Drawing.Size(50, 14)
        Me.lblMemory_query_action.TabIndex = 17
        Me.lblMemory_query_action.Text = "Action:"
        '
        'lblMemory_query_sub_routine
        '
        Me.lblMemory_query_sub_routine.AutoSize = True
        Me.lblMemory_query_sub_routine.CausesValidation = False
        Me.lblMemory_query_sub_routine.Location = New System.Drawing.Point(10, 62)
        Me.lblMemory_query_sub_routine.Name = "lblMemory_query_sub_routine"
        Me.lblMemory_query_sub_routine.Size = New System.Drawing.Size(86, 14)
        Me.lblMemory_query_sub_routine.TabIndex = 16
        Me.lblMemory_query_sub_routine.Text = "Sub-routine:"
        '
        'txtMemory_query_result
        '
        Me.txtMemory_query_result.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMemory_query_result.Location = New System.Drawing.Point(8, 131)
        Me.txtMemory_query_result.Multiline = True
        Me.txtMemory_query_result.Name = "txtMemory_query_result"
        Me.txtMemory_query_result.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMemory_query_result.Size = New System.Drawing.Size(1172, 274)
        Me.txtMemory_query_result.TabIndex = 15
        '
        'lblMemory_query_result
        '
        Me.lblMemory_query_result.AutoSize = True
        Me.lblMemory_query_result.Location = New System.Drawing.Point(8, 114)
        Me.lblMemory_query_result.Name = "lblMemory_query_result"
        Me.lblMemory_query_result.Size = New System.Drawing.Size(51, 14)
        Me.lblMemory_query_result.TabIndex = 14
        Me.lblMemory_query_result.Text = "Result:"
        '
        'cboMemory_query_action
        '
        Me.cboMemory_query_action.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMemory_query_action.FormattingEnabled = True
        Me.cboMemory_query_action.Location = New System.Drawing.Point(135, 88)
        Me.cboMemory_query_action.Name = "cboMemory_query_action"
        Me.cboMemory_query_action.Size = New System.Drawing.Size(332, 22)
        Me.cboMemory_query_action.TabIndex = 13
        '
        'cboMemory_query_subr
        '
        Me.cboMemory_query_subr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMemory_query_subr.FormattingEnabled = True
        Me.cboMemory_query_subr.Location = New System.Drawing.Point(135, 59)
        Me.cboMemory_query_subr.Name = "cboMemory_query_subr"
        Me.cboMemory_query_subr.Size = New System.Drawing.Size(332, 22)
        Me.cboMemory_query_subr.TabIndex = 12
        '
        'lblI
        '
        Me.lblI.AutoSize = True
        Me.lblI.Location = New System.Drawing.Point(473, 14)
        Me.lblI.Name = "lblI"
        Me.lblI.Size = New System.Drawing.Size(12, 14)
        Me.lblI.TabIndex = 11
        Me.lblI.Text = "I"
        '
        'cboMemory_query_time
        '
        Me.cboMemory_query_time.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMemory_query_time.FormattingEnabled = True
        Me.cboMemory_query_time.Location = New System.Drawing.Point(135, 9)
        Me.cboMemory_query_time.Name = "cboMemory_query_time"
        Me.cboMemory_query_time.Size = New System.Drawing.Size(332, 22)
        Me.cboMemory_query_time.TabIndex = 10
        '
        'rdoMemory_query_how_many
        '
        Me.rdoMemory_query_how_many.AutoSize = True
        Me.rdoMemory_query_how_many.Location = New System.Drawing.Point(8, 34)
        Me.rdoMemory_query_how_many.Name = "rdoMemory_query_how_many"
        Me.rdoMemory_query_how_many.Size = New System.Drawing.Size(173, 18)
        Me.rdoMemory_query_how_many.TabIndex = 9
        Me.rdoMemory_query_how_many.Text = "How many times have I"
        Me.rdoMemory_query_how_many.UseVisualStyleBackColor = True
        '
        'rdoMemory_query_when
        '
        Me.rdoMemory_query_when.AutoSize = True
        Me.rdoMemory_query_when.Checked = True
        Me.rdoMemory_query_when.Location = New System.Drawing.Point(8, 9)
        Me.rdoMemory_query_when.Name = "rdoMemory_query_when"
        Me.rdoMemory_query_when.Size = New System.Drawing.Size(117, 18)
        Me.rdoMemory_query_when.TabIndex = 8
        Me.rdoMemory_query_when.TabStop = True
        Me.rdoMemory_query_when.Text = "When was the"
        Me.rdoMemory_query_when.UseVisualStyleBackColor = True
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.Color.Transparent
        Me.tabSettings.Controls.Add(Me.grpSettings_registration_status)
        Me.tabSettings.Controls.Add(Me.btnSettings_cancel)
        Me.tabSettings.Controls.Add(Me.btnSettings_okay)
        Me.tabSettings.Controls.Add(Me.btnSettings_write_config)
        Me.tabSettings.Controls.Add(Me.grpSettings_theme)
        Me.tabSettings.Controls.Add(Me.grpSettings_country)
        Me.tabSettings.Controls.Add(Me.grpSettings_speech_level)
        Me.tabSettings.Controls.Add(Me.grpSettings_start_home)
        Me.tabSettings.Controls.Add(Me.grpSettings_error_reporting)
        Me.tabSettings.Controls.Add(Me.btnSettings_diagnostic)
        Me.tabSettings.Controls.Add(Me.btnSettings_update_me)
        Me.tabSettings.Controls.Add(Me.btnSettings_first_run_wizard)
        Me.tabSettings.Controls.Add(Me.txtSettings_first_name)
        Me.tabSettings.Controls.Add(Me.lblSettings_first_name)
        Me.tabSettings.Controls.Add(Me.chkSettings_min_sys_tray)
        Me.tabSettings.Controls.Add(Me.ShapeContainer2)
        Me.tabSettings.Location = New System.Drawing.Point(4, 23)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Size = New System.Drawing.Size(1182, 408)
        Me.tabSettings.TabIndex = 3
        Me.tabSettings.Text = "Settings"
        Me.tabSettings.ToolTipText = "Select your choices of settings."
        Me.tabSettings.UseVisualStyleBackColor = True
        '
        'grpSettings_registration_status
        '
        Me.grpSettings_registration_status.Controls.Add(Me.lblSettings_registration_status)
        Me.grpSettings_registration_status.Controls.Add(Me.btnSettings_request_registration)
        Me.grpSettings_registration_status.Controls.Add(Me.btnSettings_enter_registration_code)
        Me.grpSettings_registration_status.Location = New System.Drawing.Point(651, 11)
        Me.grpSettings_registration_status.Name = "grpSettings_registration_status"
        Me.grpSettings_registration_status.Size = New System.Drawing.Size(263, 360)
        Me.grpSettings_registration_status.TabIndex = 34
        Me.grpSettings_registration_status.TabStop = False
        Me.grpSettings_registration_status.Text = "Registration status:"
        '
        'lblSettings_registration_status
        '
        Me.lblSettings_registration_status.Location = New System.Drawing.Point(16, 28)
        Me.lblSettings_registration_status.Name = "lblSettings_registration_status"
        Me.lblSettings_registration_status.Size = New System.Drawing.Size(241, 70)
        Me.lblSettings_registration_status.TabIndex = 5
        Me.lblSettings_registration_status.Text = "Registration status."
        '
        'btnSettings_request_registration
        '
        Me.btnSettings_request_registration.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSettings_request_registration.Location = New System.Drawing.Point(6, 302)
        Me.btnSettings_request_registration.Name = "btnSettings_request_registration"
        Me.btnSettings_request_registration.Size = New System.Drawing.Size(203, 23)
        Me.btnSettings_request_registration.TabIndex = 28
        Me.btnSettings_request_registration.Text = "&Request Registration."
        '
        'btnSettings_enter_registration_code
        '
        Me.btnSettings_enter_registration_code.Location = New System.Drawing.Point(6, 331)
        Me.btnSettings_enter_registration_code.Name = "btnSettings_enter_registration_code"
        Me.btnSettings_enter_registration_code.Size = New System.Drawing.Size(204, 23)
        Me.btnSettings_enter_registration_code.TabIndex = 24
        Me.btnSettings_enter_registration_code.Text = "Enter Registration &Code."
        Me.btnSettings_enter_registration_code.UseVisualStyleBackColor = True
        '
        'btnSettings_cancel
        '
        Me.btnSettings_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSettings_cancel.Location = New System.Drawing.Point(1043, 346)
        Me.btnSettings_cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSettings_cancel.Name = "btnSettings_cancel"
        Me.btnSettings_cancel.Size = New System.Drawing.Size(100, 28)
        Me.btnSettings_cancel.TabIndex = 1
        Me.btnSettings_cancel.Text = "&Cancel"
        '
        'btnSettings_okay
        '
        Me.btnSettings_okay.Location = New System.Drawing.Point(939, 346)
        Me.btnSettings_okay.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSettings_okay.Name = "btnSettings_okay"
        Me.btnSettings_okay.Size = New System.Drawing.Size(100, 28)
        Me.btnSettings_okay.TabIndex = 0
        Me.btnSettings_okay.Text = "&Okay"
        '
        'btnSettings_write_config
        '
        Me.btnSettings_write_config.Location = New System.Drawing.Point(939, 97)
        Me.btnSettings_write_config.Name = "btnSettings_write_config"
        Me.btnSettings_write_config.Size = New System.Drawing.Size(204, 23)
        Me.btnSettings_write_config.TabIndex = 33
        Me.btnSettings_write_config.Text = "Write Config."
        Me.btnSettings_write_config.UseVisualStyleBackColor = True
        '
        'grpSettings_theme
        '
        Me.grpSettings_theme.Controls.Add(Me.rdoSettings_theme_system)
        Me.grpSettings_theme.Controls.Add(Me.rdoSettings_theme_dark)
        Me.grpSettings_theme.Controls.Add(Me.rdoSettings_theme_light)
        Me.grpSettings_theme.Location = New System.Drawing.Point(305, 277)
        Me.grpSettings_theme.Name = "grpSettings_theme"
        Me.grpSettings_theme.Size = New System.Drawing.Size(325, 96)
        Me.grpSettings_theme.TabIndex = 32
        Me.grpSettings_theme.TabStop = False
        Me.grpSettings_theme.Text = "Theme:"
        '
        'rdoSettings_theme_system
        '
        Me.rdoSettings_theme_system.AutoSize = True
        Me.rdoSettings_theme_system.Location = New System.Drawing.Point(11, 69)
        Me.rdoSettings_theme_system.Name = "rdoSettings_theme_system"
        Me.rdoSettings_theme_system.Size = New System.Drawing.Size(75, 18)
        Me.rdoSettings_theme_system.TabIndex = 2
        Me.rdoSettings_theme_system.TabStop = True
        Me.rdoSettings_theme_system.Text = "System."
        Me.rdoSettings_theme_system.UseVisualStyleBackColor = True
        '
        'rdoSettings_theme_dark
        '
        Me.rdoSettings_theme_dark.AutoSize = True
        Me.rdoSettings_theme_dark.Location = New System.Drawing.Point(11, 45)
        Me.rdoSettings_theme_dark.Name = "rdoSettings_theme_dark"
        Me.rdoSettings_theme_dark.Size = New System.Drawing.Size(58, 18)
        Me.rdoSettings_theme_dark.TabIndex = 1
        Me.rdoSettings_theme_dark.TabStop = True
        Me.rdoSettings_theme_dark.Text = "Dark."
        Me.rdoSettings_theme_dark.UseVisualStyleBackColor = True
        '
        'rdoSettings_theme_light
        '
        Me.rdoSettings_theme_light.AutoSize = True
        Me.rdoSettings_theme_light.Location = New System.Drawing.Point(11, 21)
        Me.rdoSettings_theme_light.Name = "rdoSettings_theme_light"
        Me.rdoSettings_theme_light.Size = New System.Drawing.Size(60, 18)
        Me.rdoSettings_theme_light.TabIndex = 0
        Me.rdoSettings_theme_light.TabStop = True
        Me.rdoSettings_theme_light.Text = "Light."
        Me.rdoSettings_theme_light.UseVisualStyleBackColor = True
        '
        'grpSettings_country
        '
        Me.grpSettings_country.Controls.Add(Me.lblSettings_system_date_format_value)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_system_country_value)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_system_date_format)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_country_user)
        Me.grpSettings_country.Controls.Add(Me.cboSettings_date_format)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_date_format)
        Me.grpSettings_country.Controls.Add(Me.txtSettings_currency_format)
        Me.grpSettings_country.Controls.Add(Me.txtSettings_currency_symbol)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_currency_format)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_currency_symbol)
        Me.grpSettings_country.Controls.Add(Me.lblSettings_system_country)
        Me.grpSettings_country.Controls.Add(Me.cboSettings_country)
        Me.grpSettings_country.Controls.Add(Me.ShapeContainer3)
        Me.grpSettings_country.Location = New System.Drawing.Point(305, 65)
        Me.grpSettings_country.Name = "grpSettings_country"
        Me.grpSettings_country.Size = New System.Drawing.Size(325, 206)
        Me.grpSettings_country.TabIndex = 31
        Me.grpSettings_country.TabStop = False
        Me.grpSettings_country.Text = "Regional settings and status:"
        '
        'lblSettings_system_date_format_value
        '
        Me.lblSettings_system_date_format_value.AutoSize = True
        Me.lblSettings_system_date_format_value.Location = New System.Drawing.Point(226, 42)
        Me.lblSettings_system_date_format_value.Name = "lblSettings_system_date_format_value"
        Me.lblSettings_system_date_format_value.Size = New System.Drawing.Size(41, 14)
        Me.lblSettings_system_date_format_value.TabIndex = 43
        Me.lblSettings_system_date_format_value.Text = "value"
        '
        'lblSettings_system_country_value
        '
        Me.lblSettings_system_country_value.AutoSize = True
        Me.lblSettings_system_country_value.Location = New System.Drawing.Point(226, 22)
        Me.lblSettings_system_country_value.Name = "lblSettings_system_country_value"
        Me.lblSettings_system_country_value.Size = New System.Drawing.Size(41, 14)
        Me.lblSettings_system_country_value.TabIndex = 42
        Me.lblSettings_system_country_value.Text = "value"
        '
        'lblSettings_system_date_format
        '
        Me.lblSettings_system_date_format.AutoSize = True
        Me.lblSettings_system_date_format.Location = New System.Drawing.Point(8, 42)
        Me.lblSettings_system_date_format.Name = "lblSettings_system_date_format"
        Me.lblSettings_system_date_format.Size = New System.Drawing.Size(203, 14)
        Me.lblSettings_system_date_format.TabIndex = 41
        Me.lblSettings_system_date_format.Text = "Operating System date format:"
        '
        'lblSettings_country_user
        '
        Me.lblSettings_country_user.AutoSize = True
        Me.lblSettings_country_user.Location = New System.Drawing.Point(8, 87)
        Me.lblSettings_country_user.Name = "lblSettings_country_user"
        Me.lblSettings_country_user.Size = New System.Drawing.Size(135, 14)
        Me.lblSettings_country_user.TabIndex = 40
        Me.lblSettings_country_user.Text = "User country choice:"
        '
        'cboSettings_date_format
        '
        Me.cboSettings_date_format.FormattingEnabled = True
        Me.cboSettings_date_format.Location = New System.Drawing.Point(160, 170)
        Me.cboSettings_date_format.Name = "cboSettings_date_format"
        Me.cboSettings_date_format.Size = New System.Drawing.Size(158, 22)
        Me.cboSettings_date_format.TabIndex = 38
        '
        'lblSettings_date_format
        '
        Me.lblSettings_date_format.AutoSize = True
        Me.lblSettings_date_format.Location = New System.Drawing.Point(8, 173)
        Me.lblSettings_date_format.Name = "lblSettings_date_format"
        Me.lblSettings_date_format.Size = New System.Drawing.Size(87, 14)
        Me.lblSettings_date_format.TabIndex = 36
        Me.lblSettings_date_format.Text = "Date format:"
        '
        'txtSettings_currency_format
        '
        Me.txtSettings_currency_format.Enabled = False
        Me.txtSettings_currency_format.Location = New System.Drawing.Point(160, 140)
        Me.txtSettings_currency_format.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSettings_currency_format.Name = "txtSettings_currency_format"
        Me.txtSettings_currency_format.Size = New System.Drawing.Size(158, 22)
        Me.txtSettings_currency_format.TabIndex = 35
        Me.txtSettings_currency_format.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSettings_currency_symbol
        '
        Me.txtSettings_currency_symbol.Enabled = False
        Me.txtSettings_currency_symbol.Location = New System.Drawing.Point(160, 111)
        Me.txtSettings_currency_symbol.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSettings_currency_symbol.Name = "txtSettings_currency_symbol"
        Me.txtSettings_currency_symbol.Size = New System.Drawing.Size(158, 22)
        Me.txtSettings_currency_symbol.TabIndex = 34
        Me.txtSettings_currency_symbol.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSettings_currency_format
        '
        Me.lblSettings_currency_format.AutoSize = True
        Me.lblSettings_currency_format.Location = New System.Drawing.Point(8, 143)
        Me.lblSettings_currency_format.Name = "lblSettings_currency_format"
        Me.lblSettings_currency_format.Size = New System.Drawing.Size(113, 14)
        Me.lblSettings_currency_format.TabIndex = 3
        Me.lblSettings_currency_format.Text = "Currency format:"
        '
        'lblSettings_currency_symbol
        '
        Me.lblSettings_currency_symbol.AutoSize = True
        Me.lblSettings_currency_symbol.Location = New System.Drawing.Point(8, 114)
        Me.lblSettings_currency_symbol.Name = "lblSettings_currency_symbol"
        Me.lblSettings_currency_symbol.Size = New System.Drawing.Size(116, 14)
        Me.lblSettings_currency_symbol.TabIndex = 2
        Me.lblSettings_currency_symbol.Text = "Currency symbol:"
        '
        'lblSettings_system_country
        '
        Me.lblSettings_system_country.AutoSize = True
        Me.lblSettings_system_country.Location = New System.Drawing.Point(8, 22)
        Me.lblSettings_system_country.Name = "lblSettings_system_country"
        Me.lblSettings_system_country.Size = New System.Drawing.Size(176, 14)
        Me.lblSettings_system_country.TabIndex = 1
        Me.lblSettings_system_country.Text = "Operating System country:"
        '
        'cboSettings_country
        '
        Me.cboSettings_country.FormattingEnabled = True
        Me.cboSettings_country.Location = New System.Drawing.Point(160, 84)
        Me.cboSettings_country.Name = "cboSettings_country"
        Me.cboSettings_country.Size = New System.Drawing.Size(158, 22)
        Me.cboSettings_country.TabIndex = 0
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(3, 18)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4})
        Me.ShapeContainer3.Size = New System.Drawing.Size(319, 185)
        Me.ShapeContainer3.TabIndex = 44
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape4
        '
        Me.LineShape4.Name = "LineShape4"
        Me.LineShape4.X1 = 13
        Me.LineShape4.X2 = 200
        Me.LineShape4.Y1 = 51
        Me.LineShape4.Y2 = 51
        '
        'grpSettings_speech_level
        '
        Me.grpSettings_speech_level.Controls.Add(Me.scrolSettings_speech)
        Me.grpSettings_speech_level.Controls.Add(Me.lblSettings_speech_level_result)
        Me.grpSettings_speech_level.Location = New System.Drawing.Point(8, 163)
        Me.grpSettings_speech_level.Name = "grpSettings_speech_level"
        Me.grpSettings_speech_level.Size = New System.Drawing.Size(275, 70)
        Me.grpSettings_speech_level.TabIndex = 30
        Me.grpSettings_speech_level.TabStop = False
        Me.grpSettings_speech_level.Text = "Speech level:"
        '
        'scrolSettings_speech
        '
        Me.scrolSettings_speech.LargeChange = 1
        Me.scrolSettings_speech.Location = New System.Drawing.Point(9, 18)
        Me.scrolSettings_speech.Maximum = 2
        Me.scrolSettings_speech.Name = "scrolSettings_speech"
        Me.scrolSettings_speech.Size = New System.Drawing.Size(247, 20)
        Me.scrolSettings_speech.TabIndex = 17
        Me.scrolSettings_speech.TabStop = True
        '
        'lblSettings_speech_level_result
        '
        Me.lblSettings_speech_level_result.AutoSize = True
        Me.lblSettings_speech_level_result.Location = New System.Drawing.Point(10, 48)
        Me.lblSettings_speech_level_result.Name = "lblSettings_speech_level_result"
        Me.lblSettings_speech_level_result.Size = New System.Drawing.Size(49, 14)
        Me.lblSettings_speech_level_result.TabIndex = 25
        Me.lblSettings_speech_level_result.Text = "Label2"
        '
        'grpSettings_start_home
        '
        Me.grpSettings_start_home.Controls.Add(Me.rdoSettings_start_last_tab)
        Me.grpSettings_start_home.Controls.Add(Me.rdoSettings_start_home_tab)
        Me.grpSettings_start_home.Location = New System.Drawing.Point(9, 297)
        Me.grpSettings_start_home.Name = "grpSettings_start_home"
        Me.grpSettings_start_home.Size = New System.Drawing.Size(275, 76)
        Me.grpSettings_start_home.TabIndex = 29
        Me.grpSettings_start_home.TabStop = False
        Me.grpSettings_start_home.Text = "On start-up, show which tab?"
        '
        'rdoSettings_start_last_tab
        '
        Me.rdoSettings_start_last_tab.AutoSize = True
        Me.rdoSettings_start_last_tab.Location = New System.Drawing.Point(11, 45)
        Me.rdoSettings_start_last_tab.Name = "rdoSettings_start_last_tab"
        Me.rdoSettings_start_last_tab.Size = New System.Drawing.Size(166, 18)
        Me.rdoSettings_start_last_tab.TabIndex = 1
        Me.rdoSettings_start_last_tab.TabStop = True
        Me.rdoSettings_start_last_tab.Text = "The last tab you used."
        Me.rdoSettings_start_last_tab.UseVisualStyleBackColor = True
        '
        'rdoSettings_start_home_tab
        '
        Me.rdoSettings_start_home_tab.AutoSize = True
        Me.rdoSettings_start_home_tab.Location = New System.Drawing.Point(11, 21)
        Me.rdoSettings_start_home_tab.Name = "rdoSettings_start_home_tab"
        Me.rdoSettings_start_home_tab.Size = New System.Drawing.Size(90, 18)
        Me.rdoSettings_start_home_tab.TabIndex = 0
        Me.rdoSettings_start_home_tab.TabStop = True
        Me.rdoSettings_start_home_tab.Text = "Home tab."
        Me.rdoSettings_start_home_tab.UseVisualStyleBackColor = True
        '
        'grpSettings_error_reporting
        '
        Me.grpSettings_error_reporting.Controls.Add(Me.chkSettings_error_reporting)
        Me.grpSettings_error_reporting.Location = New System.Drawing.Point(305, 10)
        Me.grpSettings_error_reporting.Name = "grpSettings_error_reporting"
        Me.grpSettings_error_reporting.Size = New System.Drawing.Size(325, 49)
        Me.grpSettings_error_reporting.TabIndex = 26
        Me.grpSettings_error_reporting.TabStop = False
        Me.grpSettings_error_reporting.Text = "Error Reporting:"
        '
        'chkSettings_error_reporting
        '
        Me.chkSettings_error_reporting.AutoSize = True
        Me.chkSettings_error_reporting.Location = New System.Drawing.Point(6, 21)
        Me.chkSettings_error_reporting.Name = "chkSettings_error_reporting"
        Me.chkSettings_error_reporting.Size = New System.Drawing.Size(299, 18)
        Me.chkSettings_error_reporting.TabIndex = 0
        Me.chkSettings_error_reporting.Text = "Allow error reporting to Northwind Software."
        Me.chkSettings_error_reporting.UseVisualStyleBackColor = True
        '
        'btnSettings_diagnostic
        '
        Me.btnSettings_diagnostic.Location = New System.Drawing.Point(939, 68)
        Me.btnSettings_diagnostic.Name = "btnSettings_diagnostic"
        Me.btnSettings_diagnostic.Size = New System.Drawing.Size(204, 23)
        Me.btnSettings_diagnostic.TabIndex = 23
        Me.btnSettings_diagnostic.Text = "&Diagnostics."
        Me.btnSettings_diagnostic.UseVisualStyleBackColor = True
        '
        'btnSettings_update_me
        '
        Me.btnSettings_update_me.Location = New System.Drawing.Point(939, 40)
        Me.btnSettings_update_me.Name = "btnSettings_update_me"
        Me.btnSettings_update_me.Size = New System.Drawing.Size(204, 23)
        Me.btnSettings_update_me.TabIndex = 22
        Me.btnSettings_update_me.Text = "&Update Me."
        Me.btnSettings_update_me.UseVisualStyleBackColor = True
        '
        'btnSettings_first_run_wizard
        '
        Me.btnSettings_first_run_wizard.Location = New System.Drawing.Point(939, 11)
        Me.btnSettings_first_run_wizard.Name = "btnSettings_first_run_wizard"
        Me.btnSettings_first_run_wizard.Size = New System.Drawing.Size(204, 23)
        Me.btnSettings_first_run_wizard.TabIndex = 20
        Me.btnSettings_first_run_wizard.Text = "Run First Run &wizard."
        Me.btnSettings_first_run_wizard.UseVisualStyleBackColor = True
        '
        'txtSettings_first_name
        '
        Me.txtSettings_first_name.Location = New System.Drawing.Point(85, 11)
        Me.txtSettings_first_name.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSettings_first_name.Name = "txtSettings_first_name"
        Me.txtSettings_first_name.Size = New System.Drawing.Size(198, 22)
        Me.txtSettings_first_name.TabIndex = 15
        '
        'lblSettings_first_name
        '
        Me.lblSettings_first_name.AutoSize = True
        Me.lblSettings_first_name.Location = New System.Drawing.Point(4, 14)
        Me.lblSettings_first_name.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSettings_first_name.Name = "lblSettings_first_name"
        Me.lblSettings_first_name.Size = New System.Drawing.Size(73, 14)
        Me.lblSettings_first_name.TabIndex = 14
        Me.lblSettings_first_name.Text = "&First name"
        '
        'chkSettings_min_sys_tray
        '
        Me.chkSettings_min_sys_tray.AutoSize = True
        Me.chkSettings_min_sys_tray.Location = New System.Drawing.Point(7, 91)
        Me.chkSettings_min_sys_tray.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSettings_min_sys_tray.Name = "chkSettings_min_sys_tray"
        Me.chkSettings_min_sys_tray.Size = New System.Drawing.Size(177, 18)
        Me.chkSettings_min_sys_tray.TabIndex = 16
        Me.chkSettings_min_sys_tray.Text = "&Minimise to system tray."
        Me.chkSettings_min_sys_tray.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5, Me.LineShape3, Me.LineShape2})
        Me.ShapeContainer2.Size = New System.Drawing.Size(1182, 408)
        Me.ShapeContainer2.TabIndex = 27
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape5
        '
        Me.LineShape5.Name = "LineShape5"
        Me.LineShape5.X1 = 926
        Me.LineShape5.X2 = 926
        Me.LineShape5.Y1 = 5
        Me.LineShape5.Y2 = 370
        '
        'LineShape3
        '
        Me.LineShape3.Name = "LineShape3"
        Me.LineShape3.X1 = 640
        Me.LineShape3.X2 = 640
        Me.LineShape3.Y1 = 5
        Me.LineShape3.Y2 = 370
        '
        'LineShape2
        '
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 294
        Me.LineShape2.X2 = 294
        Me.LineShape2.Y1 = 5
        Me.LineShape2.Y2 = 370
        '
        'tabSystem_information
        '
        Me.tabSystem_information.Controls.Add(Me.grpSystem_information)
        Me.tabSystem_information.Location = New System.Drawing.Point(4, 23)
        Me.tabSystem_information.Name = "tabSystem_information"
        Me.tabSystem_information.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSystem_information.Size = New System.Drawing.Size(1182, 408)
        Me.tabSystem_information.TabIndex = 9
        Me.tabSystem_information.Text = "System Information"
        Me.tabSystem_information.UseVisualStyleBackColor = True
        '
        'grpSystem_information
        '
        Me.grpSystem_information.Controls.Add(Me.tabSystem_information_split_container)
        Me.grpSystem_information.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSystem_information.Location = New System.Drawing.Point(3, 3)
        Me.grpSystem_information.Name = "grpSystem_information"
        Me.grpSystem_information.Size = New System.Drawing.Size(1176, 402)
        Me.grpSystem_information.TabIndex = 2
        Me.grpSystem_information.TabStop = False
        Me.grpSystem_information.Text = "Select a SystemInformation property to get the value of:"
        '
        'tabSystem_information_split_container
        '
        Me.tabSystem_information_split_container.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabSystem_information_split_container.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabSystem_information_split_container.Location = New System.Drawing.Point(3, 18)
        Me.tabSystem_information_split_container.Name = "tabSystem_information_split_container"
        '
        'tabSystem_information_split_container.Panel1
        '
        Me.tabSystem_information_split_container.Panel1.Controls.Add(Me.txtSystem_information_environment_dump)
        '
        'tabSystem_information_split_container.Panel2
        '
        Me.tabSystem_information_split_container.Panel2.Controls.Add(Me.lstvSystem_information)
        Me.tabSystem_information_split_container.Size = New System.Drawing.Size(1170, 381)
        Me.tabSystem_information_split_container.SplitterDistance = 703
        Me.tabSystem_information_split_container.SplitterWidth = 6
        Me.tabSystem_information_split_container.TabIndex = 6
        '
        'txtSystem_information_environment_dump
        '
        Me.txtSystem_information_environment_dump.CausesValidation = False
        Me.txtSystem_information_environment_dump.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSystem_information_environment_dump.Location = New System.Drawing.Point(0, 0)
        Me.txtSystem_information_environment_dump.Multiline = True
        Me.txtSystem_information_environment_dump.Name = "txtSystem_information_environment_dump"
        Me.txtSystem_information_environment_dump.ReadOnly = True
        Me.txtSystem_information_environment_dump.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSystem_information_environment_dump.Size = New System.Drawing.Size(699, 377)
        Me.txtSystem_information_environment_dump.TabIndex = 5
        Me.txtSystem_information_environment_dump.Text = "txtSystem_information_environment_dump"
        Me.txtSystem_information_environment_dump.WordWrap = False
        '
        'lstvSystem_information
        '
        Me.lstvSystem_information.AllowColumnReorder = True
        Me.lstvSystem_information.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colProperty, Me.colValue})
        Me.lstvSystem_information.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstvSystem_information.FullRowSelect = True
        Me.lstvSystem_information.GridLines = True
        Me.lstvSystem_information.Location = New System.Drawing.Point(0, 0)
        Me.lstvSystem_information.MultiSelect = False
        Me.lstvSystem_information.Name = "lstvSystem_information"
        Me.lstvSystem_information.ShowGroups = False
        Me.lstvSystem_information.Size = New System.Drawing.Size(457, 377)
        Me.lstvSystem_information.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstvSystem_information.TabIndex = 2
        Me.lstvSystem_information.UseCompatibleStateImageBehavior = False
        Me.lstvSystem_information.View = System.Windows.Forms.View.Details
        '
        'colProperty
        '
        Me.colProperty.Text = "Property"
        Me.colProperty.Width = 200
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.Width = 100
        '
        'tabMusic
        '
        Me.tabMusic.Controls.Add(Me.btnMusic_mp3_tag_clear_artist)
        Me.tabMusic.Controls.Add(Me.btnMusic_mp3_tag_clear_album)
        Me.tabMusic.Controls.Add(Me.btnMusic_gmusic_clear_album)
        Me.tabMusic.Controls.Add(Me.lblMusic_genre)
        Me.tabMusic.Controls.Add(Me.dgvMusic_details)
        Me.tabMusic.Controls.Add(Me.dgvMusic_naming)
        Me.tabMusic.Controls.Add(Me.lblMusic_year)
        Me.tabMusic.Controls.Add(Me.lblMusic_comment)
        Me.tabMusic.Controls.Add(Me.lblMusic_title)
        Me.tabMusic.Controls.Add(Me.lblMusic_track_number)
        Me.tabMusic.Controls.Add(Me.lblMusic_album)
        Me.tabMusic.Controls.Add(Me.lblMusic_artist)
        Me.tabMusic.Controls.Add(Me.btnMusic_Google_it)
        Me.tabMusic.Controls.Add(Me.btnMusic_swap)
        Me.tabMusic.Controls.Add(Me.btnMusic_save_one)
        Me.tabMusic.Controls.Add(Me.LblMusic_found)
        Me.tabMusic.Location = New System.Drawing.Point(4, 23)
        Me.tabMusic.Name = "tabMusic"
        Me.tabMusic.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMusic.Size = New System.Drawing.Size(1182, 408)
        Me.tabMusic.TabIndex = 8
        Me.tabMusic.Text = "Music"
        Me.tabMusic.UseVisualStyleBackColor = True
        '
        'btnMusic_mp3_tag_clear_artist
        '
        Me.btnMusic_mp3_tag_clear_artist.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_mp3_tag_clear_artist.Image = My.Resources.Resources.Cross
        Me.btnMusic_mp3_tag_clear_artist.Location = New System.Drawing.Point(1156, 64)
        Me.btnMusic_mp3_tag_clear_artist.Name = "btnMusic_mp3_tag_clear_artist"
        Me.btnMusic_mp3_tag_clear_artist.Size = New System.Drawing.Size(20, 20)
        Me.btnMusic_mp3_tag_clear_artist.TabIndex = 20
        Me.btnMusic_mp3_tag_clear_artist.UseVisualStyleBackColor = True
        '
        'btnMusic_mp3_tag_clear_album
        '
        Me.btnMusic_mp3_tag_clear_album.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_mp3_tag_clear_album.Image = My.Resources.Resources.Cross
        Me.btnMusic_mp3_tag_clear_album.Location = New System.Drawing.Point(1156, 82)
        Me.btnMusic_mp3_tag_clear_album.Name = "btnMusic_mp3_tag_clear_album"
        Me.btnMusic_mp3_tag_clear_album.Size = New System.Drawing.Size(20, 20)
        Me.btnMusic_mp3_tag_clear_album.TabIndex = 19
        Me.btnMusic_mp3_tag_clear_album.UseVisualStyleBackColor = True
        '
        'btnMusic_gmusic_clear_album
        '
        Me.btnMusic_gmusic_clear_album.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_gmusic_clear_album.Image = My.Resources.Resources.Cross
        Me.btnMusic_gmusic_clear_album.Location = New System.Drawing.Point(699, 83)
        Me.btnMusic_gmusic_clear_album.Name = "btnMusic_gmusic_clear_album"
        Me.btnMusic_gmusic_clear_album.Size = New System.Drawing.Size(20, 20)
        Me.btnMusic_gmusic_clear_album.TabIndex = 18
        Me.btnMusic_gmusic_clear_album.UseVisualStyleBackColor = True
        '
        'lblMusic_genre
        '
        Me.lblMusic_genre.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_genre.AutoSize = True
        Me.lblMusic_genre.Location = New System.Drawing.Point(596, 197)
        Me.lblMusic_genre.Name = "lblMusic_genre"
        Me.lblMusic_genre.Size = New System.Drawing.Size(45, 14)
        Me.lblMusic_genre.TabIndex = 17
        Me.lblMusic_genre.Text = "Genre"
        '
        'dgvMusic_details
        '
        Me.dgvMusic_details.AllowUserToAddRows = False
        Me.dgvMusic_details.AllowUserToDeleteRows = False
        Me.dgvMusic_details.AllowUserToResizeRows = False
        Me.dgvMusic_details.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMusic_details.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvMusic_details.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.dgvMusic_details.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvMusic_details_gMusic, Me.dgvMusic_details_Mp3_tag})
        Me.dgvMusic_details.Location = New System.Drawing.Point(720, 38)
        Me.dgvMusic_details.MultiSelect = False
        Me.dgvMusic_details.Name = "dgvMusic_details"
        Me.dgvMusic_details.RowHeadersVisible = False
        Me.dgvMusic_details.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvMusic_details.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvMusic_details.Size = New System.Drawing.Size(434, 178)
        Me.dgvMusic_details.TabIndex = 16
        '
        'dgvMusic_details_gMusic
        '
        Me.dgvMusic_details_gMusic.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.dgvMusic_details_gMusic.Frozen = True
        Me.dgvMusic_details_gMusic.HeaderText = "gMusic"
        Me.dgvMusic_details_gMusic.MinimumWidth = 20
        Me.dgvMusic_details_gMusic.Name = "dgvMusic_details_gMusic"
        Me.dgvMusic_details_gMusic.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.dgvMusic_details_gMusic.Width = 200
        '
        'dgvMusic_details_Mp3_tag
        '
        Me.dgvMusic_details_Mp3_tag.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.dgvMusic_details_Mp3_tag.Frozen = True
        Me.dgvMusic_details_Mp3_tag.HeaderText = "Mp3 Tag"
        Me.dgvMusic_details_Mp3_tag.MinimumWidth = 20
        Me.dgvMusic_details_Mp3_tag.Name = "dgvMusic_details_Mp3_tag"
        Me.dgvMusic_details_Mp3_tag.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.dgvMusic_details_Mp3_tag.Width = 200
        '
        'dgvMusic_naming
        '
        Me.dgvMusic_naming.AllowUserToAddRows = False
        Me.dgvMusic_naming.AllowUserToDeleteRows = False
        Me.dgvMusic_naming.AllowUserToResizeRows = False
        Me.dgvMusic_naming.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMusic_naming.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvMusic_naming.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.dgvMusic_naming.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMusic_naming.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvMusic_naming_Original_name, Me.dgvMusic_naming_New_name})
        Me.dgvMusic_naming.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvMusic_naming.Location = New System.Drawing.Point(6, 27)
        Me.dgvMusic_naming.MultiSelect = False
        Me.dgvMusic_naming.Name = "dgvMusic_naming"
        Me.dgvMusic_naming.ReadOnly = True
        Me.dgvMusic_naming.RowHeadersVisible = False
        Me.dgvMusic_naming.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvMusic_naming.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMusic_naming.Size = New System.Drawing.Size(581, 340)
        Me.dgvMusic_naming.TabIndex = 15
        '
        'dgvMusic_naming_Original_name
        '
        Me.dgvMusic_naming_Original_name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMusic_naming_Original_name.HeaderText = "Original Name"
        Me.dgvMusic_naming_Original_name.MinimumWidth = 150
        Me.dgvMusic_naming_Original_name.Name = "dgvMusic_naming_Original_name"
        Me.dgvMusic_naming_Original_name.ReadOnly = True
        Me.dgvMusic_naming_Original_name.Width = 150
        '
        'dgvMusic_naming_New_name
        '
        Me.dgvMusic_naming_New_name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMusic_naming_New_name.HeaderText = "New Name"
        Me.dgvMusic_naming_New_name.MinimumWidth = 150
        Me.dgvMusic_naming_New_name.Name = "dgvMusic_naming_New_name"
        Me.dgvMusic_naming_New_name.ReadOnly = True
        Me.dgvMusic_naming_New_name.Width = 150
        '
        'lblMusic_year
        '
        Me.lblMusic_year.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_year.AutoSize = True
        Me.lblMusic_year.Location = New System.Drawing.Point(596, 109)
        Me.lblMusic_year.Name = "lblMusic_year"
        Me.lblMusic_year.Size = New System.Drawing.Size(34, 14)
        Me.lblMusic_year.TabIndex = 14
        Me.lblMusic_year.Text = "Year"
        '
        'lblMusic_comment
        '
        Me.lblMusic_comment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_comment.AutoSize = True
        Me.lblMusic_comment.Location = New System.Drawing.Point(596, 175)
        Me.lblMusic_comment.Name = "lblMusic_comment"
        Me.lblMusic_comment.Size = New System.Drawing.Size(67, 14)
        Me.lblMusic_comment.TabIndex = 13
        Me.lblMusic_comment.Text = "Comment"
        '
        'lblMusic_title
        '
        Me.lblMusic_title.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_title.AutoSize = True
        Me.lblMusic_title.Location = New System.Drawing.Point(596, 153)
        Me.lblMusic_title.Name = "lblMusic_title"
        Me.lblMusic_title.Size = New System.Drawing.Size(33, 14)
        Me.lblMusic_title.TabIndex = 12
        Me.lblMusic_title.Text = "Title"
        '
        'lblMusic_track_number
        '
        Me.lblMusic_track_number.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_track_number.AutoSize = True
        Me.lblMusic_track_number.Location = New System.Drawing.Point(596, 131)
        Me.lblMusic_track_number.Name = "lblMusic_track_number"
        Me.lblMusic_track_number.Size = New System.Drawing.Size(53, 14)
        Me.lblMusic_track_number.TabIndex = 11
        Me.lblMusic_track_number.Text = "Track #"
        '
        'lblMusic_album
        '
        Me.lblMusic_album.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_album.AutoSize = True
        Me.lblMusic_album.Location = New System.Drawing.Point(596, 87)
        Me.lblMusic_album.Name = "lblMusic_album"
        Me.lblMusic_album.Size = New System.Drawing.Size(45, 14)
        Me.lblMusic_album.TabIndex = 10
        Me.lblMusic_album.Text = "Album"
        '
        'lblMusic_artist
        '
        Me.lblMusic_artist.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMusic_artist.AutoSize = True
        Me.lblMusic_artist.Location = New System.Drawing.Point(596, 65)
        Me.lblMusic_artist.Name = "lblMusic_artist"
        Me.lblMusic_artist.Size = New System.Drawing.Size(40, 14)
        Me.lblMusic_artist.TabIndex = 9
        Me.lblMusic_artist.Text = "Artist"
        '
        'btnMusic_Google_it
        '
        Me.btnMusic_Google_it.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_Google_it.Location = New System.Drawing.Point(1014, 7)
        Me.btnMusic_Google_it.Name = "btnMusic_Google_it"
        Me.btnMusic_Google_it.Size = New System.Drawing.Size(140, 25)
        Me.btnMusic_Google_it.TabIndex = 7
        Me.btnMusic_Google_it.Text = "&Google It."
        Me.btnMusic_Google_it.UseVisualStyleBackColor = True
        '
        'btnMusic_swap
        '
        Me.btnMusic_swap.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_swap.Location = New System.Drawing.Point(720, 7)
        Me.btnMusic_swap.Name = "btnMusic_swap"
        Me.btnMusic_swap.Size = New System.Drawing.Size(140, 23)
        Me.btnMusic_swap.TabIndex = 5
        Me.btnMusic_swap.Text = "S&wap."
        Me.btnMusic_swap.UseVisualStyleBackColor = True
        '
        'btnMusic_save_one
        '
        Me.btnMusic_save_one.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMusic_save_one.Location = New System.Drawing.Point(867, 7)
        Me.btnMusic_save_one.Name = "btnMusic_save_one"
        Me.btnMusic_save_one.Size = New System.Drawing.Size(140, 25)
        Me.btnMusic_save_one.TabIndex = 4
        Me.btnMusic_save_one.Text = "E&dit, Save One."
        Me.btnMusic_save_one.UseVisualStyleBackColor = True
        '
        'LblMusic_found
        '
        Me.LblMusic_found.AutoSize = True
        Me.LblMusic_found.Location = New System.Drawing.Point(8, 10)
        Me.LblMusic_found.Name = "LblMusic_found"
        Me.LblMusic_found.Size = New System.Drawing.Size(210, 14)
        Me.LblMusic_found.TabIndex = 1
        Me.LblMusic_found.Text = "I found the following music files:"
        '
        'tabPlay
        '
        Me.tabPlay.Controls.Add(Me.Button1)
        Me.tabPlay.Controls.Add(Me.TabControl1)
        Me.tabPlay.Controls.Add(Me.TableLayoutPanel1)
        Me.tabPlay.Location = New System.Drawing.Point(4, 23)
        Me.tabPlay.Name = "tabPlay"
        Me.tabPlay.Size = New System.Drawing.Size(1182, 408)
        Me.tabPlay.TabIndex = 10
        Me.tabPlay.Text = "Play"
        Me.tabPlay.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.LemonChiffon
        Me.Button1.Location = New System.Drawing.Point(82, 168)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(202, 127)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.ItemSize = New System.Drawing.Size(74, 0)
        Me.TabControl1.Location = New System.Drawing.Point(495, 80)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(343, 183)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(335, 156)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(335, 156)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(37, 46)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'tabBot
        '
        Me.tabBot.Location = New System.Drawing.Point(4, 23)
        Me.tabBot.Name = "tabBot"
        Me.tabBot.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBot.Size = New System.Drawing.Size(1182, 408)
        Me.tabBot.TabIndex = 12
        Me.tabBot.Text = "Bot"
        Me.tabBot.UseVisualStyleBackColor = True
        '
        'txtCon_help
        '
        Me.txtCon_help.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCon_help.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCon_help.Location = New System.Drawing.Point(6, 21)
        Me.txtCon_help.Multiline = True
        Me.txtCon_help.Name = "txtCon_help"
        Me.txtCon_help.ReadOnly = True
        Me.txtCon_help.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCon_help.Size = New System.Drawing.Size(522, 111)
        Me.txtCon_help.TabIndex = 0
        '
        'btnContext_more
        '
        Me.btnContext_more.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContext_more.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContext_more.Location = New System.Drawing.Point(529, 21)
        Me.btnContext_more.Margin = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.btnContext_more.Name = "btnContext_more"
        Me.btnContext_more.Size = New System.Drawing.Size(64, 111)
        Me.btnContext_more.TabIndex = 1
        Me.btnContext_more.Text = "&More"
        '
        'grpCon_help
        '
        Me.grpCon_help.Controls.Add(Me.txtCon_help)
        Me.grpCon_help.Controls.Add(Me.btnContext_more)
        Me.grpCon_help.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCon_help.Location = New System.Drawing.Point(0, 0)
        Me.grpCon_help.Name = "grpCon_help"
        Me.grpCon_help.Size = New System.Drawing.Size(597, 139)
        Me.grpCon_help.TabIndex = 14
        Me.grpCon_help.TabStop = False
        Me.grpCon_help.Text = "Context Sensitive Help:"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        '
        'top_split_container
        '
        Me.top_split_container.BackColor = System.Drawing.SystemColors.Control
        Me.top_split_container.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.top_split_container.Dock = System.Windows.Forms.DockStyle.Fill
        Me.top_split_container.Location = New System.Drawing.Point(0, 0)
        Me.top_split_container.Name = "top_split_container"
        '
        'top_split_container.Panel1
        '
        Me.top_split_container.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.top_split_container.Panel1.Controls.Add(Me.tabControl_top)
        '
        'top_split_container.Panel2
        '
        Me.top_split_container.Panel2.Controls.Add(Me.grpCon_help)
        Me.top_split_container.Size = New System.Drawing.Size(1194, 143)
        Me.top_split_container.SplitterDistance = 587
        Me.top_split_container.SplitterWidth = 6
        Me.top_split_container.TabIndex = 15
        '
        'tabControl_top
        '
        Me.tabControl_top.Controls.Add(Me.tabMain)
        Me.tabControl_top.Controls.Add(Me.tabFirst_run_wizard)
        Me.tabControl_top.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl_top.Location = New System.Drawing.Point(0, 0)
        Me.tabControl_top.Name = "tabControl_top"
        Me.tabControl_top.SelectedIndex = 0
        Me.tabControl_top.Size = New System.Drawing.Size(583, 139)
        Me.tabControl_top.TabIndex = 16
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.Top_dialogue_groupbox)
        Me.tabMain.Location = New System.Drawing.Point(4, 23)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMain.Size = New System.Drawing.Size(575, 112)
        Me.tabMain.TabIndex = 0
        Me.tabMain.Text = "Main"
        Me.tabMain.UseVisualStyleBackColor = True
        '
        'Top_dialogue_groupbox
        '
        Me.Top_dialogue_groupbox.BackColor = System.Drawing.SystemColors.Control
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_okay_button)
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_txtPrompt)
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_cancel_button)
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_PictureBox1)
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_txtResponse)
        Me.Top_dialogue_groupbox.Controls.Add(Me.Top_dialogue_cboResponse)
        Me.Top_dialogue_groupbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Top_dialogue_groupbox.Location = New System.Drawing.Point(3, 3)
        Me.Top_dialogue_groupbox.Name = "Top_dialogue_groupbox"
        Me.Top_dialogue_groupbox.Size = New System.Drawing.Size(569, 106)
        Me.Top_dialogue_groupbox.TabIndex = 23
        Me.Top_dialogue_groupbox.TabStop = False
        Me.Top_dialogue_groupbox.Text = "Dialogue"
        '
        'Top_dialogue_okay_button
        '
        Me.Top_dialogue_okay_button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Top_dialogue_okay_button.Location = New System.Drawing.Point(363, 76)
        Me.Top_dialogue_okay_button.Margin = New System.Windows.Forms.Padding(4)
        Me.Top_dialogue_okay_button.Name = "Top_dialogue_okay_button"
        Me.Top_dialogue_okay_button.Size = New System.Drawing.Size(100, 24)
        Me.Top_dialogue_okay_button.TabIndex = 0
        Me.Top_dialogue_okay_button.Text = "&Okay"
        '
        'Top_dialogue_txtPrompt
        '
        Me.Top_dialogue_txtPrompt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Top_dialogue_txtPrompt.CausesValidation = False
        Me.Top_dialogue_txtPrompt.Location = New System.Drawing.Point(92, 21)
        Me.Top_dialogue_txtPrompt.Multiline = True
        Me.Top_dialogue_txtPrompt.Name = "Top_dialogue_txtPrompt"
        Me.Top_dialogue_txtPrompt.ReadOnly = True
        Me.Top_dialogue_txtPrompt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Top_dialogue_txtPrompt.ShortcutsEnabled = False
        Me.Top_dialogue_txtPrompt.Size = New System.Drawing.Size(474, 22)
        Me.Top_dialogue_txtPrompt.TabIndex = 23
        Me.Top_dialogue_txtPrompt.TabStop = False
        '
        'Top_dialogue_cancel_button
        '
        Me.Top_dialogue_cancel_button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Top_dialogue_cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Top_dialogue_cancel_button.Location = New System.Drawing.Point(470, 76)
        Me.Top_dialogue_cancel_button.Margin = New System.Windows.Forms.Padding(4)
        Me.Top_dialogue_cancel_button.Name = "Top_dialogue_cancel_button"
        Me.Top_dialogue_cancel_button.Size = New System.Drawing.Size(100, 24)
        Me.Top_dialogue_cancel_button.TabIndex = 1
        Me.Top_dialogue_cancel_button.Text = "&Cancel"
        '
        'Top_dialogue_PictureBox1
        '
        Me.Top_dialogue_PictureBox1.Image = My.Resources.Resources.Information
        Me.Top_dialogue_PictureBox1.InitialImage = My.Resources.Resources.Information
        Me.Top_dialogue_PictureBox1.Location = New System.Drawing.Point(6, 21)
        Me.Top_dialogue_PictureBox1.Name = "Top_dialogue_PictureBox1"
        Me.Top_dialogue_PictureBox1.Size = New System.Drawing.Size(80, 80)
        Me.Top_dialogue_PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Top_dialogue_PictureBox1.TabIndex = 27
        Me.Top_dialogue_PictureBox1.TabStop = False
        '
        'Top_dialogue_txtResponse
        '
        Me.Top_dialogue_txtResponse.AcceptsTab = True
        Me.Top_dialogue_txtResponse.AllowDrop = True
        Me.Top_dialogue_txtResponse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Top_dialogue_txtResponse.Location = New System.Drawing.Point(92, 49)
        Me.Top_dialogue_txtResponse.Name = "Top_dialogue_txtResponse"
        Me.Top_dialogue_txtResponse.Size = New System.Drawing.Size(474, 22)
        Me.Top_dialogue_txtResponse.TabIndex = 24
        '
        'Top_dialogue_cboResponse
        '
        Me.Top_dialogue_cboResponse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Top_dialogue_cboResponse.FormattingEnabled = True
        Me.Top_dialogue_cboResponse.Location = New System.Drawing.Point(92, 77)
        Me.Top_dialogue_cboResponse.Name = "Top_dialogue_cboResponse"
        Me.Top_dialogue_cboResponse.Size = New System.Drawing.Size(260, 22)
        Me.Top_dialogue_cboResponse.TabIndex = 25
        '
        'tabFirst_run_wizard
        '
        Me.tabFirst_run_wizard.Controls.Add(Me.grpFRW)
        Me.tabFirst_run_wizard.Location = New System.Drawing.Point(4, 22)
        Me.tabFirst_run_wizard.Name = "tabFirst_run_wizard"
        Me.tabFirst_run_wizard.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFirst_run_wizard.Size = New System.Drawing.Size(573, 109)
        Me.tabFirst_run_wizard.TabIndex = 1
        Me.tabFirst_run_wizard.Text = "First Run Wizard"
        Me.tabFirst_run_wizard.UseVisualStyleBackColor = True
        '
        'grpFRW
        '
        Me.grpFRW.Controls.Add(Me.txtFRW)
        Me.grpFRW.Controls.Add(Me.btnFirst_run_cancel)
        Me.grpFRW.Controls.Add(Me.btnFirst_run_back)
        Me.grpFRW.Controls.Add(Me.btnFirst_run_next)
        Me.grpFRW.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpFRW.Location = New System.Drawing.Point(3, 3)
        Me.grpFRW.Name = "grpFRW"
        Me.grpFRW.Size = New System.Drawing.Size(567, 103)
        Me.grpFRW.TabIndex = 23
        Me.grpFRW.TabStop = False
        Me.grpFRW.Text = "First Run Wizard:"
        '
        'txtFRW
        '
        Me.txtFRW.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFRW.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFRW.Location = New System.Drawing.Point(3, 16)
        Me.txtFRW.Multiline = True
        Me.txtFRW.Name = "txtFRW"
        Me.txtFRW.ReadOnly = True
        Me.txtFRW.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFRW.Size = New System.Drawing.Size(442, 78)
        Me.txtFRW.TabIndex = 21
        '
        'btnFirst_run_cancel
        '
        Me.btnFirst_run_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirst_run_cancel.Location = New System.Drawing.Point(451, 87)
        Me.btnFirst_run_cancel.Name = "btnFirst_run_cancel"
        Me.btnFirst_run_cancel.Size = New System.Drawing.Size(110, 30)
        Me.btnFirst_run_cancel.TabIndex = 17
        Me.btnFirst_run_cancel.Text = "&Cancel"
        Me.btnFirst_run_cancel.UseVisualStyleBackColor = True
        '
        'btnFirst_run_back
        '
        Me.btnFirst_run_back.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirst_run_back.Location = New System.Drawing.Point(451, 15)
        Me.btnFirst_run_back.Name = "btnFirst_run_back"
        Me.btnFirst_run_back.Size = New System.Drawing.Size(110, 30)
        Me.btnFirst_run_back.TabIndex = 18
        Me.btnFirst_run_back.Text = "&Back"
        Me.btnFirst_run_back.UseVisualStyleBackColor = True
        '
        'btnFirst_run_next
        '
        Me.btnFirst_run_next.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirst_run_next.Location = New System.Drawing.Point(451, 51)
        Me.btnFirst_run_next.Name = "btnFirst_run_next"
        Me.btnFirst_run_next.Size = New System.Drawing.Size(110, 30)
        Me.btnFirst_run_next.TabIndex = 16
        Me.btnFirst_run_next.Text = "&Next"
        Me.btnFirst_run_next.UseVisualStyleBackColor = True
        '
        'frmMain_splitcontainer
        '
        Me.frmMain_splitcontainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.frmMain_splitcontainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmMain_splitcontainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.frmMain_splitcontainer.Location = New System.Drawing.Point(0, 24)
        Me.frmMain_splitcontainer.Name = "frmMain_splitcontainer"
        Me.frmMain_splitcontainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'frmMain_splitcontainer.Panel1
        '
        Me.frmMain_splitcontainer.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.frmMain_splitcontainer.Panel1.CausesValidation = False
        Me.frmMain_splitcontainer.Panel1.Controls.Add(Me.top_split_container)
        Me.frmMain_splitcontainer.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'frmMain_splitcontainer.Panel2
        '
        Me.frmMain_splitcontainer.Panel2.Controls.Add(Me.tabControl_main)
        Me.frmMain_splitcontainer.Size = New System.Drawing.Size(1194, 588)
        Me.frmMain_splitcontainer.SplitterDistance = 143
        Me.frmMain_splitcontainer.SplitterWidth = 6
        Me.frmMain_splitcontainer.TabIndex = 17
        '
        'tmrRotate
        '
        Me.tmrRotate.Interval = 50
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1194, 634)
        Me.Controls.Add(Me.frmMain_splitcontainer)
        Me.Controls.Add(Me.MainMenu1)
        Me.Controls.Add(Me.staStatusStrip1)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(145, 28)
        Me.MinimumSize = New System.Drawing.Size(880, 544)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Template"
        Me.staStatusStrip1.ResumeLayout(False)
        Me.staStatusStrip1.PerformLayout()
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.tabControl_main.ResumeLayout(False)
        Me.tabHome.ResumeLayout(False)
        Me.tabHome.PerformLayout()
        CType(Me.picHome_LIS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAbout.ResumeLayout(False)
        Me.tabAbout.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanelAbout.ResumeLayout(False)
        Me.TableLayoutPanelAbout.PerformLayout()
        Me.tabDiagnostic.ResumeLayout(False)
        Me.tabDiagnostic.PerformLayout()
        Me.grpDiagnostic.ResumeLayout(False)
        Me.grpDiagnostic.PerformLayout()
        Me.tabPassword.ResumeLayout(False)
        Me.tabPassword.PerformLayout()
        Me.tabMemory_query.ResumeLayout(False)
        Me.tabMemory_query.PerformLayout()
        Me.tabSettings.ResumeLayout(False)
        Me.tabSettings.PerformLayout()
        Me.grpSettings_registration_status.ResumeLayout(False)
        Me.grpSettings_theme.ResumeLayout(False)
        Me.grpSettings_theme.PerformLayout()
        Me.grpSettings_country.ResumeLayout(False)
        Me.grpSettings_country.PerformLayout()
        Me.grpSettings_speech_level.ResumeLayout(False)
        Me.grpSettings_speech_level.PerformLayout()
        Me.grpSettings_start_home.ResumeLayout(False)
        Me.grpSettings_start_home.PerformLayout()
        Me.grpSettings_error_reporting.ResumeLayout(False)
        Me.grpSettings_error_reporting.PerformLayout()
        Me.tabSystem_information.ResumeLayout(False)
        Me.grpSystem_information.ResumeLayout(False)
        Me.tabSystem_information_split_container.Panel1.ResumeLayout(False)
        Me.tabSystem_information_split_container.Panel1.PerformLayout()
        Me.tabSystem_information_split_container.Panel2.ResumeLayout(False)
        CType(Me.tabSystem_information_split_container, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSystem_information_split_container.ResumeLayout(False)
        Me.tabMusic.ResumeLayout(False)
        Me.tabMusic.PerformLayout()
        CType(Me.dgvMusic_details, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvMusic_naming, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPlay.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.grpCon_help.ResumeLayout(False)
        Me.grpCon_help.PerformLayout()
        Me.top_split_container.Panel1.ResumeLayout(False)
        Me.top_split_container.Panel2.ResumeLayout(False)
        CType(Me.top_split_container, System.ComponentModel.ISupportInitialize).EndInit()
        Me.top_split_container.ResumeLayout(False)
        Me.tabControl_top.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.Top_dialogue_groupbox.ResumeLayout(False)
        Me.Top_dialogue_groupbox.PerformLayout()
        CType(Me.Top_dialogue_PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFirst_run_wizard.ResumeLayout(False)
        Me.grpFRW.ResumeLayout(False)
        Me.grpFRW.PerformLayout()
        Me.frmMain_splitcontainer.Panel1.ResumeLayout(False)
        Me.frmMain_splitcontainer.Panel2.ResumeLayout(False)
        CType(Me.frmMain_splitcontainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmMain_splitcontainer.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
End Class
