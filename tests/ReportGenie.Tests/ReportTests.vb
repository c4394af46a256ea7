''' <summary>The report and SQL tabs: new, mistakes, rename, delete, and the SQL test run.</summary>
Public Class ReportTests
    Inherits Fixture

    ''' <summary>
    ''' Fills the report tab as a user would: it shows the tab, clicks New, then types each field.
    ''' Saving is left to the caller, so each test picks the moment to save and the answer to give.
    ''' The subject has a default, so tests of the name rules pass only a name and still get a valid
    ''' subject.
    ''' </summary>
    Private Sub NewReport(ByVal name As String, Optional ByVal subject As String = "Weekly figures")
        Show(form.TabReport)
        form.bntNewReport.PerformClick()
        form.txtReportName.Text = name
        form.txtReportEmail.Text = "a@example.com;b@example.com"
        form.txtReportSubject.Text = subject
        form.cboReportFormat.Text = "EXCEL"
        form.chkReportActive.Checked = True
    End Sub

    ''' <summary>
    ''' Fills the SQL tab the same way. Connection and report are typed as combo text, so names that
    ''' match no entry can be entered; the SQL mistakes test uses this to reach the "could not be
    ''' found" messages.
    ''' </summary>
    Private Sub NewSQL(ByVal name As String, ByVal connection As String, ByVal report As String, ByVal sql As String)
        Show(form.TabSQL)
        form.btnNewSQL.PerformClick()
        form.txtSQLName.Text = name
        form.cboSQLConnection.Text = connection
        form.cboSQLReport.Text = report
        form.txtSQLsql.Text = sql
    End Sub

    <Fact>
    Public Sub NewReportIsSavedUnderReports()
        Open()
        NewReport("Weekly")
        ' An empty answer list means the save raised no message at all.
        Assert.Empty(Answering(Sub() form.btnSaveReport.PerformClick()))
        Assert.Equal({"Weekly"}, Children("reports"))
        Dim weekly As reportType = CType(reports("Weekly"), reportType)
        ' NewReport never touched the two date fields, so "dd-MM-yyyy" in both is what a new
        ' report starts with.
        Assert.Equal({"a@example.com;b@example.com", "Weekly figures", "EXCEL", "dd-MM-yyyy", "dd-MM-yyyy"}, {weekly.emails, weekly.subject, weekly.format, weekly.appendFileName, weekly.appendSubject})
        Assert.True(weekly.active)
        ' The file is written at save time, not only when the window closes.
        Assert.Contains("name=""Weekly""", File.ReadAllText(ConfigPath))
    End Sub

    <Fact>
    Public Sub ReportMistakesShowTheirMessagesAndSaveNothing()
        Open(SalesConfig())
        ' Each row is a name, a subject and the one message expected. Every row starts a fresh
        ' report on a configuration that already holds Sales, which is why the last row hits the
        ' duplicate check.
        For Each mistake As String() In {
                New String() {" ", "Subject", "The name is too short"},
                New String() {"Reports", "Subject", "The name entered is reserved, please choose another name"},
                New String() {New String("x"c, 32), "Subject", "The name is too long, we will take only the first 30 charaters."},
                New String() {"Weekly", "Bob's figures", "The name or subject is either too short or contains invalid character. Double and single quotes are not supported."},
                New String() {"Sales", "Subject", "The name is already used. please choose another name"}}
            NewReport(mistake(0), mistake(1))
            Assert.Equal({mistake(2)}, Answering(Sub() form.btnSaveReport.PerformClick()))
        Next
        ' Only Sales is left, so none of the five saves stored anything. That includes the
        ' 32-character name, whose message talks of keeping the first 30.
        Assert.Equal({"Sales"}, Children("reports"))
    End Sub

    <Fact>
    Public Sub RenamingAReportTakesItsStatementsAlong()
        Open(SalesConfig())
        ClickNode("reports", "Sales")
        ' The rename edits the name of the selected report and saves it; no new report is started.
        form.txtReportName.Text = "Revenue"
        Answering(Sub() form.btnSaveReport.PerformClick())
        Assert.Equal({"Revenue"}, Children("reports"))
        ' The statements move with the report. The Totals statement's report combo then reads
        ' Revenue, so the link inside each statement changed too, not only the tree.
        Assert.Equal({"Notes", "Totals"}, Children("reports", "Revenue"))
        ClickNode("reports", "Revenue", "Totals")
        Assert.Equal("Totals", form.txtSQLName.Text)
        Assert.Equal("Revenue", form.cboSQLReport.Text)
    End Sub

    <Fact>
    Public Sub DeletingAReportDeletesItsStatements()
        Open(SalesConfig())
        ClickNode("reports", "Sales")
        ' The confirmation is answered "Yes". Afterwards the tree and the reports collection are
        ' both empty, so deletion keeps the two in step.
        Assert.Equal({"Are you sure you want to remove report [Sales] and all SQL statements associated with it?"}, Answering(Sub() form.bntDeleteReport.PerformClick(), "Yes"))
        Assert.Empty(Node("reports").Nodes)
        Assert.Equal(0, reports.Count)
    End Sub

    <Fact>
    Public Sub LeavingTheNameSetsTheSubjectAndTheFormatStaysExcel()
        Open()
        NewReport("  Weekly ")
        ' Leaving the name for the email field sets the subject from the name. "  Weekly " gives
        ' "Weekly " followed by today's date in dd-MM-yyyy, with the leading spaces gone.
        Leave(form.txtReportName, form.txtReportEmail)
        Assert.Equal("Weekly " & Now.ToString("dd-MM-yyyy"), form.txtReportSubject.Text)
        ' Typing another format into the combo is not accepted; the text stays EXCEL.
        form.cboReportFormat.Text = "TEXT (tab delimited)"
        Assert.Equal("EXCEL", form.cboReportFormat.Text)
    End Sub

    <Fact>
    Public Sub NewSQLIsSavedUnderItsReport()
        Open(SalesConfig())
        NewSQL("Count", "Sales DB", "Sales", "SELECT COUNT(*) AS n FROM sales")
        Assert.Empty(Answering(Sub() form.bntSaveSQL.PerformClick()))
        ' The new statement sits beside the two that SalesConfig already gives Sales.
        Assert.Equal({"Count", "Notes", "Totals"}, Children("reports", "Sales"))
        Assert.Contains("SELECT COUNT(*) AS n FROM sales", File.ReadAllText(ConfigPath))
    End Sub

    <Fact>
    Public Sub TheFirstSQLOfAReportWithoutStatementsIsSaved()
        ' Empty and Spare are added with no sql elements at all, so the first statement of each is
        ' saved into a report that has none yet.
        Open(SalesConfig().Replace("</reports>", "<report name=""Empty"" format=""EXCEL"" active=""True"" /><report name=""Spare"" format=""EXCEL"" active=""True"" /></reports>"))
        NewSQL("Count", "Sales DB", "Empty", "SELECT COUNT(*) AS n FROM sales")
        Assert.Empty(Answering(Sub() form.bntSaveSQL.PerformClick()))
        Assert.Equal({"Count"}, Children("reports", "Empty"))
        ' A statement shown from another report and saved under one without statements.
        ClickNode("reports", "Sales", "Totals")
        ' Only the report combo changes, so Save moves Totals from Sales to Spare.
        form.cboSQLReport.Text = "Spare"
        Assert.Empty(Answering(Sub() form.bntSaveSQL.PerformClick()))
        Assert.Equal({"Totals"}, Children("reports", "Spare"))
    End Sub

    <Fact>
    Public Sub RenamingOntoATakenNameIsRefusedAndLosesNothing()
        Open(SalesConfig().Replace("</reports>", "<report name=""Weekly"" format=""EXCEL"" active=""True"" /></reports>"))
        ' The file is read before the refused attempts so it can be compared in full at the end.
        Dim before As String = File.ReadAllText(ConfigPath)
        ClickNode("reports", "Weekly")
        form.txtReportName.Text = "Sales"
        Assert.Equal({"The name is already used. please choose another name"}, Answering(Sub() form.btnSaveReport.PerformClick()))
        ClickNode("reports", "Sales", "Totals")
        ' Notes is the sibling of Totals under Sales, so this rename clashes inside the same
        ' report.
        form.txtSQLName.Text = "Notes"
        Assert.Equal({"The name is already used. please choose another name"}, Answering(Sub() form.bntSaveSQL.PerformClick()))
        Assert.Equal({"Sales", "Weekly"}, Children("reports"))
        Assert.Equal({"Notes", "Totals"}, Children("reports", "Sales"))
        ' The refused rename also leaves the report object itself named Weekly, not only the tree
        ' and the file.
        Assert.Equal("Weekly", CType(reports("Weekly"), reportType).name)
        Assert.Equal(before, File.ReadAllText(ConfigPath))
    End Sub

    <Fact>
    Public Sub SQLMistakesShowTheirMessagesAndSaveNothing()
        Open(SalesConfig())
        ' Each row is a name, a connection, a report, the SQL text and the one message expected.
        ' The last row reuses Totals, which Sales already has.
        For Each mistake As String() In {
                New String() {"Count", "Nowhere", "Sales", "SELECT 1 AS n", "The connection name you have entered could not be found"},
                New String() {"Count", "Sales DB", "Nothing", "SELECT 1 AS n", "The report name you have entered could not be found"},
                New String() {"Count", "Sales DB", "Sales", "SEL *", "The SQL statement is too short"},
                New String() {"Totals", "Sales DB", "Sales", "SELECT 1 AS n", "The name is already used. please choose another name"}}
            NewSQL(mistake(0), mistake(1), mistake(2), mistake(3))
            Assert.Equal({mistake(4)}, Answering(Sub() form.bntSaveSQL.PerformClick()))
        Next
        ' Sales still has only its two statements, so no mistaken save added one.
        Assert.Equal({"Notes", "Totals"}, Children("reports", "Sales"))
    End Sub

    <Fact>
    Public Sub DeletingAStatementRemovesIt()
        Open(SalesConfig())
        ClickNode("reports", "Sales", "Notes")
        ' The confirmation names both the statement and its report. After "Yes" only Totals is
        ' left.
        Assert.Equal({"Are you sure you want to remove SQL statement [Notes] from report [Sales] ?"}, Answering(Sub() form.bntDeleteSQL.PerformClick(), "Yes"))
        Assert.Equal({"Totals"}, Children("reports", "Sales"))
    End Sub

    <Fact>
    Public Sub TestingAStatementFillsTheGrid()
        Open(SalesConfig())
        ClickNode("reports", "Sales", "Totals")
        ' The test run reports its start and its end as two messages and fills the data grid.
        Assert.Equal({"Testing Run of SQL: Totals", "Testing Run finished successfully"}, Answering(Sub() form.btnSQLTest.PerformClick()))
        ' The grid columns take their names from the query's columns.
        Assert.Equal({"region", "amount"}, form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
        Assert.Equal(3, form.DataGridView1.RowCount)
        ' The indexer is (column, row), so this is the region of the second row, with rows in the
        ' order East, North, West.
        Assert.Equal("North", form.DataGridView1(0, 1).Value)
    End Sub

    <Fact>
    Public Sub UntickingTheFileNameDateSavesAndRunsTheReportWithoutIt()
        ' Weekly is added with both dates set, so the test can switch to it and back.
        Open(SalesConfig(emails:="").Replace("</reports>", "<report name=""Weekly"" format=""EXCEL"" active=""True"" appendFileName=""dd-MM-yyyy"" appendSubject=""dd-MM-yyyy"" /></reports>"))
        ClickNode("reports", "Sales")
        ' Only the file-name date box is cleared; the subject box stays ticked.
        form.chkReportNameAppendDate.Checked = False
        Answering(Sub() form.btnSaveReport.PerformClick())
        ' After the save, the file-name date is stored empty and the subject keeps dd-MM-yyyy.
        Assert.Contains("appendFileName="""" appendSubject=""dd-MM-yyyy""", File.ReadAllText(ConfigPath))
        ClickNode("reports", "Weekly")
        ' Selecting Weekly and then Sales again refills the tab from the stored report, so the
        ' boxes checked next show the saved state, not leftover clicks.
        ClickNode("reports", "Sales")
        Assert.False(form.chkReportNameAppendDate.Checked)
        Assert.True(form.chkReportSubjectAppendDate.Checked)
        form.bntRun.PerformClick()
        ' With no date to append, the run writes the file as Sales.xls.
        Assert.True(File.Exists(Path.Combine(ReportPath, "Sales.xls")))
    End Sub
End Class
