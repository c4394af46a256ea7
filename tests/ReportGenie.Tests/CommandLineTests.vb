''' <summary>
''' ReportGenie started with a report's name, as its own process on the display that has a window
''' manager (WM_DISPLAY), since the run starts from Form.Activated. It has a HOME of its own, so its
''' settings are the defaults: the configuration, log and report folder beside the program, and
''' the Exchange mail setting, which the MAPI stand-in delivers into MAPI_OUTBOX.
''' </summary>
Public Class CommandLineTests
    Inherits Fixture

    Private ReadOnly program As String = Path.GetDirectoryName(New Uri(GetType(Main).Assembly.CodeBase).LocalPath)

    Public Sub New()
        File.Delete(Path.Combine(program, "genie.log"))
        If Directory.Exists(Path.Combine(program, "reports")) Then Directory.Delete(Path.Combine(program, "reports"), True)
    End Sub

    Private Sub Start(ByVal config As String, ByVal argument As String)
        File.WriteAllText(Path.Combine(program, "config.xml"), config)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(program, "ReportGenie.exe") & """ """ & argument & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("DISPLAY") = Environment.GetEnvironmentVariable("WM_DISPLAY")
        start.EnvironmentVariables("HOME") = Path.Combine(work, "home")
        Using run As Process = Process.Start(start)
            Assert.True(run.WaitForExit(60000), "the program did not close by itself")
        End Using
    End Sub

    Private Function ProgramLog() As String
        Return File.ReadAllText(Path.Combine(program, "genie.log"))
    End Function

    Private Function Exported() As String()
        If Not Directory.Exists(Path.Combine(program, "reports")) Then Return {}
        Return Directory.GetFiles(Path.Combine(program, "reports")).Select(Function(f) Path.GetFileName(f)).ToArray
    End Function

    <Fact>
    Public Sub AReportNameRunsThatReportWithEmailAndCloses()
        Start(SalesConfig(), "  sALES ")
        Assert.Equal({"Sales_" & Now.ToString("dd-MM-yyyy") & ".xls"}, Exported)
        Assert.Contains(vbTab & "Report Start:", ProgramLog)
        Assert.EndsWith(vbTab & "Success", File.ReadAllLines(Path.Combine(program, "genie.log")).Last)
        Assert.Contains("To: a@example.com, b@example.com", File.ReadAllText(Directory.GetFiles(Path.Combine(work, "outbox")).Single))
        Assert.Contains(vbLf & "  <connections>", File.ReadAllText(Path.Combine(program, "config.xml")))
    End Sub

    <Fact>
    Public Sub AnUnknownNameClosesWithoutRunningAnything()
        Start(SalesConfig(), "Nothing")
        Assert.DoesNotContain("Report Start:", ProgramLog)
        Assert.Empty(Exported)
    End Sub

    <Fact>
    Public Sub AReportThatIsNotActiveIsLoggedAndNotExported()
        Start(SalesConfig().Replace("active=""True"" appendFileName", "active=""False"" appendFileName"), "Sales")
        Assert.Contains("Sales" & vbTab & "Report not active: ", ProgramLog)
        Assert.DoesNotContain("Report Start:", ProgramLog)
        Assert.Empty(Exported)
    End Sub
End Class
