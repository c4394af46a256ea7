Imports System.Reflection
Imports System.Xml
Imports NPOI.HSSF.UserModel

''' <summary>Running statements and reports, and the exports they write.</summary>
Public Class RunTests
    Inherits Fixture

    ''' <summary>
    ''' Today's date in the dd-MM-yyyy form that reports append to their file names, used to build
    ''' names such as "Sales_" &amp; Today &amp; ".xls".
    ''' </summary>
    Private ReadOnly Property Today As String
        Get
            Return Now.ToString("dd-MM-yyyy")
        End Get
    End Property

    ''' <summary>Each sheet of a workbook as its rows, each row as its cells joined by "|".</summary>
    Private Function Sheets(ByVal file As String) As Dictionary(Of String, String())
        ' Opens the .xls with NPOI's HSSF reader and maps each sheet name to its rows. Each row's
        ' cells are read as strings and joined by "|"; for example, a header and three rows give
        ' {"region|amount", "East|10", ...}.
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim book As New HSSFWorkbook(stream)
            Dim result As New Dictionary(Of String, String())
            For i As Integer = 0 To book.NumberOfSheets - 1
                Dim sheet = book.GetSheetAt(i)
                ' LastRowNum is the zero-based index of the last row, and it is 0 both for an
                ' empty sheet and for a one-row sheet, so PhysicalNumberOfRows decides the count.
                ' Four rows give LastRowNum 3 and a range of 4; an empty sheet gives a range of 0.
                result(sheet.SheetName) = Enumerable.Range(0, sheet.LastRowNum + If(sheet.PhysicalNumberOfRows = 0, 0, 1)).Select(
                    Function(r) String.Join("|", sheet.GetRow(r).Cells.Select(Function(c) c.StringCellValue))).ToArray
            Next
            Return result
        End Using
    End Function

    ''' <summary>Whether the connection that the last run used is still open.</summary>
    Private Function ConnectionOpen() As Boolean
        ' Reads the form's private OdbcConn field by reflection. Any state other than Closed
        ' counts as open, so the run tests can check that the connection is closed both after
        ' success and after an error.
        Dim connection As OdbcConnection = CType(GetType(Main).GetField("OdbcConn", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), OdbcConnection)
        Return connection.State <> ConnectionState.Closed
    End Function

    <Fact>
    Public Sub RunOnAStatementShowsItsRowsEvenWhenNotActive()
        ' Totals is marked inactive here, yet running its own node still shows its three rows.
        Open(SalesConfig().Replace("<sql name=""Totals"" connection=""Sales DB"" active=""True"">", "<sql name=""Totals"" connection=""Sales DB"" active=""False"">"))
        Run("reports", "Sales", "Totals")
        Assert.Equal(3, form.DataGridView1.RowCount)
        ' Column 1 of row 2 is West's amount, 30.
        Assert.Equal("30", CStr(form.DataGridView1(1, 2).Value))
        Assert.Equal("You can now check the result in  Data Tab", form.statusbar.Text)
        Assert.False(ConnectionOpen)
    End Sub

    <Fact>
    Public Sub ABrokenStatementLeavesItsErrorInTheStatusBarAndResult()
        ' Notes is given a query on a table that is not there, so the run fails in the database.
        Open(SalesConfig().Replace("SELECT region, note FROM sales ORDER BY region", "SELECT nothing FROM nowhere"))
        Run("reports", "Sales", "Notes")
        Assert.StartsWith("SQL Error Notes ", form.statusbar.Text)
        ' The error is kept on the statement itself, in the report's sqls collection under its
        ' name, as well as in the status bar.
        Dim notes As sqlType = CType(CType(reports("Sales"), reportType).sqls("Notes"), sqlType)
        Assert.StartsWith("Database error:", notes.result)
        Assert.False(ConnectionOpen)
    End Sub

    <Fact>
    Public Sub RunOnAReportExportsEveryActiveStatementIntoOneWorkbook()
        Open(SalesConfig(emails:=""))
        Run("reports", "Sales")
        ' Running a report node writes one workbook named after the report, with today's date
        ' appended.
        Dim book As Dictionary(Of String, String()) = Sheets(Path.Combine(ReportPath, "Sales_" & Today & ".xls"))
        Assert.Equal({"region|amount", "East|10", "North|20", "West|30"}, book("Totals"))
        ' Each active statement gets a sheet named after it. An empty note comes back as an empty
        ' cell, hence "North|".
        Assert.Equal({"region|note", "East|firstline", "North|", "West|plain"}, book("Notes"))
        ' Beside the two statement sheets, the workbook keeps a Sheet1.
        Assert.Equal({"Notes", "Sheet1", "Totals"}, book.Keys.OrderBy(Function(k) k))
        ' Blank lines are dropped so that the first and last entries are the report's start and
        ' finish lines.
        Dim lines As String() = File.ReadAllLines(LogPath).Where(Function(l) l <> "").ToArray
        Assert.EndsWith("Sales" & vbTab & "Report Start:", lines(0))
        ' There is one "Export to Excel DONE" line for each of the two statements.
        Assert.Equal(2, lines.Count(Function(l) l.Contains("Export to Excel DONE -")))
        Assert.EndsWith("Sales" & vbTab & "SUCCESS: ", lines.Last)
    End Sub

    <Fact>
    Public Sub TheReportTestButtonRunsItUnderItsPlainNameWhenNoDateIsAppended()
        ' With appendFileName empty, the file is written as Sales.xls.
        Open(SalesConfig(emails:="").Replace("appendFileName=""dd-MM-yyyy""", "appendFileName="""""))
        ClickNode("reports", "Sales")
        Assert.Equal({"Testing Run of report: Sales", "Report test run finishes without errror."}, Answering(Sub() form.btnReportTest.PerformClick()))
        Assert.Equal({"Notes", "Sheet1", "Totals"}, Sheets(Path.Combine(ReportPath, "Sales.xls")).Keys.OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub TheOtherFormatsWriteTheirFiles()
        Dim files As New Dictionary(Of String, String) From {
            {"XML Spreadsheet", "Sales_" & Today & ".xls"}, {"TEXT (semicolon delimited)", "Sales_" & Today & ".txt"}, {"HTML Attachment", "Sales_" & Today & ".htm"}}
        Open()
        For Each format As String In files.Keys
            ' Each pass rewrites the file with the next format. The entities in the config decode
            ' to "& <co>", so every region value carries characters that each writer must escape
            ' in its own way.
            File.WriteAllText(ConfigPath, SalesConfig(format, emails:="").Replace("SELECT region, amount FROM", "SELECT region || ' &amp; &lt;co&gt;' AS region, amount FROM"))
            ' Reload is needed because the form read the file once at Open.
            form.btnReload.PerformClick()
            Run("reports", "Sales")
        Next
        Dim xml As String = File.ReadAllText(Path.Combine(ReportPath, files("XML Spreadsheet")))
        ' Splitting on the element start and subtracting one counts the worksheets: two, one per
        ' statement, with no Sheet1 in this format.
        Assert.Equal(2, xml.Split({"<Worksheet ss:Name="}, StringSplitOptions.None).Length - 1)
        Assert.Contains("<Worksheet ss:Name='Notes'><Table>", xml)
        Assert.Contains("<Cell><Data ss:Type='String'>firstline</Data></Cell>", xml)
        Dim workbook As New XmlDocument
        ' Loading the export as an XmlDocument proves that the escaped characters kept it
        ' well-formed. Its text then gives back "East & <co>" unescaped.
        workbook.LoadXml(xml)
        Assert.Contains("East & <co>", workbook.InnerText)
        ' The semicolon file starts each statement's block with its name, then the header and the
        ' rows, each line ending with a separator. Characters are written unescaped.
        Assert.Contains(String.Join(Environment.NewLine, {"Totals", "region;amount;", "East & <co>;10;", "North & <co>;20;", "West & <co>;30;", ""}), File.ReadAllText(Path.Combine(ReportPath, files("TEXT (semicolon delimited)"))))
        ' An empty note is written as a single space between the separators.
        Assert.Contains("North; ;", File.ReadAllText(Path.Combine(ReportPath, files("TEXT (semicolon delimited)"))))
        Dim html As String = File.ReadAllText(Path.Combine(ReportPath, files("HTML Attachment")))
        Assert.Equal(2, html.Split({"<table border='1'>"}, StringSplitOptions.None).Length - 1)
        ' In HTML an empty cell becomes &nbsp; and the text is entity-escaped.
        Assert.Contains("<tr><td>North</td><td>&nbsp;</td></tr>", html)
        Assert.Contains("<tr><td>East &amp; &lt;co&gt;</td><td>10</td></tr>", html)
    End Sub

    <Fact>
    Public Sub ExportOnTheDataTabWritesTheGridToTheChosenFile()
        Open(SalesConfig())
        Run("reports", "Sales", "Totals")
        Show(form.TabData)
        ' Cancelling the save dialog writes no file at all.
        Answering(Sub() form.btnExport.PerformClick(), "Cancel")
        Assert.Empty(Directory.GetFiles(work, "*.xls"))
        ' The second answer supplies the file path, and the grid is written there as a sheet named
        ' "Mannual Export".
        Answering(Sub() form.btnExport.PerformClick(), "=" & Path.Combine(work, "manual.xls"))
        Assert.Equal({"region|amount", "East|10", "North|20", "West|30"}, Sheets(Path.Combine(work, "manual.xls"))("Mannual Export"))
    End Sub

    <Fact>
    Public Sub AStatementNamedLikeASheetOfTheWorkbookGetsASheetOfItsOwn()
        ' Renaming Totals to Sheet1 makes it clash with the workbook's own Sheet1, so it is
        ' written as Sheet1_1.
        Open(SalesConfig(emails:="").Replace("<sql name=""Totals""", "<sql name=""Sheet1"""))
        Run("reports", "Sales")
        Assert.Equal({"region|amount", "East|10", "North|20", "West|30"}, Sheets(Path.Combine(ReportPath, "Sales_" & Today & ".xls"))("Sheet1_1"))
        ' Excel's sheet names hold at most 31 characters.
        File.WriteAllText(ConfigPath, SalesConfig(emails:="").Replace("""Totals""", """Totals of every region in the sales table""").Replace("""Notes""", """Totals of every region in the sales notes"""))
        ' Reload picks up the rewritten file before the second run.
        form.btnReload.PerformClick()
        Run("reports", "Sales")
        ' Ordinal order keeps the result independent of culture. A space sorts before an
        ' underscore, so the "_1" name comes last.
        Assert.Equal({"Sheet1", "Totals of every region in the s", "Totals of every region in the_1"}, Sheets(Path.Combine(ReportPath, "Sales_" & Today & ".xls")).Keys.OrderBy(Function(k) k, StringComparer.Ordinal))
    End Sub
End Class
