' Event handlers for the main form's buttons: they edit the in-memory tables of connections,
' reports and SQL statements, save options and registration, and run connection, report and email
' tests. Edits to the tables are followed by displaytree and reloadCbo so the tree and combo boxes
' show the changed data. The selected tree node held in currentNode decides what each handler acts
' on, and node names carry prefixes such as "connection ", "report " and "sql ". resetNew selects
' the "configuration" root, which makes the next connection save add a new entry instead of
' replacing one.
Option Explicit On
Option Strict On

Imports System.IO
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports System.Net.Mail

Partial Public Class Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Saves the connection form: with the root or "connections" node selected it adds a new entry,
    ''' otherwise it replaces the entry named by the selected node. Renaming also moves every SQL
    ''' statement from the old connection name to the new one.
    ''' </summary>
    Private Sub bntSaveConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSaveConn.Click
        Dim newc As New connectionType, ConnName As String, tmpReport As reportType, tmpSQL As sqlType

        Try


            ' Input checks run first, and each failure exits before any table is changed.
            If keyword(txtConnName.Text) Then
                MsgBox("The name entered is reserved, please choose another name")
                Exit Sub
            End If
            ' Or evaluates every operand, so all checks run even when the first already fails; the
            ' string must be at least four characters after trimming.
            If Not validChar(txtConnName.Text) Or Trim(txtConnName.Text) = "" Or Len(Trim(txtConnStr.Text)) < 4 Then
                MsgBox("The name or subject is either too short or contains invalid character.Double and single quotes are not supported are not supported.")
                Exit Sub
            End If

            If currentNode.Name = "configuration" Or currentNode.Name = "connections" Then
                If connections(txtConnName.Text) Is Nothing Then
                    newc.name = Trim(txtConnName.Text)
                    newc.str = txtConnStr.Text
                    newc.encrypted = chkConnEncrypted.Checked
                    newc.driver = cboConnDriver.Text
                    ' The ID becomes the node key used to reselect it below; with two connections
                    ' already stored, a new "Main" gets "connection 3,Main".
                    newc.ID = "connection " & CStr(connections.Count + 1) & "," & newc.name
                    connections.Add(newc.name, newc)
                Else
                    MsgBox("The name is already used. please choose another name")
                    Exit Sub
                End If
            Else
                ' A selected node whose text is not a stored connection changes nothing here.
                If connections(currentNode.Text) Is Nothing Then
                Else
                    ' Keeping the same name is allowed, but a new name must not belong to another
                    ' connection.
                    If txtConnName.Text <> currentNode.Text AndAlso connections(txtConnName.Text) IsNot Nothing Then
                        MsgBox("The name is already used. please choose another name")
                        Exit Sub
                    End If
                    ConnName = currentNode.Text
                    newc.name = txtConnName.Text
                    newc.str = txtConnStr.Text
                    newc.encrypted = chkConnEncrypted.Checked
                    newc.driver = cboConnDriver.Text
                    ' Count is read before the Remove on the next line, so the replaced entry gets
                    ' the old count plus one.
                    newc.ID = "connection " & CStr(connections.Count + 1) & "," & newc.name
                    ' The entry is removed and added again because its key is the name, which may
                    ' have changed.
                    connections.Remove(currentNode.Text)
                    connections.Add(newc.name, newc)
                    If ConnName <> newc.name Then
                        ' The loop repeats as long as SQLNeedChange returns True for the old name.
                        ' Each pass renames one SQL and then leaves the inner For.
                        While SQLNeedChange("connection", ConnName, "")
                            For Each tmpReport In reports.Values
                                ' If() swaps in an empty Hashtable for a report whose sqls is
                                ' Nothing, so enumeration does not fail.
                                For Each tmpSQL In If(tmpReport.sqls, New Hashtable).Values
                                    If tmpSQL.connection = ConnName Then
                                        tmpSQL.connection = newc.name
                                        ' Removing and adding under the same key stores the
                                        ' changed tmpSQL. Exit For then stops enumerating a table
                                        ' that was just modified.
                                        tmpReport.sqls.Remove(tmpSQL.name)
                                        tmpReport.sqls.Add(tmpSQL.name, tmpSQL)
                                        Exit For
                                    End If

                                Next
                            Next
                        End While
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox("Connection Error: " & ex.Message)
            Exit Sub
        Finally
            ' Finally also runs after Exit Sub and after an error, so the tree and combos are
            ' rebuilt in every case.
            displaytree(TreeView1)
            reloadCbo()
        End Try


        ' Reselecting the saved node is optional; any failure here is ignored.
        Try
            currentNode = TreeView1.Nodes("connections").Nodes(newc.ID)
            TreeView1.SelectedNode = currentNode
        Catch ex As Exception
            'nothing
        End Try

        FileClose()


        ' This is not reached after an Exit Sub or a caught exception, so the config is saved only
        ' when the connection was saved.
        saveConfigFile(My.Settings.configPath)

    End Sub

    ''' <summary>
    ''' Opens the typed connection string with ODBC when the driver is "ODBC" and with OLE DB for
    ''' every other value.
    ''' </summary>
    Private Sub btnConnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnTest.Click

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If cboConnDriver.Text = "ODBC" Then

                OdbcConn = New OdbcConnection(txtConnStr.Text)
                OdbcConn.Open()

                If (OdbcConn.State = ConnectionState.Open) Then
                    MsgBox("Testing Run finished successfully.")

                Else
                    MsgBox("Connection Test Failed.")

                End If

            Else
                OledbConn = New System.Data.OleDb.OleDbConnection(txtConnStr.Text)
                OledbConn.Open()
                If (OledbConn.State = ConnectionState.Open) Then
                    MsgBox("Testing Run finished successfully.")
                Else
                    MsgBox("Connection Test Failed.")
                End If

            End If


        Catch ex As Exception
            MsgBox("SQL Error: " & ex.Message)
        Finally
            ' Both shared connection fields are closed, including one left open by an earlier test
            ' with the other driver.
            If OdbcConn IsNot Nothing Then OdbcConn.Close()
            If OledbConn IsNot Nothing Then OledbConn.Close()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub
    Private Sub bntViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntViewLog.Click

        ' Quotes around the path keep a path with spaces as one argument.
        Shell("notepad.exe """ & My.Settings.logPath & """", AppWinStyle.NormalFocus)
    End Sub


    Private Sub bntBrwoseReport_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntBrwoseReport.Click
        Shell("explorer.exe """ & My.Settings.reportPath & """", AppWinStyle.NormalFocus)
    End Sub


    Private Sub bntViewConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntViewConfig.Click
        Shell("notepad.exe """ & My.Settings.configPath & """", AppWinStyle.NormalFocus)
    End Sub

    Private Sub bntHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntHelp.Click
        Tab.SelectedTab = TabHelp
    End Sub

    Private Sub btnOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOption.Click
        Tab.SelectedTab = TabOption

    End Sub
    Private Sub bntNewConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntNewConnection.Click
        resetNew("conn")
    End Sub

    Private Sub bntNewReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntNewReport.Click
        resetNew("report")
    End Sub

    Private Sub btnNewSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSQL.Click
        resetNew("sql")
    End Sub
    ''' <summary>
    ''' Removes the selected connection only if it is a connection node and no SQL statement in any
    ''' report uses it.
    ''' </summary>
    Private Sub bntDeleteConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntDeleteConn.Click
        Dim tmpReport As reportType, tmpSQL As sqlType
        ' Only nodes whose name begins with the 11 characters "connection " are connection nodes.
        If Mid(currentNode.Name, 1, 11) <> "connection " Then
            Exit Sub
        End If
        For Each tmpReport In reports.Values
            For Each tmpSQL In If(tmpReport.sqls, New Hashtable).Values
                If tmpSQL.connection = currentNode.Text Then
                    MsgBox("There are reports and SQL statements that are using this connection string, Please remove them first.")
                    Exit Sub
                End If
            Next
        Next
        If MsgBox("Are you sure you want to remove connection [" & currentNode.Text & "] ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            connections.Remove(currentNode.Text)
            displaytree(TreeView1)
            reloadCbo()
            txtConnName.Text = ""
            txtConnStr.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Removes one SQL statement from its report after confirmation. The report key is read from
    ''' the node name: "sql 2,Sales,Daily" gives uid "Sales,Daily" and report "Sales".
    ''' </summary>
    Private Sub bntDeleteSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntDeleteSQL.Click
        Dim tmpReport As reportType, tmpSQL As sqlType, uid As String
        If Mid(currentNode.Name, 1, 4) <> "sql " Then
            Exit Sub
        End If
        uid = Mid(currentNode.Name, InStr(currentNode.Name, ",") + 1) 'find out which report the sql works
        tmpReport = CType(reports.Item(Mid(uid, 1, InStr(uid, ",") - 1)), reportType)
        ' Stops when the report found by that key has no ID.
        If tmpReport.ID Is Nothing Then
            MsgBox("Cannot find associated report")
            Exit Sub
        End If
        ' Inside the report, the SQL is looked up by the node text.
        tmpSQL = CType(tmpReport.sqls.Item(currentNode.Text), sqlType)
        If tmpSQL.ID Is Nothing Then
            Exit Sub
        End If

        If MsgBox("Are you sure you want to remove SQL statement [" & tmpSQL.name & "] from report [" & tmpReport.name & "] ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            tmpReport.sqls.Remove(currentNode.Text)
            displaytree(TreeView1)
            reloadCbo()
            txtSQLName.Text = ""
            cboSQLConnection.Text = ""
            cboSQLReport.Text = ""
            txtSQLsql.Text = ""
        End If

    End Sub


    ''' <summary>
    ''' Deleting the report entry also removes its SQL statements, because they are held in the
    ''' report's sqls table.
    ''' </summary>
    Private Sub bntDeleteReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntDeleteReport.Click
        If Mid(currentNode.Name, 1, 7) <> "report " Then
            Exit Sub
        End If
        If MsgBox("Are you sure you want to remove report [" & currentNode.Text & "] and all SQL statements associated with it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            reports.Remove(currentNode.Text)
            displaytree(TreeView1)
            reloadCbo()
            txtReportName.Text = ""
            txtReportEmail.Text = ""
            txtReportSubject.Text = ""
            cboReportFormat.Text = "EXCEL"
        End If

    End Sub

    ''' <summary>
    ''' Copies the option fields into My.Settings and saves them. Any error shows a single generic
    ''' message.
    ''' </summary>
    Private Sub bntSaveOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSaveOption.Click
        Try
            ' A blank log path keeps the previous setting; the other paths are stored even when
            ' blank.
            If Trim(txtLogPath.Text) <> "" Then
                My.Settings.logPath = txtLogPath.Text
            End If
            My.Settings.configPath = txtConfigPath.Text
            My.Settings.reportPath = txtReportPath.Text

            My.Settings.Mail_User = txtMailUser.Text

            My.Settings.Mail_Password = txtMailPassword.Text
            My.Settings.Mail_Server = txtMailServer.Text
            ' Only two mail modes are stored: "exchange" when that radio button is checked,
            ' otherwise "smtp".
            If RbMailSettingExchange.Checked Then
                My.Settings.Mail_Setting = "exchange"
            Else

                My.Settings.Mail_Setting = "smtp"
            End If
            My.Settings.Mail_SMTP_From = txtSMTPFrom.Text
            My.Settings.Mail_SMTP_Port = txtSMTPPort.Text
            My.Settings.Save()
            resetOptions()
        Catch ex As Exception

            MsgBox("There was a problem saving your settings.", MsgBoxStyle.Critical, "Save Error...")
        End Try


    End Sub

    ''' <summary>
    ''' Clearing FileName first means a cancelled dialog leaves it empty, so the text box keeps its
    ''' value.
    ''' </summary>
    Private Sub bntBrowseConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntBrowseConfig.Click

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName <> "" Then
            txtConfigPath.Text = OpenFileDialog1.FileName
        End If

    End Sub

    Private Sub bntBrowseReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntBrowseReport.Click

        FolderBrowserDialog1.ShowNewFolderButton = True
        ' SelectedPath keeps the earlier choice after a cancel, so that path is applied again.
        FolderBrowserDialog1.ShowDialog()
        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtReportPath.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub

    Private Sub bntBrowseLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntBrowseLog.Click

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName <> "" Then
            txtLogPath.Text = OpenFileDialog1.FileName
        End If

    End Sub
    Public Sub Main(ByVal Args() As String)

    End Sub

    ''' <summary>
    ''' Trims the name and rebuilds the subject as the name plus a space and today's date in
    ''' day-month-year form, replacing any typed subject.
    ''' </summary>
    Private Sub txtReportName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReportName.LostFocus
        txtReportName.Text = Trim(txtReportName.Text)
        txtReportSubject.Text = txtReportName.Text & " " & Now.ToString("dd-MM-yyyy")
    End Sub
    ''' <summary>
    ''' This flag tells btnReportTest that the definition was edited after the last save.
    ''' </summary>
    Private Sub txtReportName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReportName.TextChanged
        reportChange = True
    End Sub



    ''' <summary>
    ''' Registration succeeds only when the code equals EncryptString128Bit of the trimmed email
    ''' with the fixed passphrase. Settings are saved only on success.
    ''' </summary>
    Private Sub bntRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntRegister.Click

        txtRegisterEmail.Text = Trim(txtRegisterEmail.Text)

        ' Or does not short-circuit, so the encryption also runs for inputs that are too short.
        If txtRegisterEmail.Text.Length < 3 Or txtRegisterCode.Text.Length < 1 Or (EncryptString128Bit(txtRegisterEmail.Text, "RePoRt GeNie") <> txtRegisterCode.Text) Then
            MsgBox("Sorry, make sure you have entered correct information")
        ElseIf EncryptString128Bit(txtRegisterEmail.Text, "RePoRt GeNie") = txtRegisterCode.Text Then
            My.Settings.RegisterEmail = txtRegisterEmail.Text
            My.Settings.RegisterCode = txtRegisterCode.Text
            lblRegister.Text = "This software is registered for " & My.Settings.RegisterEmail
            MsgBox("Thanks for registering our software. It is now unlocked.Close the program to make the change in effect.")
            My.Settings.Save()
        End If

    End Sub


    Private Sub bntSaveCancelOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSaveCancelOption.Click
        resetOptions()
    End Sub

    ''' <summary>
    ''' Runs the report named by the selected node. It first warns that unsaved edits are not
    ''' included in the test.
    ''' </summary>
    Private Sub btnReportTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReportTest.Click
        Try
            If reportChange Then
                If MsgBox("Before running the test, you need to save the report definition first. Otherwise, it will test original configuration. Proceed?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            MsgBox("Testing Run of report: " & currentNode.Text)
            Dim tempReport As reportType
            ' The report is looked up by node text; a node that is not a stored report gives no ID
            ' and the sub exits, with Finally still restoring the cursor.
            tempReport = CType(reports.Item(currentNode.Text), reportType)
            If tempReport.ID Is Nothing Then
                Exit Sub
            End If
            runReport(currentNode.Text, True, True)
            MsgBox("Report test run finishes without errror.")

        Catch ex As Exception
            ' Err.Description holds the message of the caught exception.
            MsgBox("Report Error: " & Err.Description)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' File.Create truncates the log to zero bytes, or creates it, and Close releases the handle at
    ''' once.
    ''' </summary>
    Private Sub bntClearLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntClearLog.Click
        Try
            File.Create(My.Settings.logPath).Close()
        Catch ex As Exception
            MsgBox("The log could not be cleared: " & ex.Message)
        Finally
            ' FileClose closes any files the code opened with FileOpen.
            FileClose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends a test email with the log attached, using SMTP or MAPI according to the radio buttons.
    ''' If neither is checked, nothing is sent.
    ''' </summary>
    Private Sub BtnTestEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTestEmail.Click

        Try
            ' InputBox returns an empty string on cancel; To.Add then throws, and the outer Catch
            ' reports it.
            Dim Mail_To As String = Trim(InputBox("Please enter the email address for test", "Email Test"))

            If RbMailSettingSMTP.Checked Then
                If Trim(txtMailServer.Text).Length < 3 Then
                    MsgBox("Invalid SMTP server")
                    Exit Sub
                End If

                ' Lets the form repaint before the send blocks the UI thread.
                Application.DoEvents()

                Dim oMessage As New MailMessage()
                Dim oSmtp As New SmtpClient(txtMailServer.Text)

                oMessage.Subject = "Test"
                oMessage.Body = "Test email"

                oMessage.From = New MailAddress(txtSMTPFrom.Text)


                ' A non-numeric port makes CInt throw, which the outer Catch reports.
                oSmtp.Port = CInt(txtSMTPPort.Text)

                oMessage.To.Add(Mail_To)

                oMessage.Attachments.Add(New Attachment(Trim(My.Settings.logPath)))

                ' Explicit credentials are used only when both user and password are non-blank;
                ' otherwise the current Windows user's credentials are sent.
                If Trim(txtMailUser.Text) <> "" AndAlso Trim(txtMailPassword.Text) <> "" Then
                    'Try Authenticate with SMTP

                    oSmtp.UseDefaultCredentials = False
                    oSmtp.Credentials = New System.Net.NetworkCredential(txtMailUser.Text, txtMailPassword.Text)

                Else

                    oSmtp.UseDefaultCredentials = True
                End If
                Try
                    oSmtp.Send(oMessage)
                Finally
                    ' Closes the log file that the attachment holds open, sent or not, so the next
                    ' report run can write to the log (Mono's MailMessage.Dispose leaves its
                    ' attachments open).
                    oMessage.Attachments.Dispose()
                    oMessage.Dispose()
                    oSmtp.Dispose()
                End Try

                MsgBox("Test email sent")

            ElseIf RbMailSettingExchange.Checked Then

                Dim MAPISession As MSMAPI.MAPISession
                Dim MAPIMessage As MSMAPI.MAPIMessages
                MAPISession = New MSMAPI.MAPISession
                MAPIMessage = New MSMAPI.MAPIMessages
                ' With LogonUI off, SignOn shows no logon dialog and relies on the supplied or
                ' default profile.
                MAPISession.LogonUI = False
                If Trim(txtMailUser.Text) <> "" AndAlso Trim(txtMailPassword.Text) <> "" Then
                    MAPISession.UserName = txtMailUser.Text
                    MAPISession.Password = txtMailPassword.Text

                    MAPISession.SignOn()
                Else
                    MAPISession.SignOn()
                End If
                MAPIMessage.SessionID = MAPISession.SessionID
                Try
                    MAPIMessage.Compose()
                    MAPIMessage.MsgSubject = "Test"
                    MAPIMessage.MsgNoteText = "Test email"
                    ' Setting RecipIndex to RecipCount appends a new recipient slot instead of
                    ' overwriting one.
                    MAPIMessage.RecipIndex = MAPIMessage.RecipCount
                    MAPIMessage.RecipType = 1

                    MAPIMessage.RecipDisplayName = Mail_To
                    ' ResolveName turns the typed text into a mail address before sending.
                    MAPIMessage.ResolveName()
                    MAPIMessage.AttachmentPathName = Trim(My.Settings.logPath)
                    MAPIMessage.Send()
                Finally
                    ' Signing off in Finally ends the MAPI session even when compose or send
                    ' fails.
                    MAPISession.SignOff()
                End Try
                MsgBox("Test email sent")
            End If
        Catch ex As Exception
            MsgBox("Your email setting is not correct, please consult with your system admin: " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Clears the form fields for "sql", "report" or "conn" and selects the configuration root. Any
    ''' other value does nothing.
    ''' </summary>
    Private Sub resetNew(ByVal tabname As String)
        If tabname = "sql" Then
            reloadCbo()
            txtSQLName.Text = ""
            cboSQLConnection.Text = ""
            cboSQLReport.Text = ""
            chkSQLActive.Checked = True
            txtSQLsql.Text = ""

            ' With the root selected, the next save treats the form as a new item.
            currentNode = TreeView1.Nodes("configuration")
            TreeView1.SelectedNode = currentNode
        ElseIf tabname = "report" Then
            reloadCbo()
            txtReportName.Text = ""
            txtReportEmail.Text = ""
            txtReportSubject.Text = ""

            chkReportNameAppendDate.Checked = True
            chkReportSubjectAppendDate.Checked = True
            chkReportActive.Checked = True
            currentNode = TreeView1.Nodes("configuration")
            cboReportFormat.Text = "EXCEL"
            TreeView1.SelectedNode = currentNode
        ElseIf tabname = "conn" Then
            reloadCbo()
            txtConnName.Text = ""
            txtConnStr.Text = ""

            currentNode = TreeView1.Nodes("configuration")
            TreeView1.SelectedNode = currentNode
        End If
    End Sub

End Class
