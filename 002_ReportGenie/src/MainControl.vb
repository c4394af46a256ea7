' Button handlers on the main form that maintain the in-memory report and SQL query settings,
' test-run a query and open the shell's scheduled-task wizard. Each save handler validates the
' form, inserts or replaces an entry in the name-keyed hashtables, rebuilds the tree and combo
' boxes, reselects the saved node by its ID and then writes the config file. IDs such as "report
' n,name" and "sql n,report,name" serve as tree node keys. SQLNeedChange reports whether any query
' still refers to an old name, and the report save loops on it to rewrite query IDs after a
' rename.
Imports ReportGenie.Module1
Imports System.Windows.Forms
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc

Partial Public Class Main
  Inherits System.Windows.Forms.Form

#Region "Button Clicks"

  ''' <summary>
  ''' Shows the usage hint, then uses late-bound Shell.Application COM calls to find an item named
  ''' "Scheduled Tasks" in a shell namespace folder and invoke the first verb of its "Add Scheduled
  ''' Task" entry.
  ''' </summary>
  Private Sub bntSchedule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSchedule.Click
    MsgBox("To schedule a report to run at a specific time, add the execution path of the program and append the qouble-quoted report name as a parameter.")
    ' From here on, any failing COM call simply moves on to the next statement, so a missing shell
    ' object or item never raises an error.
    On Error Resume Next
    Dim objShell As Object
    Dim [NameSpace] As Object
    Dim Folder As Object
    Dim Items As Object
    Dim Item As Object

    objShell = CreateObject("Shell.Application")
    [NameSpace] = objShell.NameSpace(&H3)
    Items = [NameSpace].Items
    Dim Found As Boolean
    Found = False
    For Each Item In Items
      If Item.Name = "Scheduled Tasks" Then
        Folder = Item.GetFolder
        Found = True
        Exit For
      End If
    Next
    ' Without the folder, Folder was never set, so the handler stops here.
    If Found = False Then Exit Sub
    Items = Folder.Items
    For Each Item In Items
      If Item.Name = "Add Scheduled Task" Then
        Item.InvokeVerb(Item.Verbs.Item(0))
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Saves a query into the chosen report's sqls hashtable, keyed by query name. A "configuration"
  ''' node means a new query. Another node that names an existing query of that report means that
  ''' query is replaced. Any other node also adds a new query.
  ''' </summary>
  Private Sub bntSaveSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSaveSQL.Click
    Dim mysql As New sqlType
    Dim myreport As reportType = reports.Item(cboSQLReport.Text)

    If connections(cboSQLConnection.Text) Is Nothing Then
      MsgBox("The connection name you have entered could not be found")
      Exit Sub
    End If
    If myreport Is Nothing OrElse myreport.ID Is Nothing Then
      MsgBox("The report name you have entered could not be found")
      Exit Sub
    End If
    ' The check counts characters after trimming, so "SELECT" (6) passes and "   abc  " (3) is
    ' refused.
    If Len(Trim(txtSQLsql.Text)) < 6 Then
      MsgBox("The SQL statement is too short")
      Exit Sub
    End If
    If keyword(txtSQLName.Text) Then
      MsgBox("The name entered is reserved, please choose another name")
      Exit Sub
    End If
    Try
      If currentNode.Name = "configuration" Then
        If reports(cboSQLReport.Text).sqls IsNot Nothing Then
          If Not reports(cboSQLReport.Text).sqls(txtSQLName.Text) Is Nothing Then
            MsgBox("The name is already used. please choose another name")
            Exit Sub
          End If
        End If
        mysql.name = txtSQLName.Text
        mysql.connection = cboSQLConnection.Text
        mysql.sql = txtSQLsql.Text
        mysql.active = chkSQLActive.Checked
        If reports(cboSQLReport.Text).sqls Is Nothing Then reports(cboSQLReport.Text).sqls = New Hashtable
        ' The count is taken before the add, so with 2 existing queries in report Sales a new
        ' query q3 gets "sql 2,Sales,q3".
        mysql.ID = "sql " & reports(cboSQLReport.Text).sqls.count & "," & cboSQLReport.Text & "," & mysql.name
        reports(cboSQLReport.Text).sqls.add(mysql.name, mysql)
      Else
        If reports(cboSQLReport.Text).sqls IsNot Nothing AndAlso reports(cboSQLReport.Text).sqls(currentNode.Text) IsNot Nothing Then
          If txtSQLName.Text <> currentNode.Text AndAlso reports(cboSQLReport.Text).sqls(txtSQLName.Text) IsNot Nothing Then
            MsgBox("The name is already used. please choose another name")
            Exit Sub
          End If
          mysql.name = txtSQLName.Text
          mysql.connection = cboSQLConnection.Text
          mysql.sql = txtSQLsql.Text
          mysql.active = chkSQLActive.Checked

          ' The count is read before the old entry is removed. With 3 queries in Sales, an edited
          ' q1 gets "sql 4,Sales,q1".
          mysql.ID = "sql " & (reports(cboSQLReport.Text).sqls.count + 1) & "," & cboSQLReport.Text & "," & mysql.name
          ' Removing first lets a query keep its name without Add throwing on a duplicate key. A
          ' name taken by another query was refused above.
          reports(cboSQLReport.Text).sqls.remove(currentNode.Text)
          reports(cboSQLReport.Text).sqls.add(mysql.name, mysql)
        Else
          mysql.name = txtSQLName.Text
          mysql.connection = cboSQLConnection.Text
          mysql.sql = txtSQLsql.Text
          mysql.active = chkSQLActive.Checked
          If reports(cboSQLReport.Text).sqls Is Nothing Then reports(cboSQLReport.Text).sqls = New Hashtable
          mysql.ID = "sql " & (reports(cboSQLReport.Text).sqls.count + 1) & "," & cboSQLReport.Text & "," & mysql.name
          reports(cboSQLReport.Text).sqls.add(mysql.name, mysql)
        End If
      End If
    Catch ex As Exception
    Finally
      ' The empty Catch swallows errors from the block above, but the tree and combo boxes are
      ' still rebuilt here.
      displaytree(TreeView1)
      reloadCbo()
    End Try
    Try
      ' The node is looked up by report ID and then by query ID. If either is missing, the error
      ' is ignored and the selection stays as it was.
      currentNode = TreeView1.Nodes("reports").Nodes(myreport.ID).Nodes(mysql.ID)
      TreeView1.SelectedNode = currentNode
    Catch ex As Exception
    End Try
    sqlChange = False
    ' Closes any files opened through VB file numbers before the config file is written.
    FileClose()
    saveConfigFile(My.Settings.configPath)
  End Sub

  ''' <summary>
  ''' Runs the query text against the selected connection and shows the result read-only in the
  ''' grid. The connection must exist and have an ID, which it only gets once saved.
  ''' </summary>
  Private Sub btnSQLTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSQLTest.Click
    Dim myConnection As connectionType = connections(cboSQLConnection.Text)
    If myConnection Is Nothing OrElse myConnection.ID Is Nothing Then
      MsgBox("Invalid connection setting. If you have changed the connections, please save it before testing")
      Exit Sub
    End If
    Try
      Cursor.Current = Cursors.WaitCursor
      MsgBox("Testing Run of SQL: " + txtSQLName.Text)
      ' Only the exact driver text "ODBC" uses the ODBC classes, and every other value goes
      ' through OLE DB.
      If myConnection.driver = "ODBC" Then
        OdbcConn = New OdbcConnection(myConnection.str)
        Dim sql As String = txtSQLsql.Text
        Dim da As OdbcDataAdapter = New OdbcDataAdapter(sql, OdbcConn)
        Dim ds As DataSet = New DataSet()
        ' The first result set is filled into a table named "temp" rather than the default
        ' "Table", which the DataView below reads.
        da.TableMappings.Add("Table", "temp")
        da.Fill(ds)
        Dim dv As DataView = New DataView(ds.Tables("temp"))
        dv.AllowDelete = False
        dv.AllowEdit = False
        dv.AllowNew = False
        DataGridView1.DataSource = dv
      Else
        OledbConn = New OleDbConnection(myConnection.str)
        Dim sql As String = txtSQLsql.Text
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, OledbConn)
        Dim ds As DataSet = New DataSet()
        da.TableMappings.Add("Table", "temp")
        da.Fill(ds)
        Dim dv As DataView = New DataView(ds.Tables("temp"))
        dv.AllowDelete = False
        dv.AllowEdit = False
        dv.AllowNew = False
        DataGridView1.DataSource = dv
      End If
      MsgBox("Testing Run finished successfully")
    Catch ex As Exception
      MsgBox("SQL Error: " + Err.Description)
    Finally
      Cursor.Current = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Adds a report when the configuration or reports node is selected. Otherwise it updates the
  ''' report named by the selected node, re-keying it and its query IDs when the name changes.
  ''' </summary>
  Private Sub btnSaveReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveReport.Click
    Dim myreport As New reportType
    Dim oldname As String
    Try
      If Trim(txtReportName.Text) = "" Then
        MsgBox("The name is too short")
        Exit Sub
      End If
      If keyword(txtReportName.Text) Then
        MsgBox("The name entered is reserved, please choose another name")
        Exit Sub
      End If
      ' Names of 32 or more characters are refused, so the Mid(…, 1, 30) calls below only shorten
      ' a 31-character name, to its first 30.
      If txtReportName.Text.Length >= 32 Then
        MsgBox("The name is too long, we will take only the first 30 charaters.")
        Exit Sub
      End If
      If Not validChar(txtReportName.Text) Or Not validChar(txtReportSubject.Text) Then
        MsgBox("The name or subject is either too short or contains invalid character. Double and single quotes are not supported.")
        Exit Sub
      End If

      If currentNode.Name = "configuration" Or currentNode.Name = "reports" Then
        If reports(Mid(txtReportName.Text, 1, 30)) IsNot Nothing Then
          MsgBox("The name is already used. please choose another name")
          Exit Sub
        End If
        myreport.name = (Mid(txtReportName.Text, 1, 30))
        myreport.emails = txtReportEmail.Text
        myreport.active = chkReportActive.Checked
        myreport.subject = txtReportSubject.Text
        myreport.format = cboReportFormat.Text
        ' These fields store a date format pattern, or an empty string when the date is not to be
        ' appended.
        myreport.appendFileName = If(chkReportNameAppendDate.Checked, "dd-MM-yyyy", "")
        myreport.appendSubject = If(chkReportSubjectAppendDate.Checked, "dd-MM-yyyy", "")
        ' With 3 reports stored, a new report Sales gets the ID "report 4,Sales".
        myreport.ID = "report " + CStr(reports.Count + 1) + "," + myreport.name
        reports.Add(myreport.name, myreport)
      Else
        If reports(currentNode.Text) IsNot Nothing Then
          oldname = currentNode.Text
          ' Checked before the report is changed, since myreport is the stored report itself.
          If Mid(txtReportName.Text, 1, 30) <> oldname AndAlso reports(Mid(txtReportName.Text, 1, 30)) IsNot Nothing Then
            MsgBox("The name is already used. please choose another name")
            Exit Sub
          End If
          ' myreport is the stored object itself, so the assignments below change it in place
          ' before it is re-keyed under its new name.
          myreport = reports(currentNode.Text)
          myreport.name = (Mid(txtReportName.Text, 1, 30))
          myreport.emails = txtReportEmail.Text
          myreport.active = chkReportActive.Checked
          myreport.subject = txtReportSubject.Text
          myreport.format = cboReportFormat.Text
          myreport.appendFileName = If(chkReportNameAppendDate.Checked, "dd-MM-yyyy", "")
          myreport.appendSubject = If(chkReportSubjectAppendDate.Checked, "dd-MM-yyyy", "")
          myreport.ID = "report " + CStr(reports.Count + 1) + "," + myreport.name
          reports.Remove(currentNode.Text)
          reports.Add(myreport.name, myreport)
          If Not oldname = myreport.name Then
            ' Each pass rewrites one query ID and leaves the For Each, because the hashtable is
            ' changed inside the loop. The While re-checks until no ID in the renamed report still
            ' contains ",oldname,".
            While SQLNeedChange("report", oldname, myreport.name)
              For Each mysql As sqlType In myreport.sqls.Values
                If InStr(mysql.ID, "," + oldname + ",") Then
                  ' Worked example: "sql 2,Old,q1" gives "sql 2," plus the new name plus ",q1",
                  ' which is "sql 2,New,q1".
                  mysql.ID = Mid(mysql.ID, 1, InStr(mysql.ID, ",")) + myreport.name + Mid(Mid(mysql.ID, InStr(mysql.ID, ",") + 1), InStr(Mid(mysql.ID, InStr(mysql.ID, ",") + 1), ","))
                  myreport.sqls.Remove(mysql.name)
                  myreport.sqls.Add(mysql.name, mysql)
                  Exit For
                End If
              Next
            End While
          End If
        End If
      End If
    Catch ex As Exception
    Finally
      displaytree(TreeView1)
      reloadCbo()
    End Try
    Try
      currentNode = TreeView1.Nodes("reports").Nodes(myreport.ID)
      TreeView1.SelectedNode = currentNode
    Catch ex As Exception
    End Try
    reportChange = False
    FileClose()
    saveConfigFile(My.Settings.configPath)
  End Sub

#End Region

  ''' <summary>
  ''' With "connection", returns True if any query in any report uses oldValue as its connection,
  ''' and a report without queries counts as empty. With "report", it checks only the queries of
  ''' reportName for ",oldValue," in their ID. Any other changeType returns False.
  ''' </summary>
  Private Function SQLNeedChange(ByVal changeType As String, ByVal oldValue As String, Optional ByVal reportName As String = "") As Boolean
    Dim tmpreport As reportType
    Dim mysql As sqlType
    If changeType = "connection" Then
      For Each tmpreport In reports.Values
        For Each mysql In If(tmpreport.sqls, New Hashtable).Values
          If mysql.connection = oldValue Then Return True
        Next
      Next
    ElseIf changeType = "report" Then
      tmpreport = reports.Item(reportName)
      For Each mysql In tmpreport.sqls.Values
        If InStr(mysql.ID, "," + oldValue + ",") Then Return True
      Next
    End If
    Return False
  End Function
End Class
