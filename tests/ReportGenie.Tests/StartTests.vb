''' <summary>Starting ReportGenie, and its own copy of the system-menu jobs.</summary>
Public Class StartTests
    Inherits Fixture

    <Fact>
    Public Sub FirstStartCreatesTheConfigurationAndLogAtTheDefaultPaths()
        ' The two default files next to the program's assembly are deleted and both path settings
        ' are blanked, so Open has to create the files there.
        Dim folder As String = Path.GetDirectoryName(GetType(ReportGenie.Main).Assembly.Location)
        File.Delete(Path.Combine(folder, "config.xml"))
        File.Delete(Path.Combine(folder, "genie.log"))
        ReportGenie.My.MySettings.Default.configPath = ""
        ReportGenie.My.MySettings.Default.logPath = ""
        Open()
        Assert.True(File.Exists(Path.Combine(folder, "config.xml")))
        Assert.True(File.Exists(Path.Combine(folder, "genie.log")))
        ' A fresh configuration still gives the tree its three root nodes, with nothing under
        ' connections or reports.
        Assert.Equal({"configuration", "connections", "reports"}, form.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
        Assert.Empty(Node("connections").Nodes)
        Assert.Empty(Node("reports").Nodes)
    End Sub

    <Fact>
    Public Sub StartShowsTheSavedConfigurationInTheTree()
        ' The tree mirrors the saved configuration: the connections, the reports, and each
        ' report's statements under it.
        Open(SalesConfig())
        Assert.Equal({"Sales DB"}, Children("connections"))
        Assert.Equal({"Sales"}, Children("reports"))
        Assert.Equal({"Notes", "Totals"}, Children("reports", "Sales"))
    End Sub

    <Fact>
    Public Sub StartAddsItsItemsToTheSystemMenu()
        Open()
        ' The system-menu checks live in SharedJobs, so both programs are held to the same menu
        ' and the same behaviour.
        AssertStartMenu(form)
    End Sub

    <Fact>
    Public Sub AlwaysOnTopTogglesTopMostAndItsCheck()
        Open()
        AssertAlwaysOnTop(form)
    End Sub

    <Fact>
    Public Sub TransparencySetsOpacityAndMovesTheCheck()
        Open()
        AssertTransparency(form)
    End Sub

    <Fact>
    Public Sub PrioritySetsTheProcessPriorityAndMovesTheCheck()
        Open()
        AssertPriority(form)
    End Sub

    <Fact>
    Public Sub ScreenshotSavesTheWindowUnderTheFirstUnusedNumber()
        Open()
        AssertScreenshot(form)
    End Sub

    <Fact>
    Public Sub MinimizeToTrayHidesTheFormAndItsTrayMenuOpensAndCloses()
        Open()
        AssertMinimizeToTray(form)
    End Sub
End Class
