Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports ReportGenie.Module1

Partial Public Class Main
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer

#End Region

  Public Sub New()

    Dim appFile As String
    For Each appFile In Environment.GetCommandLineArgs()

      ' Only the text before the first "=" is matched, ignoring case. An argument with no "=" is
      ' compared whole, so the executable path never matches.
      Select Case appFile.Split("="c)(0).ToLower
                Case "/u" 'upgrading via setup manager
                    ' An argument of just "/u" has no second part, so this index throws.
                    Dim downloadFilePath As String = appFile.Split("="c)(1)
                    Dim windowsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
                    ' msiexec is taken from the Windows system folder, and "/i" installs the
                    ' downloaded package, whose path is quoted so that one with spaces stays whole.
                    Dim procStartInfo As New ProcessStartInfo(windowsFolder & "\msiexec.exe", "/i """ & downloadFilePath & """")
                    ' Process.Start returns without waiting, so the installer keeps running while
                    ' this program quits.
                    Process.Start(procStartInfo)
                    Me.Close()
                    ' End stops the process at once. Without it the constructor would go on to
                    ' load the config and show the form.
                    System.Windows.Forms.Application.[Exit]()
                    End
            End Select
    Next

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    'Each time a record is saved, these options should be reset 
    resetOptions()

    ' This must follow InitializeComponent, because TreeView1 is created there.
    Call LoadConfig(TreeView1, My.Settings.configPath)
    reloadCbo()

    'Initialize TabIndex
    Dim obj As New TabOrderManager(Me)


    ' The tab order is set last, so it covers every control created above.
    obj.SetTabOrder(TabOrderManager.TabScheme.AcrossFirst)
    ' The form shows itself as soon as it is constructed.
    Me.Show()

  End Sub

End Class
