' Sends a finished report file by email through SMTP, MAPI or Outlook, picked by the Mail_Setting
' value. It also runs a report named on the command line when the form activates, and shuts down
' the trial version once it has expired. It drives the configuration tree: a node click fills the
' connection, report or SQL editor from the shared reports and connections dictionaries, and
' remembers the node in currentNode. The Run button then passes that node to runReport or runSQL.
' Node names carry a prefix ("report ", "connection ", "sql "), and the click handler parses the
' keys from them with Mid and InStr.
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports excel = Microsoft.Office.Interop.Excel
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO
Imports System.Reflection.Assembly
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when the report entry is empty, when its email list is shorter than three
    ''' characters, when the result file is missing, when the SMTP server name is invalid, or when
    ''' any exception is caught. Each completed transport branch returns True.
    ''' </summary>
    Private Function sendEmail(ByRef file As String, ByVal report_name As String, ByRef report_result As Boolean, ByVal report_format As String) As Boolean

        sendEmail = False
        Dim strException As String
        Dim report As reportType = reports.Item(report_name)
        Dim sql As sqlType
        Dim arrRecipients() As String


        Try

        ' A looked-up entry whose ID is Nothing counts as no such report, so the function exits
        ' returning False.
        If report.ID Is Nothing Then Exit Function

        
        ' An email list shorter than three characters, including an empty one, is treated as
        ' having no recipients.
        If report.emails.Length < 3 Then Exit Function

        If InStr(report.emails, ";") > 0 Then
            arrRecipients = Split(report.emails, ";")
        Else
            arrRecipients = Split(report.emails, ",")
        End If


        ' Every transport needs the file for an attachment or an inline body, so a missing file is
        ' logged and the send is abandoned.
        If Not System.IO.File.Exists(file) Then
            logReport("Email Failure: Result file has not been created." & file, report.name)
            sendEmail = False
            Exit Function
        End If
        ' Lets the form repaint before a send that may block.
        Application.DoEvents()

        Select Case My.Settings.Mail_Setting
            Case "smtp"

                If Trim(My.Settings.Mail_Server).Length < 3 Then
                    logReport("Invalid SMTP server: " & My.Settings.Mail_Server, report.name)
                    statusbar.Text = "Invalid SMTP server: " & My.Settings.Mail_Server
                    Exit Function
                End If
                Dim objMsg As New System.Net.Mail.MailMessage
                Dim objSmtp = New System.Net.Mail.SmtpClient(My.Settings.Mail_Server)


                StatusStrip1.Text = "send email for report " & report.name

                objMsg.From = New System.Net.Mail.MailAddress(My.Settings.Mail_SMTP_From)

                ' CInt throws on a non-numeric port setting; the outer Catch logs it as an email
                ' failure.
                objSmtp.Port = CInt(My.Settings.Mail_SMTP_Port)

                ' appendSubject holds a date format string; when it is set, the current time
                ' formatted with it is added to the end of the subject.
                If report.appendSubject = "" Then
                    objMsg.Subject = report.subject
                Else
                    objMsg.Subject = report.subject & Format(Now(), report.appendSubject)
                End If

                If report_result Then
                    objMsg.Body = report.name & "   " & Format(Now(), "dd-MM-yyyy")
                Else
                    objMsg.Body = "Database error, unable to access data"
                End If

                ' Each SQL result of the report is added on its own line under the header line.
                For Each sql In report.sqls.Values
                    objMsg.Body += vbNewLine & sql.result
                Next

                ' The attachment formats keep the body built above. The inline formats replace the
                ' whole body, SQL result lines included, with the file's contents. Any other
                ' format is sent with no file.
                If report_format = "EXCEL" Or report_format = "XML Spreadsheet" Or report_format = "TEXT (tab delimited)" Or report_format = "TEXT (semicolon delimited)" Or report_format = "HTML Attachment" Then
                    objMsg.Attachments.Add(New System.Net.Mail.Attachment(Trim(file)))
                ElseIf report_format = "INLINE TEXT (tab delimited)" Or report_format = "INLINE TEXT (semicolon delimited)" Then
                    objMsg.Body = GetFileContents(Trim(file))
                ElseIf report_format = "INLINE HTML (SMTP Only)" Then
                    objMsg.IsBodyHtml = True
                    objMsg.Body = GetFileContents(Trim(file))
                End If



                Dim f As Integer
                For f = 0 To UBound(arrRecipients)
                    ' Entries of three characters or fewer after trimming are skipped, which also
                    ' drops the empty entry left by a trailing separator.
                    If Trim(arrRecipients(f)).Length > 3 Then objMsg.To.Add(New System.Net.Mail.MailAddress(arrRecipients(f)))
                Next

                ' Explicit credentials are used only when both user and password are non-blank;
                ' otherwise the client falls back to the default credentials of the running
                ' account.
                If Trim(My.Settings.Mail_User) <> "" AndAlso Trim(My.Settings.Mail_Password) <> "" Then
                    objSmtp.UseDefaultCredentials = False
                    objSmtp.Credentials = New System.Net.NetworkCredential(My.Settings.Mail_User, My.Settings.Mail_Password)

                Else
                    objSmtp.UseDefaultCredentials = True
                End If

                ' The Finally block disposes the message and client even when Send throws, and the
                ' exception then reaches the outer Catch.
                Try
                    objSmtp.Send(objMsg)
                Finally
                    ' Releases the attached report file (Mono's MailMessage.Dispose leaves its
                    ' attachments open).
                    objMsg.Attachments.Dispose()
                    objMsg.Dispose()
                    objSmtp.Dispose()
                End Try

            Case "exchange"
                Dim objSession As MSMAPI.MAPISession = New MSMAPI.MAPISession
                Dim objMessages As MSMAPI.MAPIMessages = New MSMAPI.MAPIMessages
                ' With LogonUI off, SignOn shows no logon dialog; it uses the stored credentials
                ' when both are set and signs on without them otherwise.
                objSession.LogonUI = False

                If Trim(My.Settings.Mail_User) <> "" AndAlso Trim(My.Settings.Mail_Password) <> "" Then
                    objSession.UserName = My.Settings.Mail_User
                    objSession.Password = My.Settings.Mail_Password
                    objSession.SignOn()
                Else
                    objSession.SignOn()
                End If

                ' The messages control must be bound to the session id before Compose can start a
                ' new message.
                objMessages.SessionID = objSession.SessionID
                Try
                    objMessages.Compose()

                    StatusStrip1.Text = "send email for report " & report.name

                    If report.appendSubject = "" Then
                        objMessages.MsgSubject = report.subject
                    Else
                        objMessages.MsgSubject = report.subject & Format(Now(), report.appendSubject)
                    End If

                    If report_result Then
                        objMessages.MsgNoteText = report.name & "   " & Format(Now(), "dd-MM-yyyy")
                    Else
                        objMessages.MsgNoteText = "Database error, unable to access data"
                    End If

                    For Each sql In report.sqls.Values
                        objMessages.MsgNoteText += vbNewLine & sql.result
                    Next

                    Dim x As Integer
                    For x = 0 To UBound(arrRecipients)
                        If Trim(arrRecipients(x)).Length > 3 Then
                            ' Setting RecipIndex to the current RecipCount adds a new recipient
                            ' slot each time. ResolveName then looks up the display name just set.
                            objMessages.RecipIndex = objMessages.RecipCount
                            objMessages.RecipType = 1
                            objMessages.RecipDisplayName = arrRecipients(x)
                            objMessages.ResolveName()
                        End If
                    Next

                    ' This transport has no HTML body, so "INLINE HTML (SMTP Only)" is sent as an
                    ' attachment here.
                    If report_format = "EXCEL" Or report_format = "XML Spreadsheet" Or report_format = "TEXT (tab delimited)" Or report_format = "TEXT (semicolon delimited)" Or report_format = "HTML Attachment" Or report_format = "INLINE HTML (SMTP Only)" Then
                        objMessages.AttachmentPathName = Trim(file)
                    ElseIf report_format = "INLINE TEXT (tab delimited)" Or report_format = "INLINE TEXT (semicolon delimited)" Then
                        objMessages.MsgNoteText = GetFileContents(Trim(file))
                    End If

                    objMessages.Send()
                Finally
                    ' Signs off in Finally so the session is closed even when composing or sending
                    ' fails.
                    objSession.SignOff()
                End Try

            Case "outlook"
                Dim objOutlook As New Outlook.Application
                Dim objOutlookMsg As Outlook.MailItem

                ' The created item is treated as a MailItem for the rest of this branch.
                objOutlookMsg = objOutlook.CreateItem(0)

                If report.appendSubject = "" Then
                    objOutlookMsg.Subject = report.subject
                Else
                    objOutlookMsg.Subject = report.subject & Format(Now(), report.appendSubject)
                End If

                If report_result Then
                    objOutlookMsg.Body = report.name & "   " & Format(Now(), "dd-MM-yyyy")
                Else
                    objOutlookMsg.Body = "Database error, unable to access data"
                End If

                For Each sql In report.sqls.Values
                    objOutlookMsg.Body += vbNewLine & sql.result
                Next

                If report_format = "EXCEL" Or report_format = "XML Spreadsheet" Or report_format = "TEXT (tab delimited)" Or report_format = "TEXT (semicolon delimited)" Or report_format = "HTML Attachment" Then
                    ' Unlike the other branches, the path is passed to Attachments.Add without
                    ' trimming.
                    objOutlookMsg.Attachments.Add(file)
                ElseIf report_format = "INLINE TEXT (tab delimited)" Or report_format = "INLINE TEXT (semicolon delimited)" Then
                    objOutlookMsg.Body = GetFileContents(Trim(file))
                ElseIf report_format = "INLINE HTML (SMTP Only)" Then
                    ' The HTML text is assigned first, and then the body format is switched to
                    ' HTML.
                    objOutlookMsg.Body = GetFileContents(Trim(file))
                    objOutlookMsg.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                End If

                Dim i As Integer
                For i = 0 To UBound(arrRecipients)
                    If Trim(arrRecipients(i)).Length > 3 Then
                        ' Outlook takes recipients as one semicolon-separated string, so each
                        ' accepted address is appended followed by a semicolon.
                        objOutlookMsg.To &= arrRecipients(i) & ";"
                    End If
                Next

                objOutlookMsg.Send()

                ' Drops the interop references once the message has been handed to Outlook.
                objOutlook = Nothing
                objOutlookMsg = Nothing

        End Select

            ' Reached after any Case branch finishes without an exception.
            statusbar.Text = "Send email for report " & report.name & " -- Done"
        sendEmail = True


        Catch ex As Exception
            ' Any failure in lookup, building or sending ends here: it is logged under the report
            ' name, shown in the status bar, and the function returns False.
            strException = ex.Message

            logReport("Email Failure: " & strException, report.name)

            statusbar.Text = "Can NOT send email for report " & report.name & " -- " & strException
            sendEmail = False
        End Try

    End Function


    ''' <summary>
    ''' Runs on every activation, not only the first. Exceptions anywhere in it are swallowed.
    ''' </summary>
    Private Sub Main_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        ' "activate" is NOT just the first time when the form lauches, it's everytime when the form get activated.

        Dim report_name As String = ""
        Dim report As reportType

        Try

            Application.DoEvents()
            ' The normal path runs when the copy is registered or not yet expired; the Else branch
            ' handles an unregistered, expired copy.
            If registered Or expired = False Then

                ' Arguments after the executable path are joined with spaces, so an unquoted name
                ' works: arguments Monthly and Sales become " Monthly Sales", which is then
                ' trimmed and compared without regard to case.
                If UBound(Environment.GetCommandLineArgs) > 0 Then
                    If Environment.GetCommandLineArgs(1) <> "" Then

                        'hide the application
                        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
                        Dim i As Integer
                        For i = 1 To UBound(Environment.GetCommandLineArgs)
                            report_name += " " & Environment.GetCommandLineArgs(i)
                        Next

                        Dim v As System.Collections.IEnumerator
                        ' Every report is checked, so each entry whose name matches is run.
                        v = reports.Values.GetEnumerator
                        While v.MoveNext
                            report = v.Current
                            If UCase(Trim(report_name)) = UCase(Trim(report.name)) Then
                                runReport(report.name, True, False)
                                Environment.GetCommandLineArgs(1) = ""
                            End If
                        End While

                        ' The form closes after the scan whether or not a name matched, which sets
                        ' off the FormClosed cleanup.
                        Me.Close()

                        Exit Sub
                    End If

                End If

            Else

                If registered = False And expired Then
                    notifyExpired = True
                    ' Shows the expiry message, moves to the Help tab and removes the
                    ' configuration, data and option tabs. It also disables the Reports and
                    ' Options buttons so no report can be edited or run.
                    Me.txtRegister.Text = "Thanks for using Report Genie. The trial period has ended. To continue your usage, please get a license at http://www.reportvendor.example"

                    Tab.SelectedTab = TabHelp

                    Tab.TabPages.Remove(TabReportConfig)
                    Tab.TabPages.Remove(TabData)
                    Tab.TabPages.Remove(TabOption)
                    Me.btnReports.Enabled = False
                    Me.btnOption.Enabled = False
                End If


            End If

        Catch ex As Exception

        End Try

    End Sub


    Private Sub Main_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Resume Next lets each cleanup step run even when an earlier one fails, for example when
        ' a connection was never opened.
        On Error Resume Next

        ' FileClose with no arguments closes every file opened through the VB file functions
        ' before the configuration is saved.
        FileClose()
        saveConfigFile(My.Settings.configPath)

        OdbcConn.Close()
        OledbConn.Close()

        OdbcConn.Dispose()
        OledbConn.Dispose()

    End Sub


    Private Sub btnReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReports.Click
        Tab.SelectTab(TabReportConfig)
    End Sub


    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick

        ' currentNode is stored here for bntRun_Click to read later.
        currentNode = e.Node
        TreeView1.SelectedNode = e.Node

        ' The combos are refilled on every click so they list connections and reports added since
        ' the last load.
        reloadCbo()


        Try

            ' The root nodes clear the editors to defaults for a new entry and disable Run, since
            ' a root node has nothing to run.
            If e.Node.Name = "configuration" Or e.Node.Name = "connections" Then


                bntRun.Enabled = False

                txtConnName.Text = ""
                txtConnStr.Text = ""
                cboConnDriver.Text = "OLE DB"
                TabConfig.SelectedTab = TabConnection
                Exit Sub

            ElseIf e.Node.Name = "reports" Then

                bntRun.Enabled = False

                TabConfig.SelectedTab = TabReport
                txtReportName.Text = ""
                txtReportEmail.Text = ""
                txtReportSubject.Text = ""
                cboReportFormat.Text = "EXCEL"
                chkReportNameAppendDate.Checked = True
                chkReportSubjectAppendDate.Checked = True
                chkReportActive.Checked = True
                Exit Sub

            ElseIf Mid(e.Node.Name, 1, 7) = "report " Then

                Dim report As reportType
                ' Report nodes are looked up by their displayed Text, not by their Name.
                report = reports.Item(e.Node.Text)

                'display the report configurations
                If report.ID Is Nothing Then Exit Sub

                txtReportName.Text = report.name
                txtReportEmail.Text = report.emails
                txtReportSubject.Text = report.subject
                chkReportActive.Checked = report.active
                cboReportFormat.Text = report.format

                ' Each checkbox shows whether its matching append format string is non-empty.
                chkReportNameAppendDate.Checked = (report.appendFileName <> "")
                chkReportSubjectAppendDate.Checked = (report.appendSubject <> "")

                bntRun.Enabled = True

                TabConfig.SelectedTab = TabReport


            ElseIf Mid(e.Node.Name, 1, 11) = "connection " Then

                Dim connection As connectionType
                ' The connection key is everything after the first comma in the node name, so
                ' "connection 3,Warehouse" gives "Warehouse".
                connection = connections.Item(Mid(e.Node.Name, InStr(e.Node.Name, ",") + 1))

                ' An encrypted connection string is masked, and its checkbox is locked so the flag
                ' cannot be cleared from here.
                If connection.encrypted Then
                    txtConnStr.PasswordChar = "*"
                    chkConnEncrypted.Enabled = False
                Else
                    txtConnStr.PasswordChar = ""
                    chkConnEncrypted.Enabled = True
                End If

                txtConnName.Text = connection.name
                txtConnStr.Text = connection.str
                cboConnDriver.Text = connection.driver
                chkConnEncrypted.Checked = connection.encrypted
                TabConfig.SelectedTab = TabConnection

                bntRun.Enabled = False

            ElseIf Mid(e.Node.Name, 1, 4) = "sql " Then

                Dim uid As String

                ' SQL node names carry "report,sql" after the first comma: "sql 7,Sales,Totals"
                ' gives uid "Sales,Totals", report "Sales" and SQL "Totals". A comma in a report
                ' name would therefore split the key in the wrong place.
                uid = Mid(e.Node.Name, InStr(e.Node.Name, ",") + 1)

                Dim report As reportType
                report = reports.Item(Mid(uid, 1, InStr(uid, ",") - 1))

                If report.ID Is Nothing Then Exit Sub
                Dim sql As sqlType
                sql = report.sqls.Item(Mid(uid, InStr(uid, ",") + 1))

                If sql.ID Is Nothing Then Exit Sub

                txtSQLName.Text = sql.name
                cboSQLConnection.Text = sql.connection
                cboSQLReport.Text = report.name
                chkSQLActive.Checked = sql.active
                txtSQLsql.Text = sql.sql
                TabConfig.SelectedTab = TabSQL

                bntRun.Enabled = True

            End If

        Catch ex As Exception

        End Try

        ' The change flags are cleared only when the handler reaches this point; the root-node
        ' branches exit before it and leave the flags as they were.
        reportChange = False
        sqlChange = False

    End Sub


    '''<summary>
    ''' re-populates the 'SQL>Connection' and 'SQL>Report' comboBox values
    '''</summary>
    ''' 
    Function reloadCbo() As Boolean


        ' Clearing first stops items from piling up across repeated reloads. Both lists are then
        ' filled in dictionary enumeration order.
        Me.cboSQLConnection.Items.Clear()
        Me.cboSQLReport.Items.Clear()

        Dim connection As connectionType
        For Each connection In connections.Values
            Me.cboSQLConnection.Items.Add(connection.name)
        Next

        Dim report As reportType
        For Each report In reports.Values
            Me.cboSQLReport.Items.Add(report.name)
        Next


    End Function

    Private Sub bntBrwoseReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bntBrwoseReport.Click
        ' Opens Explorer on the reports folder under the application directory.
        Shell("explorer.exe " & My.Application.Info.DirectoryPath & "\reports\", AppWinStyle.NormalFocus)
    End Sub


    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ExportToExcel("", "Mannual Export", True, "")
    End Sub


    Private Sub btnSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSort.Click

        ' The button caption doubles as the sort state: each click swaps the tree's node sorter
        ' and flips the caption.
        If btnSort.Text = "Sort" Then
            TreeView1.TreeViewNodeSorter = New TextSorter
            btnSort.Text = "Unsort"
        Else
            TreeView1.TreeViewNodeSorter = New NameSorter
            btnSort.Text = "Sort"
        End If

    End Sub


    Private Sub bntRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntRun.Click

        ' With no node clicked yet, or with a root node selected, Run does nothing.
        If currentNode Is Nothing Then
            Exit Sub
        ElseIf currentNode.Name = "configuration" Then
            Exit Sub
        ElseIf currentNode.Name = "reports" Then
            Exit Sub

        ElseIf Mid(currentNode.Name, 1, 7) = "report " Then

            Application.DoEvents()

            ' reportChange signals unsaved edits; runReport works from the saved configuration, so
            ' the user must agree to run that version.
            If reportChange Then

                If MsgBox("If you have made changes to the configuration, you need to save it before running. Do you want to run the original configuration?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                    runReport(currentNode.Text, True, True)

                End If
            Else
                runReport(currentNode.Text, True, True)
            End If

        ElseIf Mid(currentNode.Name, 1, 4) = "sql " Then

            Application.DoEvents()

            If sqlChange Then

                If MsgBox("If you have made changes to the configuration, you need to save it before running. Do you want to run the original configuration?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' A SQL node is run by its parent report's Text and its own Text.
                    runSQL(currentNode.Parent.Text, currentNode.Text, True)
                End If

            Else
                runSQL(currentNode.Parent.Text, currentNode.Text, True)
            End If

        End If

    End Sub


    Private Sub btnReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReload.Click
        ' Rebuilds the tree from the configuration file, dropping any unsaved edits shown in it.
        LoadConfig(Me.TreeView1, My.Settings.configPath)
    End Sub

End Class
