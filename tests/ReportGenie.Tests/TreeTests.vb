''' <summary>The configuration tree: node clicks, sort, reload, tab switches, saving on close.</summary>
Public Class TreeTests
    Inherits Fixture

    <Fact>
    Public Sub ClickingANodeFillsItsTabAndEnablesRunForReportsAndStatements()
        ' Each click selects the tab that matches the node and fills it from the stored item. Run
        ' is enabled only for report and statement nodes.
        Open(SalesConfig())
        ClickNode("connections", "Sales DB")
        Assert.Same(form.TabConnection, form.TabConfig.SelectedTab)
        ' Database() is the connection string expected for Sales DB.
        Assert.Equal({"Sales DB", "ODBC", Database()}, {form.txtConnName.Text, form.cboConnDriver.Text, form.txtConnStr.Text})
        Assert.False(form.bntRun.Enabled)
        ClickNode("reports", "Sales")
        Assert.Same(form.TabReport, form.TabConfig.SelectedTab)
        Assert.Equal({"Sales", "a@example.com;b@example.com", "Sales report", "EXCEL"}, {form.txtReportName.Text, form.txtReportEmail.Text, form.txtReportSubject.Text, form.cboReportFormat.Text})
        Assert.True(form.bntRun.Enabled)
        ClickNode("reports", "Sales", "Notes")
        Assert.Same(form.TabSQL, form.TabConfig.SelectedTab)
        Assert.Equal({"Notes", "Sales DB", "Sales", "SELECT region, note FROM sales ORDER BY region"}, {form.txtSQLName.Text, form.cboSQLConnection.Text, form.cboSQLReport.Text, form.txtSQLsql.Text})
        Assert.True(form.bntRun.Enabled)
        ' Clicking the reports root clears the report fields and disables Run again.
        ClickNode("reports")
        Assert.Equal("", form.txtReportName.Text)
        Assert.False(form.bntRun.Enabled)
    End Sub

    <Fact>
    Public Sub SortOrdersByTextAndUnsortByName()
        Open(SalesConfig().Replace("</reports>", "<report name=""Alpha"" format=""EXCEL"" active=""True"" /></reports>"))
        ' The first click sorts both levels by text and turns the button into Unsort. The second
        ' click restores the earlier order: Sales before Alpha, and Totals before Notes.
        form.btnSort.PerformClick()
        Assert.Equal("Unsort", form.btnSort.Text)
        Assert.Equal({"Alpha", "Sales"}, Node("reports").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"Notes", "Totals"}, Node("reports", "Sales").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        form.btnSort.PerformClick()
        Assert.Equal("Sort", form.btnSort.Text)
        Assert.Equal({"Sales", "Alpha"}, Node("reports").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"Totals", "Notes"}, Node("reports", "Sales").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    <Fact>
    Public Sub ReloadDropsUnsavedEdits()
        Open(SalesConfig())
        ClickNode("reports", "Sales")
        ' Deleting changes only what is in memory; the file still holds Sales.
        Answering(Sub() form.bntDeleteReport.PerformClick(), "Yes")
        Assert.Empty(Node("reports").Nodes)
        ' Reload reads the file again, so the unsaved deletion is undone.
        form.btnReload.PerformClick()
        Assert.Equal({"Sales"}, Children("reports"))
    End Sub

    <Fact>
    Public Sub SwitchingTabsSelectsTheMatchingNodeOrStartsANewItem()
        Open(SalesConfig())
        ClickNode("reports", "Sales", "Totals")
        ' Showing the report tab while a statement is selected starts a new, empty report and
        ' moves the selection to the configuration root.
        Show(form.TabReport)
        Assert.Equal("", form.txtReportName.Text)
        Assert.Equal("configuration", form.TreeView1.SelectedNode.Name)
        ' Back on the SQL tab, the statement whose fields the tab still holds, Totals, is selected
        ' again.
        Show(form.TabSQL)
        Assert.Equal("Totals", form.TreeView1.SelectedNode.Text)
        Show(form.TabConnection)
        Assert.Equal("configuration", form.TreeView1.SelectedNode.Name)
        ' After an existing connection name is typed, leaving the tab and coming back selects the
        ' node with that name.
        form.txtConnName.Text = "Sales DB"
        Show(form.TabReport)
        Show(form.TabConnection)
        Assert.Equal("Sales DB", form.TreeView1.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowSavesTheConfiguration()
        Open(SalesConfig())
        ClickNode("reports", "Sales")
        ' The deletion is not written at once; the file keeps the report until the window closes
        ' and saves.
        Answering(Sub() form.bntDeleteReport.PerformClick(), "Yes")
        Assert.Contains("Sales report", File.ReadAllText(ConfigPath))
        form.Close()
        Assert.DoesNotContain("Sales report", File.ReadAllText(ConfigPath))
    End Sub
End Class
