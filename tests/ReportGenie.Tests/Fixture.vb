Imports System.Reflection
Imports ReportGenie

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a folder of its own, with the program's settings pointed at a configuration
''' file, a log and a report folder inside it, and opens the program's main window as the program
''' does (its default instance).
''' </summary>
Public MustInherit Class Fixture
    Implements IDisposable

    Protected ReadOnly work As String = Path.Combine(Path.GetTempPath, "rg-" & Guid.NewGuid.ToString("N"))
    Protected form As Main

    Protected ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(work, "config.xml")
        End Get
    End Property

    Protected ReadOnly Property LogPath As String
        Get
            Return Path.Combine(work, "genie.log")
        End Get
    End Property

    Protected ReadOnly Property ReportPath As String
        Get
            Return Path.Combine(work, "reports")
        End Get
    End Property

    Protected Sub New()
        Directory.CreateDirectory(work)
        With ReportGenie.My.MySettings.Default
            .configPath = ConfigPath
            .logPath = LogPath
            .reportPath = ReportPath
            .Mail_Setting = "exchange"
            .Mail_Server = ""
            .Mail_User = ""
            .Mail_Password = ""
            .Mail_SMTP_From = ""
            .Mail_SMTP_Port = ""
        End With
        Environment.SetEnvironmentVariable("MAPI_OUTBOX", Path.Combine(work, "outbox"))
    End Sub

    ''' <summary>Opens the main window, which reads the configuration file.</summary>
    Protected Sub Open(Optional ByVal config As String = Nothing)
        If config IsNot Nothing Then File.WriteAllText(ConfigPath, config)
        form = ReportGenie.My.MyProject.Forms.Main
        Application.DoEvents()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing AndAlso Not form.IsDisposed Then Answering(Sub() form.Close())
        Application.DoEvents()
    End Sub

    ''' <summary>A configuration with the connection "Sales DB" to the test's SQLite database and
    ''' the report "Sales" with the statements "Totals" and "Notes".</summary>
    Protected Function SalesConfig(Optional ByVal format As String = "EXCEL", Optional ByVal emails As String = "a@example.com;b@example.com", Optional ByVal extra As String = "") As String
        Return "<configuration><connections><connection name=""Sales DB"" driver=""ODBC"" encrypted=""False"">" & Database() & "</connection></connections><reports>" &
            "<report name=""Sales"" emails=""" & emails & """ subject=""Sales report"" format=""" & format & """ active=""True"" appendFileName=""dd-MM-yyyy"" appendSubject=""dd-MM-yyyy"" " & extra & ">" &
            "<sql name=""Totals"" connection=""Sales DB"" active=""True"">SELECT region, amount FROM sales ORDER BY region</sql>" &
            "<sql name=""Notes"" connection=""Sales DB"" active=""True"">SELECT region, note FROM sales ORDER BY region</sql></report></reports></configuration>"
    End Function

    ''' <summary>An SQLite database reached through ODBC, with a table "sales" of three rows, one
    ''' with a NULL note and one whose note holds a line feed; returns its connection string.</summary>
    Protected Function Database() As String
        Dim connection As String = "Driver={SQLite3};Database=" & Path.Combine(work, "sales.db")
        If File.Exists(Path.Combine(work, "sales.db")) Then Return connection
        Using conn As New OdbcConnection(connection)
            conn.Open()
            Using create As New OdbcCommand("CREATE TABLE sales (region TEXT, amount INTEGER, note TEXT)", conn)
                create.ExecuteNonQuery()
            End Using
            For Each row As Object() In {New Object() {"East", 10, "first" & vbLf & "line"}, New Object() {"North", 20, DBNull.Value}, New Object() {"West", 30, "plain"}}
                Using insert As New OdbcCommand("INSERT INTO sales VALUES (?, ?, ?)", conn)
                    For Each value As Object In row
                        insert.Parameters.AddWithValue("p", value)
                    Next
                    insert.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return connection
    End Function

    Protected Function Node(ByVal ParamArray path As String()) As TreeNode
        Dim nodes As TreeNodeCollection = form.TreeView1.Nodes
        Dim found As TreeNode = Nothing
        For Each text As String In path
            found = nodes.Cast(Of TreeNode).First(Function(n) n.Text = text OrElse n.Name = text)
            nodes = found.Nodes
        Next
        Return found
    End Function

    ''' <summary>Brings a tab page to the front, as a click on its tab (and its parents') does.</summary>
    Protected Sub Show(ByVal page As TabPage)
        Dim control As Control = page
        Do While control IsNot Nothing
            If TypeOf control Is TabPage Then CType(control.Parent, TabControl).SelectedTab = CType(control, TabPage)
            control = control.Parent
        Loop
        Application.DoEvents()
    End Sub

    ''' <summary>Moves the focus into a box and out again, as a user leaving it does.</summary>
    Protected Sub Leave(ByVal box As Control, ByVal nextBox As Control)
        box.Focus()
        nextBox.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a tree node as the user does.</summary>
    Protected Sub ClickNode(ByVal ParamArray path As String())
        Dim target As TreeNode = Node(path)
        Dim raise As MethodInfo = GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        raise.Invoke(form.TreeView1, {New TreeNodeMouseClickEventArgs(target, MouseButtons.Left, 1, 0, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a report's or a statement's node, then Run.</summary>
    Protected Sub Run(ByVal ParamArray path As String())
        ClickNode(path)
        form.bntRun.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The texts under a tree node.</summary>
    Protected Function Children(ByVal ParamArray path As String()) As String()
        Return Node(path).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray
    End Function

    Protected Function Log() As String
        Return File.ReadAllText(LogPath)
    End Function

    ''' <summary>
    ''' Runs a step that opens modal dialogs (MsgBox, InputBox, the file dialogs, the program's own
    ''' dialogs) and answers them in turn as a user would: "OK", "Yes", "No", "Close" or "Cancel"
    ''' clicks that button; "=text" types the text into the dialog's box (an InputBox's answer, a
    ''' file dialog's file name) and accepts it; an Action(Of Form) looks at the dialog and closes
    ''' it. Returns what each dialog said: a message box its message, any other dialog its title
    ''' and labels.
    ''' </summary>
    Protected Shared Function Answering(ByVal action As Action, ByVal ParamArray answers As Object()) As List(Of String)
        Dim said As New List(Of String)
        Dim pending As New Queue(Of Object)(answers)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                    If dialog.Modal AndAlso dialog.Visible AndAlso answered.Add(dialog) Then
                        said.Add(DialogText(dialog))
                        Respond(dialog, If(pending.Count > 0, pending.Dequeue, "OK"))
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
            Application.DoEvents()
        Finally
            timer.Dispose()
        End Try
        Return said
    End Function

    Private Shared Function DialogText(ByVal dialog As Form) As String
        Dim message As FieldInfo = dialog.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If message IsNot Nothing Then Return CStr(message.GetValue(dialog))
        Return String.Join(" | ", {dialog.Text}.Concat(Descendants(dialog).OfType(Of Label).Select(Function(l) l.Text)))
    End Function

    Private Shared Sub Respond(ByVal dialog As Form, ByVal reply As Object)
        If TypeOf reply Is Action(Of Form) Then
            CType(reply, Action(Of Form))(dialog)
            dialog.Close()
            Return
        End If
        Dim answer As String = CStr(reply)
        Dim owner As FieldInfo = dialog.GetType.GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim fileDialog As Object = If(owner Is Nothing, Nothing, owner.GetValue(dialog))
        If answer.StartsWith("=") AndAlso TypeOf fileDialog Is FolderBrowserDialog Then
            CType(fileDialog, FolderBrowserDialog).SelectedPath = answer.Substring(1)
            PrivateField(Of Button)(fileDialog, "okButton").PerformClick()
        ElseIf answer.StartsWith("=") AndAlso TypeOf fileDialog Is FileDialog Then
            PrivateField(Of ComboBox)(fileDialog, "fileNameComboBox").Text = answer.Substring(1)
            PrivateField(Of Button)(fileDialog, "openSaveButton").PerformClick()
        ElseIf answer.StartsWith("=") Then
            Descendants(dialog).OfType(Of TextBox).First.Text = answer.Substring(1)
            Descendants(dialog).OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
        ElseIf answer = "Cancel" AndAlso fileDialog IsNot Nothing Then
            PrivateField(Of Button)(fileDialog, "cancelButton").PerformClick()
        Else
            Descendants(dialog).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
        End If
    End Sub

    Private Shared Function PrivateField(Of T)(ByVal target As Object, ByVal name As String) As T
        Dim type As Type = target.GetType
        Do While type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic) Is Nothing
            type = type.BaseType
        Loop
        Return CType(type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target), T)
    End Function

    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer

    ''' <summary>What a step writes on standard output, its own and that of the programs it
    ''' starts (waiting up to five seconds for them to write).</summary>
    Protected Function Output(ByVal action As Action) As String
        Dim file As String = Path.Combine(work, "stdout-" & Guid.NewGuid.ToString("N"))
        Dim console As New StringWriter
        Dim saved As TextWriter = System.Console.Out
        Dim stdout As Integer = dup(1)
        Using stream As New FileStream(file, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            dup2(stream.SafeFileHandle.DangerousGetHandle.ToInt32, 1)
            System.Console.SetOut(console)
            Try
                action()
                Dim waited As New Stopwatch
                waited.Start()
                Do While New FileInfo(file).Length = 0 AndAlso console.ToString = "" AndAlso waited.ElapsedMilliseconds < 5000
                    Threading.Thread.Sleep(100)
                Loop
                Threading.Thread.Sleep(200)
            Finally
                System.Console.SetOut(saved)
                dup2(stdout, 1)
            End Try
        End Using
        Return console.ToString & IO.File.ReadAllText(file)
    End Function

    Private Shared Iterator Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandchild As Control In Descendants(child)
                Yield grandchild
            Next
        Next
    End Function
End Class
