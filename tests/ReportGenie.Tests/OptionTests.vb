''' <summary>The options tab, and the help, about, connection help, register and schedule screens.</summary>
Public Class OptionTests
    Inherits Fixture

    ''' <summary>
    ''' Shorthand for the program's default settings, shared with the form.
    ''' </summary>
    Private ReadOnly Property Settings As ReportGenie.My.MySettings
        Get
            Return ReportGenie.My.MySettings.Default
        End Get
    End Property

    <Fact>
    Public Sub SaveKeepsTheOptionsAndCancelPutsTheSavedOnesBack()
        Open()
        Show(form.TabOption)
        ' Paths inside the test's folder, so whatever saving creates stays there.
        form.txtLogPath.Text = Path.Combine(work, "other.log")
        form.txtReportPath.Text = Path.Combine(work, "out")
        form.RbMailSettingSMTP.Checked = True
        form.txtMailServer.Text = "127.0.0.1"
        form.txtMailUser.Text = "robot"
        form.txtMailPassword.Text = "secret"
        form.txtSMTPFrom.Text = "robot@example.com"
        form.txtSMTPPort.Text = "2525"
        form.bntSaveOption.PerformClick()
        ' Reload reads the stored values again, so the assertion checks what save persisted, not
        ' only the values held in memory.
        Settings.Reload()
        Assert.Equal({Path.Combine(work, "other.log"), Path.Combine(work, "out"), ConfigPath, "smtp", "127.0.0.1", "robot", "secret", "robot@example.com", "2525"},
                     {Settings.logPath, Settings.reportPath, Settings.configPath, Settings.Mail_Setting, Settings.Mail_Server, Settings.Mail_User, Settings.Mail_Password, Settings.Mail_SMTP_From, Settings.Mail_SMTP_Port})
        ' Saving creates the new log file.
        Assert.True(File.Exists(Path.Combine(work, "other.log")))
        form.txtMailServer.Text = "mail.example.com"
        form.RbMailSettingExchange.Checked = True
        ' Cancel must restore both the server text and the SMTP radio choice to the saved values.
        form.bntSaveCancelOption.PerformClick()
        Assert.Equal("127.0.0.1", form.txtMailServer.Text)
        Assert.True(form.RbMailSettingSMTP.Checked)
        ' With an empty report path, save falls back to the program's folder plus "\reports", the
        ' backslash written literally.
        form.txtReportPath.Text = ""
        form.bntSaveOption.PerformClick()
        Assert.Equal(ReportGenie.My.Application.Info.DirectoryPath & "\reports", Settings.reportPath)
    End Sub

    <Fact>
    Public Sub LeavingTheMailBoxesChecksThemAndTheMailSettingShowsTheSMTPBox()
        Open()
        Show(form.TabOption)
        form.RbMailSettingSMTP.Checked = True
        Assert.True(form.GroupSMTP.Visible)
        form.txtSMTPPort.Text = "2525"
        ' An address with no dot after "@" is rejected when focus leaves the box, and the box is
        ' cleared.
        form.txtSMTPFrom.Text = "robot@example"
        Assert.Equal({"Email address is invalid. Please enter full email address."}, Answering(Sub() Leave(form.txtSMTPFrom, form.txtSMTPPort)))
        Assert.Equal("", form.txtSMTPFrom.Text)
        form.txtSMTPFrom.Text = "robot@example.com"
        ' A port that is not a number is rejected and reset to 25.
        form.txtSMTPPort.Text = "smtp"
        Assert.Equal({"Port has to be a number. Please enter a valid port number."}, Answering(Sub() Leave(form.txtSMTPPort, form.txtMailServer)))
        Assert.Equal("25", form.txtSMTPPort.Text)
        ' Choosing Exchange hides the SMTP group again.
        form.RbMailSettingExchange.Checked = True
        Assert.False(form.GroupSMTP.Visible)
    End Sub

    <Fact>
    Public Sub BrowseButtonsFillTheirBoxesFromTheDialogs()
        Open()
        Show(form.TabOption)
        ' Created so the dialogs are answered with names of existing files.
        File.WriteAllText(Path.Combine(work, "other.xml"), "")
        File.WriteAllText(Path.Combine(work, "other.log"), "")
        Answering(Sub() form.bntBrowseConfig.PerformClick(), "=" & Path.Combine(work, "other.xml"))
        Assert.Equal(Path.Combine(work, "other.xml"), form.txtConfigPath.Text)
        Answering(Sub() form.bntBrowseLog.PerformClick(), "=" & Path.Combine(work, "other.log"))
        Assert.Equal(Path.Combine(work, "other.log"), form.txtLogPath.Text)
        ' A folder answer goes through the FolderBrowserDialog branch of Answering.
        Answering(Sub() form.bntBrowseReport.PerformClick(), "=" & work)
        Assert.Equal(work, form.txtReportPath.Text)
    End Sub

    <Fact>
    Public Sub ViewButtonsOpenTheFilesAndTheReportFolder()
        Open(SalesConfig())
        Show(form.TabOption)
        File.WriteAllText(LogPath, "log line" & vbLf)
        ' Output captures the standard output of the viewer the button starts, so the file's
        ' contents must appear there.
        Assert.Contains("log line", Output(Sub() form.bntViewLog.PerformClick()))
        Assert.Contains("<connection name=""Sales DB""", Output(Sub() form.bntViewConfig.PerformClick()))
        Directory.CreateDirectory(ReportPath)
        File.WriteAllText(Path.Combine(ReportPath, "Sales.xls"), "")
        ' A file in the program's own reports folder too: the listing must include both it and the
        ' configured folder's file.
        Dim programReports As String = Path.Combine(ReportGenie.My.Application.Info.DirectoryPath, "reports")
        Directory.CreateDirectory(programReports)
        File.WriteAllText(Path.Combine(programReports, "program.xls"), "")
        Dim listing As String = Output(Sub() form.bntBrwoseReport.PerformClick())
        Assert.Contains("Sales.xls", listing)
        Assert.Contains("program.xls", listing)
    End Sub

    <Fact>
    Public Sub ClearLogEmptiesTheLog()
        Open()
        Show(form.TabOption)
        File.WriteAllText(LogPath, "log line" & vbLf)
        form.bntClearLog.PerformClick()
        Assert.Equal(0, New FileInfo(LogPath).Length)
    End Sub

    <Fact>
    Public Sub AWrongRegistrationIsRefusedAndChangesNoSetting()
        Open()
        ' Registration is cleared first, so the final check shows the refused attempt stored
        ' nothing.
        Settings.RegisterEmail = ""
        Settings.RegisterCode = ""
        Show(form.TabHelp)
        ' The panel is made visible directly instead of through a button.
        form.PanelRegister.Visible = True
        form.txtRegisterEmail.Text = "me@example.com"
        form.txtRegisterCode.Text = "1234"
        Assert.Equal({"Sorry, make sure you have entered correct information"}, Answering(Sub() form.bntRegister.PerformClick()))
        Assert.Equal({"", ""}, {Settings.RegisterEmail, Settings.RegisterCode})
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramsTitleProductVersionAndCopyright()
        Open()
        ' "Close" answers the About dialog. Its single text splits on " | " into the title and the
        ' label texts, as DialogText builds it.
        Dim said As List(Of String) = Answering(Sub() form.btnAbout.PerformClick(), "Close")
        Assert.Equal({"About ReportGenie", "Copyright: FenbeNo ", "Version: 1.0.0.0", "Product: ReportGenie"}, said.Single.Split({" | "}, StringSplitOptions.None))
        ' Closing only hides About, and the check is that it is no longer visible.
        Assert.False(ReportGenie.My.MyProject.Forms.About.Visible)
    End Sub

    <Fact>
    Public Sub ConnectionHelpHasATabPerDatabaseAndPickingOneShowsIt()
        Open()
        Dim titles As String() = Nothing
        Dim shown As String = Nothing
        ' The Action looks inside the help dialog, then Answering closes it.
        Answering(Sub() form.btnConnHelp.PerformClick(), New Action(Of Form)(
            Sub(help)
                Dim tabs As TabControl = CType(help, ConnHelp).TabControl
                titles = tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray
                ' Index 11 is the last of the twelve tabs.
                tabs.SelectedIndex = 11
                shown = tabs.SelectedTab.Text
            End Sub))
        Assert.Equal(12, titles.Length)
        Assert.Equal("SQL Server", titles.First)
        Assert.Equal("Sybase", titles.Last)
        Assert.Equal("Sybase", shown)
    End Sub

    <Fact>
    Public Sub ScheduleOpensAddScheduledTaskAndTheProgramGoesOn()
        Open()
        Show(form.TabReport)
        Dim said As List(Of String) = Nothing
        ' Output wraps Answering, so the message box is answered while the standard output of the
        ' program started is captured.
        Dim printed As String = Output(Sub() said = Answering(Sub() form.bntSchedule.PerformClick()))
        Assert.Equal({"To schedule a report to run at a specific time, add the execution path of the program and append the qouble-quoted report name as a parameter."}, said)
        Assert.Contains("Add Scheduled Task: Open", printed)
        ' Scheduling must not close the main window.
        Assert.False(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub NavigationButtonsSelectTheirTabs()
        Open()
        form.btnOption.PerformClick()
        Assert.Same(form.TabOption, form.Tab.SelectedTab)
        form.bntHelp.PerformClick()
        Assert.Same(form.TabHelp, form.Tab.SelectedTab)
        form.btnReports.PerformClick()
        Assert.Same(form.TabReportConfig, form.Tab.SelectedTab)
    End Sub

    <Fact>
    Public Sub TheHelpTextStandsOnceAfterTheOptionsAreSaved()
        Open()
        ' The help text at startup, the reference for the check after saving and cancelling.
        Dim atStart As String = form.txtRegister.Text
        Show(form.TabOption)
        form.bntSaveOption.PerformClick()
        form.bntSaveCancelOption.PerformClick()
        Assert.Equal(atStart, form.txtRegister.Text)
        ' Split yields one more part than the phrase has occurrences, so after Skip(1) Single
        ' demands exactly one. Two occurrences would give three parts, two after skipping, and
        ' fail.
        Assert.Single(Split(form.txtRegister.Text, "It does only one thing.").Skip(1))
    End Sub

    <Fact>
    Public Sub TabGoesAlongARowFromTheBoxToItsButtons()
        Open()
        ' Tab from a path box must go to its browse button, and from the code box to the register
        ' button.
        Assert.Same(form.bntBrowseLog, form.GetNextControl(form.txtLogPath, True))
        Assert.Same(form.bntRegister, form.GetNextControl(form.txtRegisterCode, True))
    End Sub
End Class
