' Declares the fields of the application's main Windows Forms window, a class that inherits Form.
' Some fields hold state: a tree node, two change flags, ODBC and OLE DB connection objects, and
' tray-icon and window-state values. The rest are controls for tabs covering report configuration,
' options and help. WithEvents on these fields lets methods attach to their events through Handles
' clauses. The imports bring in ODBC, OLE DB, Outlook interop, cryptography, System.Net.Mail and
' MIME types.
Imports PureComponents.NicePanel
Imports System.Data.Odbc
Imports OCOM = Microsoft.Office.Interop.Outlook
Imports System.DateTime
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Net.Mime
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Class-level Dim fields are Private and start as Nothing, so code that reads this node must
    ''' handle Nothing until it is assigned.
    ''' </summary>
    Dim currentNode As TreeNode
    ''' <summary>
    ''' Both change flags start as False when the form is constructed.
    ''' </summary>
    Dim reportChange As Boolean
    Dim sqlChange As Boolean
    ''' <summary>
    ''' Declaring a connection field does not create or open a connection, so each field stays
    ''' Nothing until code assigns one.
    ''' </summary>
    Dim OdbcConn As OdbcConnection
    Dim OledbConn As OleDbConnection
#Region "Main for Report Schedular"
    ''' <summary>
    ''' WithEvents on these fields means that assigning a new object moves the Handles-bound event
    ''' handlers to that object.
    ''' </summary>
    Private WithEvents oSysMenu As SubclassedSystemMenu
    Private WithEvents oTrayIcon As NotifyIcon
    Friend WithEvents mnuPopup As ContextMenu
    Friend WithEvents mnuItemOpen As MenuItem
    Friend WithEvents mnuItemClose As MenuItem
    ''' <summary>
    ''' The field shares its name with its enum type and starts at FormWindowState.Normal, the zero
    ''' value.
    ''' </summary>
    Private FormWindowState As FormWindowState
    ''' <summary>
    ''' Starts as False until code stores a value in it.
    ''' </summary>
    Dim FormShowInTaskBarState As Boolean

#End Region
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelLeft As PureComponents.NicePanel.NicePanel
    Friend WithEvents bntHelp As System.Windows.Forms.Button
    Friend WithEvents btnReports As System.Windows.Forms.Button
    Friend WithEvents btnOption As System.Windows.Forms.Button
    Friend WithEvents statusbar As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Tab As System.Windows.Forms.TabControl
    Friend WithEvents TabReportConfig As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents bntRun As System.Windows.Forms.Button
    Friend WithEvents btnSort As System.Windows.Forms.Button
    Friend WithEvents btnReload As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabOption As System.Windows.Forms.TabPage
    Friend WithEvents NicePanel1 As PureComponents.NicePanel.NicePanel
    Friend WithEvents bntViewLog As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtLogPath As System.Windows.Forms.TextBox
    Friend WithEvents chkReportSubjectAppendDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkReportNameAppendDate As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabHelp As System.Windows.Forms.TabPage
    Friend WithEvents PanelRegister As System.Windows.Forms.Panel
    Friend WithEvents txtRegisterCode As System.Windows.Forms.TextBox
    Friend WithEvents txtRegisterEmail As System.Windows.Forms.TextBox
    Friend WithEvents bntRegister As System.Windows.Forms.Button
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents txtRegister As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblRegister As System.Windows.Forms.Label
    Friend WithEvents bntSaveOption As System.Windows.Forms.Button
    Friend WithEvents chkReportActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkSQLActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtMailServer As System.Windows.Forms.TextBox
    Friend WithEvents RbMailSettingSMTP As System.Windows.Forms.RadioButton
    Friend WithEvents RbMailSettingExchange As System.Windows.Forms.RadioButton
    Friend WithEvents btnReportTest As System.Windows.Forms.Button
    Friend WithEvents bntClearLog As System.Windows.Forms.Button
    Friend WithEvents BtnTestEmail As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents btnConnHelp As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents cboReportFormat As System.Windows.Forms.ComboBox
    Friend WithEvents txtSMTPPort As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPFrom As System.Windows.Forms.TextBox
    Friend WithEvents GroupSMTP As System.Windows.Forms.GroupBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    ''' <summary>
    ''' Every field from StatusStrip1 to here is Friend, so other code in the same assembly can
    ''' reach these controls directly.
    ''' </summary>
    Friend WithEvents cboConnDriver As System.Windows.Forms.ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
