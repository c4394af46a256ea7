Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtReportPath As System.Windows.Forms.TextBox
    Friend WithEvents bntBrwoseReport As System.Windows.Forms.Button
    Friend WithEvents TabData As System.Windows.Forms.TabPage
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtConfigPath As System.Windows.Forms.TextBox
    Friend WithEvents bntViewConfig As System.Windows.Forms.Button
    Friend WithEvents TabConfig As System.Windows.Forms.TabControl
    Friend WithEvents TabConnection As System.Windows.Forms.TabPage
    Friend WithEvents PanelConnection As PureComponents.NicePanel.NicePanel
    Friend WithEvents bntNewConnection As System.Windows.Forms.Button
    Friend WithEvents btnConnTest As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtConnStr As System.Windows.Forms.TextBox
    Friend WithEvents txtConnName As System.Windows.Forms.TextBox
    Friend WithEvents bntSaveConn As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TabReport As System.Windows.Forms.TabPage
    Friend WithEvents PanelReport As PureComponents.NicePanel.NicePanel
    Friend WithEvents bntNewReport As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtReportSubject As System.Windows.Forms.TextBox
    Friend WithEvents txtReportEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents lblEmails As System.Windows.Forms.Label
    Friend WithEvents btnSaveReport As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents bntSchedule As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabSQL As System.Windows.Forms.TabPage
    Friend WithEvents PanelSQL As PureComponents.NicePanel.NicePanel
    Friend WithEvents btnNewSQL As System.Windows.Forms.Button
    Friend WithEvents cboSQLConnection As System.Windows.Forms.ComboBox
    Friend WithEvents cboSQLReport As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnSQLTest As System.Windows.Forms.Button
    Friend WithEvents bntSaveSQL As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSQLsql As System.Windows.Forms.TextBox
    Friend WithEvents txtSQLName As System.Windows.Forms.TextBox
    Friend WithEvents bntDeleteConn As System.Windows.Forms.Button
    Friend WithEvents bntDeleteSQL As System.Windows.Forms.Button
    Friend WithEvents bntDeleteReport As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents bntSaveCancelOption As System.Windows.Forms.Button
    Friend WithEvents txtMailUser As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents bntBrowseReport As System.Windows.Forms.Button
    Friend WithEvents bntBrowseConfig As System.Windows.Forms.Button
    Friend WithEvents bntBrowseLog As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkConnEncrypted As System.Windows.Forms.CheckBox

    'Creates every control of the form, then names, places and adds each where it belongs.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusbar = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.PanelLeft = New PureComponents.NicePanel.NicePanel()
        Me.btnReports = New System.Windows.Forms.Button()
        Me.btnOption = New System.Windows.Forms.Button()
        Me.bntHelp = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.btnConnHelp = New System.Windows.Forms.Button()
        Me.Tab = New System.Windows.Forms.TabControl()
        Me.TabReportConfig = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.bntRun = New System.Windows.Forms.Button()
        Me.btnSort = New System.Windows.Forms.Button()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.TabConfig = New System.Windows.Forms.TabControl()
        Me.TabConnection = New System.Windows.Forms.TabPage()
        Me.PanelConnection = New PureComponents.NicePanel.NicePanel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtConnName = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cboConnDriver = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtConnStr = New System.Windows.Forms.TextBox()
        Me.chkConnEncrypted = New System.Windows.Forms.CheckBox()
        Me.bntNewConnection = New System.Windows.Forms.Button()
        Me.bntSaveConn = New System.Windows.Forms.Button()
        Me.btnConnTest = New System.Windows.Forms.Button()
        Me.bntDeleteConn = New System.Windows.Forms.Button()
        Me.TabReport = New System.Windows.Forms.TabPage()
        Me.PanelReport = New PureComponents.NicePanel.NicePanel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.lblEmails = New System.Windows.Forms.Label()
        Me.txtReportEmail = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtReportSubject = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cboReportFormat = New System.Windows.Forms.ComboBox()
        Me.chkReportNameAppendDate = New System.Windows.Forms.CheckBox()
        Me.chkReportSubjectAppendDate = New System.Windows.Forms.CheckBox()
        Me.chkReportActive = New System.Windows.Forms.CheckBox()
        Me.bntNewReport = New System.Windows.Forms.Button()
        Me.btnSaveReport = New System.Windows.Forms.Button()
        Me.btnReportTest = New System.Windows.Forms.Button()
        Me.bntDeleteReport = New System.Windows.Forms.Button()
        Me.bntSchedule = New System.Windows.Forms.Button()
        Me.TabSQL = New System.Windows.Forms.TabPage()
        Me.PanelSQL = New PureComponents.NicePanel.NicePanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSQLName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboSQLConnection = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboSQLReport = New System.Windows.Forms.ComboBox()
        Me.chkSQLActive = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtSQLsql = New System.Windows.Forms.TextBox()
        Me.btnNewSQL = New System.Windows.Forms.Button()
        Me.bntSaveSQL = New System.Windows.Forms.Button()
        Me.btnSQLTest = New System.Windows.Forms.Button()
        Me.bntDeleteSQL = New System.Windows.Forms.Button()
        Me.TabData = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.TabOption = New System.Windows.Forms.TabPage()
        Me.NicePanel1 = New PureComponents.NicePanel.NicePanel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtLogPath = New System.Windows.Forms.TextBox()
        Me.bntBrowseLog = New System.Windows.Forms.Button()
        Me.bntViewLog = New System.Windows.Forms.Button()
        Me.bntClearLog = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtReportPath = New System.Windows.Forms.TextBox()
        Me.bntBrowseReport = New System.Windows.Forms.Button()
        Me.bntBrwoseReport = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtConfigPath = New System.Windows.Forms.TextBox()
        Me.bntBrowseConfig = New System.Windows.Forms.Button()
        Me.bntViewConfig = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RbMailSettingExchange = New System.Windows.Forms.RadioButton()
        Me.RbMailSettingSMTP = New System.Windows.Forms.RadioButton()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtMailServer = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtMailUser = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtMailPassword = New System.Windows.Forms.TextBox()
        Me.GroupSMTP = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtSMTPFrom = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtSMTPPort = New System.Windows.Forms.TextBox()
        Me.BtnTestEmail = New System.Windows.Forms.Button()
        Me.bntSaveOption = New System.Windows.Forms.Button()
        Me.bntSaveCancelOption = New System.Windows.Forms.Button()
        Me.TabHelp = New System.Windows.Forms.TabPage()
        Me.txtRegister = New System.Windows.Forms.TextBox()
        Me.lblRegister = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelRegister = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtRegisterEmail = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtRegisterCode = New System.Windows.Forms.TextBox()
        Me.bntRegister = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Form, status bar and the two halves: navigation buttons on the left, the tabs on the right
        '
        Me.Name = "Main"
        Me.Text = "Report Genie"
        Me.statusbar.Name = "statusbar"
        Me.statusbar.Text = "Ready"
        Me.StatusStrip1.Items.Add(Me.statusbar)
        place(Me, Me.SplitContainer1, "SplitContainer1", "", 0, 0, 900, 598)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.SplitterDistance = 130
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me, Me.StatusStrip1, "StatusStrip1", "", 0, 598, 900, 22)
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        place(Me.SplitContainer1.Panel1, Me.PanelLeft, "PanelLeft", "", 0, 0, 130, 598)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.PanelLeft, Me.btnReports, "btnReports", "Reports", 10, 10, 110, 30)
        place(Me.PanelLeft, Me.btnOption, "btnOption", "Options", 10, 45, 110, 30)
        place(Me.PanelLeft, Me.bntHelp, "bntHelp", "Help", 10, 80, 110, 30)
        place(Me.PanelLeft, Me.btnConnHelp, "btnConnHelp", "Connection Help", 10, 115, 110, 30)
        place(Me.PanelLeft, Me.btnAbout, "btnAbout", "About", 10, 150, 110, 30)
        place(Me.SplitContainer1.Panel2, Me.Tab, "Tab", "", 0, 0, 766, 598)
        Me.Tab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tab.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.TabReportConfig, Me.TabData, Me.TabOption, Me.TabHelp})
        Me.TabReportConfig.Name = "TabReportConfig"
        Me.TabReportConfig.Text = "Reports"
        Me.TabData.Name = "TabData"
        Me.TabData.Text = "Data"
        Me.TabOption.Name = "TabOption"
        Me.TabOption.Text = "Options"
        Me.TabHelp.Name = "TabHelp"
        Me.TabHelp.Text = "Help"
        '
        'Reports: the tree with its buttons, and the connection, report and SQL tabs
        '
        place(Me.TabReportConfig, Me.SplitContainer2, "SplitContainer2", "", 0, 0, 758, 570)
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer2.SplitterDistance = 240
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.SplitContainer2.Panel1, Me.TreeView1, "TreeView1", "", 0, 0, 240, 530)
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.HideSelection = False
        place(Me.SplitContainer2.Panel1, Me.Panel1, "Panel1", "", 0, 530, 240, 40)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        place(Me.Panel1, Me.bntRun, "bntRun", "Run", 5, 6, 70, 28)
        Me.bntRun.Enabled = False
        place(Me.Panel1, Me.btnSort, "btnSort", "Sort", 80, 6, 70, 28)
        place(Me.Panel1, Me.btnReload, "btnReload", "Reload", 155, 6, 70, 28)
        place(Me.SplitContainer2.Panel2, Me.TabConfig, "TabConfig", "", 0, 0, 514, 570)
        Me.TabConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabConfig.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.TabConnection, Me.TabReport, Me.TabSQL})
        Me.TabConnection.Name = "TabConnection"
        Me.TabConnection.Text = "Connection"
        Me.TabReport.Name = "TabReport"
        Me.TabReport.Text = "Report"
        Me.TabSQL.Name = "TabSQL"
        Me.TabSQL.Text = "SQL"
        place(Me.TabConnection, Me.PanelConnection, "PanelConnection", "", 0, 0, 506, 544)
        Me.PanelConnection.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.PanelConnection, Me.Label8, "Label8", "Name:", 10, 15, 110, 20)
        place(Me.PanelConnection, Me.txtConnName, "txtConnName", "", 125, 12, 300, 22)
        place(Me.PanelConnection, Me.Label17, "Label17", "Driver:", 10, 45, 110, 20)
        place(Me.PanelConnection, Me.cboConnDriver, "cboConnDriver", "", 125, 42, 150, 22)
        Me.cboConnDriver.Items.AddRange(New Object() {"OLE DB", "ODBC"})
        place(Me.PanelConnection, Me.Label7, "Label7", "Connection String:", 10, 75, 110, 20)
        place(Me.PanelConnection, Me.txtConnStr, "txtConnStr", "", 125, 72, 370, 22)
        place(Me.PanelConnection, Me.chkConnEncrypted, "chkConnEncrypted", "Encrypted", 125, 100, 150, 22)
        place(Me.PanelConnection, Me.bntNewConnection, "bntNewConnection", "New", 10, 140, 80, 28)
        place(Me.PanelConnection, Me.bntSaveConn, "bntSaveConn", "Save", 95, 140, 80, 28)
        place(Me.PanelConnection, Me.btnConnTest, "btnConnTest", "Test", 180, 140, 80, 28)
        place(Me.PanelConnection, Me.bntDeleteConn, "bntDeleteConn", "Delete", 265, 140, 80, 28)
        place(Me.TabReport, Me.PanelReport, "PanelReport", "", 0, 0, 506, 544)
        Me.PanelReport.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.PanelReport, Me.Label6, "Label6", "Name:", 10, 15, 110, 20)
        place(Me.PanelReport, Me.txtReportName, "txtReportName", "", 125, 12, 300, 22)
        place(Me.PanelReport, Me.lblEmails, "lblEmails", "E-mails:", 10, 45, 110, 20)
        place(Me.PanelReport, Me.txtReportEmail, "txtReportEmail", "", 125, 42, 370, 22)
        place(Me.PanelReport, Me.Label5, "Label5", "Separate the addresses with "";""", 125, 66, 370, 18)
        place(Me.PanelReport, Me.Label12, "Label12", "Subject:", 10, 90, 110, 20)
        place(Me.PanelReport, Me.txtReportSubject, "txtReportSubject", "", 125, 87, 370, 22)
        place(Me.PanelReport, Me.Label20, "Label20", "Format:", 10, 120, 110, 20)
        place(Me.PanelReport, Me.cboReportFormat, "cboReportFormat", "", 125, 117, 250, 22)
        Me.cboReportFormat.Items.AddRange(New Object() {"EXCEL", "XML Spreadsheet", "TEXT (tab delimited)", "TEXT (semicolon delimited)", "INLINE TEXT (tab delimited)", "INLINE TEXT (semicolon delimited)", "HTML Attachment", "INLINE HTML (SMTP Only)"})
        place(Me.PanelReport, Me.chkReportNameAppendDate, "chkReportNameAppendDate", "Append the date to the file name", 125, 147, 300, 22)
        place(Me.PanelReport, Me.chkReportSubjectAppendDate, "chkReportSubjectAppendDate", "Append the date to the subject", 125, 172, 300, 22)
        place(Me.PanelReport, Me.chkReportActive, "chkReportActive", "Active", 125, 197, 300, 22)
        place(Me.PanelReport, Me.bntNewReport, "bntNewReport", "New", 10, 235, 80, 28)
        place(Me.PanelReport, Me.btnSaveReport, "btnSaveReport", "Save", 95, 235, 80, 28)
        place(Me.PanelReport, Me.btnReportTest, "btnReportTest", "Test", 180, 235, 80, 28)
        place(Me.PanelReport, Me.bntDeleteReport, "bntDeleteReport", "Delete", 265, 235, 80, 28)
        place(Me.PanelReport, Me.bntSchedule, "bntSchedule", "Schedule", 350, 235, 80, 28)
        place(Me.TabSQL, Me.PanelSQL, "PanelSQL", "", 0, 0, 506, 544)
        Me.PanelSQL.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.PanelSQL, Me.Label1, "Label1", "Name:", 10, 15, 110, 20)
        place(Me.PanelSQL, Me.txtSQLName, "txtSQLName", "", 125, 12, 300, 22)
        place(Me.PanelSQL, Me.Label2, "Label2", "Connection:", 10, 45, 110, 20)
        place(Me.PanelSQL, Me.cboSQLConnection, "cboSQLConnection", "", 125, 42, 250, 22)
        place(Me.PanelSQL, Me.Label3, "Label3", "Report:", 10, 75, 110, 20)
        place(Me.PanelSQL, Me.cboSQLReport, "cboSQLReport", "", 125, 72, 250, 22)
        place(Me.PanelSQL, Me.chkSQLActive, "chkSQLActive", "Active", 125, 100, 150, 22)
        place(Me.PanelSQL, Me.Label13, "Label13", "SQL:", 10, 130, 110, 20)
        place(Me.PanelSQL, Me.txtSQLsql, "txtSQLsql", "", 125, 127, 370, 120)
        Me.txtSQLsql.Multiline = True
        Me.txtSQLsql.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        place(Me.PanelSQL, Me.btnNewSQL, "btnNewSQL", "New", 10, 260, 80, 28)
        place(Me.PanelSQL, Me.bntSaveSQL, "bntSaveSQL", "Save", 95, 260, 80, 28)
        place(Me.PanelSQL, Me.btnSQLTest, "btnSQLTest", "Test", 180, 260, 80, 28)
        place(Me.PanelSQL, Me.bntDeleteSQL, "bntDeleteSQL", "Delete", 265, 260, 80, 28)
        '
        'Data: the grid of the last result, and its export
        '
        place(Me.TabData, Me.DataGridView1, "DataGridView1", "", 0, 0, 758, 540)
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.TabData, Me.btnExport, "btnExport", "Export", 0, 540, 758, 30)
        Me.btnExport.Dock = System.Windows.Forms.DockStyle.Bottom
        '
        'Options: the three paths and the mail settings
        '
        place(Me.TabOption, Me.NicePanel1, "NicePanel1", "", 0, 0, 758, 570)
        Me.NicePanel1.Dock = System.Windows.Forms.DockStyle.Fill
        place(Me.NicePanel1, Me.Label9, "Label9", "Log file:", 10, 15, 110, 20)
        place(Me.NicePanel1, Me.txtLogPath, "txtLogPath", "", 125, 12, 380, 22)
        place(Me.NicePanel1, Me.bntBrowseLog, "bntBrowseLog", "...", 510, 11, 30, 24)
        place(Me.NicePanel1, Me.bntViewLog, "bntViewLog", "View log", 545, 11, 90, 24)
        place(Me.NicePanel1, Me.bntClearLog, "bntClearLog", "Clear log", 640, 11, 90, 24)
        place(Me.NicePanel1, Me.Label10, "Label10", "Report folder:", 10, 45, 110, 20)
        place(Me.NicePanel1, Me.txtReportPath, "txtReportPath", "", 125, 42, 380, 22)
        place(Me.NicePanel1, Me.bntBrowseReport, "bntBrowseReport", "...", 510, 41, 30, 24)
        place(Me.NicePanel1, Me.bntBrwoseReport, "bntBrwoseReport", "Open folder", 545, 41, 90, 24)
        place(Me.NicePanel1, Me.Label11, "Label11", "Config file:", 10, 75, 110, 20)
        place(Me.NicePanel1, Me.txtConfigPath, "txtConfigPath", "", 125, 72, 380, 22)
        place(Me.NicePanel1, Me.bntBrowseConfig, "bntBrowseConfig", "...", 510, 71, 30, 24)
        place(Me.NicePanel1, Me.bntViewConfig, "bntViewConfig", "View config", 545, 71, 90, 24)
        place(Me.NicePanel1, Me.GroupBox1, "GroupBox1", "Mail", 10, 110, 640, 190)
        place(Me.GroupBox1, Me.RbMailSettingExchange, "RbMailSettingExchange", "Exchange", 15, 22, 100, 22)
        place(Me.GroupBox1, Me.RbMailSettingSMTP, "RbMailSettingSMTP", "SMTP", 125, 22, 100, 22)
        place(Me.GroupBox1, Me.Label16, "Label16", "Mail server:", 15, 55, 95, 20)
        place(Me.GroupBox1, Me.txtMailServer, "txtMailServer", "", 115, 52, 200, 22)
        place(Me.GroupBox1, Me.Label14, "Label14", "User:", 15, 85, 95, 20)
        place(Me.GroupBox1, Me.txtMailUser, "txtMailUser", "", 115, 82, 200, 22)
        place(Me.GroupBox1, Me.Label15, "Label15", "Password:", 15, 115, 95, 20)
        place(Me.GroupBox1, Me.txtMailPassword, "txtMailPassword", "", 115, 112, 200, 22)
        Me.txtMailPassword.PasswordChar = "*"c
        place(Me.GroupBox1, Me.GroupSMTP, "GroupSMTP", "SMTP", 330, 45, 290, 95)
        place(Me.GroupSMTP, Me.Label21, "Label21", "From:", 10, 25, 55, 20)
        place(Me.GroupSMTP, Me.txtSMTPFrom, "txtSMTPFrom", "", 70, 22, 200, 22)
        place(Me.GroupSMTP, Me.Label22, "Label22", "Port:", 10, 55, 55, 20)
        place(Me.GroupSMTP, Me.txtSMTPPort, "txtSMTPPort", "", 70, 52, 80, 22)
        place(Me.GroupBox1, Me.BtnTestEmail, "BtnTestEmail", "Test e-mail", 15, 150, 100, 28)
        place(Me.NicePanel1, Me.bntSaveOption, "bntSaveOption", "Save", 10, 315, 80, 28)
        place(Me.NicePanel1, Me.bntSaveCancelOption, "bntSaveCancelOption", "Cancel", 95, 315, 80, 28)
        '
        'Help: the program's text, and registration
        '
        place(Me.TabHelp, Me.txtRegister, "txtRegister", "", 10, 10, 640, 250)
        Me.txtRegister.Multiline = True
        Me.txtRegister.ReadOnly = True
        Me.txtRegister.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        place(Me.TabHelp, Me.lblRegister, "lblRegister", "", 10, 270, 640, 20)
        place(Me.TabHelp, Me.LinkLabel1, "LinkLabel1", "Online documentation", 10, 295, 300, 20)
        place(Me.TabHelp, Me.Label4, "Label4", "Registration", 10, 325, 300, 20)
        place(Me.TabHelp, Me.PanelRegister, "PanelRegister", "", 10, 350, 640, 70)
        place(Me.PanelRegister, Me.Label18, "Label18", "E-mail:", 5, 8, 80, 20)
        place(Me.PanelRegister, Me.txtRegisterEmail, "txtRegisterEmail", "", 90, 5, 250, 22)
        place(Me.PanelRegister, Me.Label19, "Label19", "Code:", 5, 38, 80, 20)
        place(Me.PanelRegister, Me.txtRegisterCode, "txtRegisterCode", "", 90, 35, 250, 22)
        place(Me.PanelRegister, Me.bntRegister, "bntRegister", "Register", 350, 33, 90, 26)
        Me.ClientSize = New System.Drawing.Size(900, 620)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    'Names a control, gives it its text, place and size, and adds it to its parent.
    Private Sub place(ByVal parent As System.Windows.Forms.Control, ByVal control As System.Windows.Forms.Control, ByVal name As String, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        control.Name = name
        control.Text = text
        control.SetBounds(x, y, width, height)
        parent.Controls.Add(control)
    End Sub
End Class
