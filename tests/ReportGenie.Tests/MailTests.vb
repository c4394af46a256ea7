Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' E-mail: through SMTP to a local SMTP server (Debian's aiosmtpd, keeping each message in a
''' Maildir), and through the MAPI stand-in's outbox (MAPI_OUTBOX) for the Exchange setting.
''' </summary>
Public Class MailTests
    Inherits Fixture

    ''' <summary>
    ''' The local SMTP server started by StartSmtp; Dispose kills it.
    ''' </summary>
    Private smtpd As Process
    ''' <summary>
    ''' Kept under the test's own folder, so each test sees only its own messages.
    ''' </summary>
    Private ReadOnly maildir As String = Path.Combine(work, "maildir")

    Private Sub StartSmtp()
        ' Port 0 lets the system pick a free port. The listener is stopped at once so the server
        ' can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' A Maildir needs tmp, new and cur. Delivered messages land in new, which Received reads.
        For Each folder As String In {"tmp", "new", "cur"}
            Directory.CreateDirectory(Path.Combine(maildir, folder))
        Next
        ' Runs python3's aiosmtpd module on the chosen port, with its Mailbox handler writing each
        ' message into maildir.
        smtpd = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & maildir) With {.UseShellExecute = False})
        Dim waited As Stopwatch = Stopwatch.StartNew
        ' Retries the connection every 100 ms until the server accepts. After 10 seconds the When
        ' filter no longer catches the SocketException, so it fails the test.
        Do
            Try
                Using client As New TcpClient("127.0.0.1", port)
                End Using
                Exit Do
            Catch ex As SocketException When waited.ElapsedMilliseconds < 10000
                Threading.Thread.Sleep(100)
            End Try
        Loop
        ' Points the program's shared default settings at the local server before the window is
        ' opened.
        With ReportGenie.My.MySettings.Default
            .Mail_Setting = "smtp"
            .Mail_Server = "127.0.0.1"
            .Mail_SMTP_Port = CStr(port)
            .Mail_SMTP_From = "genie@example.com"
            ' Mono's SmtpClient refuses default (Windows logon) credentials: a user and a
            ' password take the code's other branch, which the local server does not ask for.
            .Mail_User = "genie"
            .Mail_Password = "secret"
        End With
    End Sub

    Public Overrides Sub Dispose()
        ' The base Dispose closes the window, answering its dialogs, before the server is killed,
        ' so mail sent during the close can still arrive.
        MyBase.Dispose()
        If smtpd IsNot Nothing AndAlso Not smtpd.HasExited Then smtpd.Kill()
    End Sub

    ''' <summary>The messages that arrived: the SMTP server's, or the MAPI outbox's.</summary>
    Private Function Messages(ByVal folder As String) As String()
        ' A folder that was never created gives an empty array, so Assert.Empty holds when nothing
        ' was sent.
        If Not Directory.Exists(folder) Then Return {}
        Return Directory.GetFiles(folder).Select(Function(f) File.ReadAllText(f)).ToArray
    End Function

    Private Function Received() As String()
        Return Messages(Path.Combine(maildir, "new"))
    End Function

    Private Function Outbox() As String()
        Return Messages(Path.Combine(work, "outbox"))
    End Function

    ''' <summary>One message to both recipients, the subject with the date, the report's name
    ''' and date in the text, and the report's file attached.</summary>
    Private Sub AssertReportMessage(ByVal message As String)
        ' The recipients, separated by ";" in the configuration, must appear comma-separated in a
        ' single To header.
        Assert.Contains("To: a@example.com, b@example.com", message)
        ' The subject gets the date in dd-MM-yyyy appended directly, with no separator.
        Assert.Contains("Subject: Sales report" & Now.ToString("dd-MM-yyyy"), message)
        Assert.Contains("Sales   " & Now.ToString("dd-MM-yyyy"), message)
        ' The attachment's name is the report name, an underscore, the date and ".xls" for the
        ' EXCEL format.
        Assert.Contains("name=Sales_" & Now.ToString("dd-MM-yyyy") & ".xls", message)
    End Sub

    <Fact>
    Public Sub SmtpSendsOneMessageToEveryRecipientWithTheFileAttached()
        StartSmtp()
        Open(SalesConfig())
        Run("reports", "Sales")
        ' Single requires exactly one message for both recipients.
        AssertReportMessage(Received.Single)
        Assert.EndsWith(vbTab & "Success", File.ReadAllLines(LogPath).Last)
    End Sub

    <Fact>
    Public Sub SmtpInlineFormatsSendTheFileAsTheBody()
        StartSmtp()
        Open(SalesConfig(format:="INLINE TEXT (tab delimited)"))
        Run("reports", "Sales")
        ' The second run uses the rewritten configuration, loaded through the reload button.
        File.WriteAllText(ConfigPath, SalesConfig(format:="INLINE HTML (SMTP Only)"))
        form.btnReload.PerformClick()
        Run("reports", "Sales")
        ' Both runs delivered a message, each picked out by its content type.
        Dim text As String = Received.Single(Function(m) m.Contains("text/plain"))
        Assert.Contains("East" & vbTab & "10" & vbTab, text)
        ' The inline text format has no attachment.
        Assert.DoesNotContain("filename", text)
        Dim html As String = Received.Single(Function(m) m.Contains("text/html"))
        Assert.Contains("<td>East</td>", html)
    End Sub

    <Fact>
    Public Sub NoDataNoEmailSendsNothingWhenNoStatementHasRows()
        StartSmtp()
        ' No amount (10, 20, 30) exceeds 100, so both statements return no rows. The email option
        ' comes in through the extra attribute.
        Open(SalesConfig(extra:="emailOption=""no_data_no_email""").Replace("ORDER BY region", "WHERE amount > 100"))
        Run("reports", "Sales")
        Assert.Empty(Received)
        ' The run still ends with a success line, with nothing after "SUCCESS: ".
        Assert.EndsWith(vbTab & "SUCCESS: ", File.ReadAllLines(LogPath).Last)
    End Sub

    <Fact>
    Public Sub SmtpMistakesAreLogged()
        StartSmtp()
        ' The server name "ab" must be rejected and logged.
        ReportGenie.My.MySettings.Default.Mail_Server = "ab"
        Open(SalesConfig())
        Run("reports", "Sales")
        Assert.Contains(vbTab & "Invalid SMTP server: ab", Log)
        ReportGenie.My.MySettings.Default.Mail_Server = "127.0.0.1"
        ' A missing table makes the statements fail. Deleting the report folder removes the first
        ' run's file, so mailing finds no result file.
        File.WriteAllText(ConfigPath, SalesConfig().Replace("FROM sales", "FROM nowhere"))
        form.btnReload.PerformClick()
        Directory.Delete(ReportPath, True)
        Run("reports", "Sales")
        Assert.Contains(vbTab & "Email Failure: Result file has not been created.", Log)
        Assert.Empty(Received)
    End Sub

    <Fact>
    Public Sub ExchangeWritesOneMessageThroughMapi()
        ' Without StartSmtp the setting stays "exchange", and messages go to the folder named by
        ' MAPI_OUTBOX.
        Open(SalesConfig())
        Run("reports", "Sales")
        AssertReportMessage(Outbox.Single)
    End Sub

    <Fact>
    Public Sub ExchangeLogsARecipientThatDoesNotResolveAndSendsNothing()
        ' "nobody" is not a full address. The whole message must be dropped, not only that one
        ' recipient.
        Open(SalesConfig(emails:="a@example.com;nobody"))
        Run("reports", "Sales")
        Assert.Contains(vbTab & "Email Failure: ", Log)
        Assert.Empty(Outbox)
    End Sub

    <Fact>
    Public Sub TestEmailSendsTheLogToTheAddressTyped()
        StartSmtp()
        Open()
        Show(form.TabOption)
        Assert.Equal({"Email Test | Please enter the email address for test", "Test email sent"}, Answering(Sub() form.BtnTestEmail.PerformClick(), "=someone@example.com"))
        Assert.Contains("Subject: Test", Received.Single)
        ' The test email attaches the log file.
        Assert.Contains("name=genie.log", Received.Single)
        ' Switching to Exchange without saving sends the next test email through the outbox.
        form.RbMailSettingExchange.Checked = True
        Assert.Equal("Test email sent", Answering(Sub() form.BtnTestEmail.PerformClick(), "=someone@example.com").Last)
        Assert.Contains("To: someone@example.com", Outbox.Single)
        ' "=" submits an empty address, which must end in the settings error.
        Assert.StartsWith("Your email setting is not correct, ", Answering(Sub() form.BtnTestEmail.PerformClick(), "=").Last)
    End Sub

    <Fact>
    Public Sub ExchangeAttachesAnXmlSpreadsheetReport()
        Open(SalesConfig(format:="XML Spreadsheet"))
        Run("reports", "Sales")
        Assert.Contains("name=Sales_" & Now.ToString("dd-MM-yyyy") & ".xls", Outbox.Single)
    End Sub

    <Fact>
    Public Sub ATestEmailLeavesTheLogFreeForTheNextReportRun()
        StartSmtp()
        Open(SalesConfig(emails:=""))
        Show(form.TabOption)
        Answering(Sub() form.BtnTestEmail.PerformClick(), "=someone@example.com")
        ' and one that fails, its server gone
        smtpd.Kill()
        smtpd.WaitForExit()
        Assert.StartsWith("Your email setting is not correct, ", Answering(Sub() form.BtnTestEmail.PerformClick(), "=someone@example.com").Last)
        form.btnReports.PerformClick()
        Run("reports", "Sales")
        ' After a successful and a failed test email, the report run must still log its start and
        ' write its file.
        Assert.Contains(vbTab & "Report Start:", Log)
        Assert.True(File.Exists(Path.Combine(ReportPath, "Sales_" & Now.ToString("dd-MM-yyyy") & ".xls")))
    End Sub
End Class
