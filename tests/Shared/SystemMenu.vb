' Test helper shared by both programs' tests. Windows delivers a system-menu click as
' WM_SYSCOMMAND; there is no system menu under X11, so the test sends that message through Mono's
' own message queue, and reads the menu back from the win32 stand-in.
Imports System.Reflection
Imports System.Text

Public Module SystemMenu
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Boolean) As Integer
    Private Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As Integer) As Integer
    Private Declare Function GetSubMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPos As Integer) As Integer
    Private Declare Function GetMenuItemID Lib "user32" (ByVal hMenu As Integer, ByVal nPos As Integer) As Integer
    Private Declare Function GetMenuState Lib "user32" (ByVal hMenu As Integer, ByVal uId As Integer, ByVal uFlags As Integer) As Integer
    Private Declare Function GetMenuString Lib "user32" Alias "GetMenuStringA" (ByVal hMenu As Integer, ByVal uIDItem As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer, ByVal uFlag As Integer) As Integer

    Private Const MF_CHECKED As Integer = &H8
    Private Const MF_SEPARATOR As Integer = &H800
    Private Const MF_BYPOSITION As Integer = &H400

    ''' <summary>Clicks a system-menu item as Windows would, and lets the form handle it.</summary>
    Public Sub Click(ByVal form As Form, ByVal id As Integer)
        Dim swf As Assembly = GetType(Form).Assembly
        Dim msg As Type = swf.GetType("System.Windows.Forms.Msg")
        Dim send As MethodInfo = swf.GetType("System.Windows.Forms.XplatUI").GetMethod("SendMessage", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        send.Invoke(Nothing, {form.Handle, [Enum].ToObject(msg, &H112), New IntPtr(id), IntPtr.Zero})
        Application.DoEvents()
    End Sub

    ''' <summary>True when the item with this id is checked anywhere in the form's system menu.</summary>
    Public Function IsChecked(ByVal form As Form, ByVal id As Integer) As Boolean
        Return (GetMenuState(GetSystemMenu(form.Handle.ToInt32, False), id, 0) And MF_CHECKED) <> 0
    End Function

    ''' <summary>The system menu, one line an item: "-" for a separator, "caption=id" for an
    ''' item, "caption>" for a submenu followed by its items indented; "*" marks a checked item.</summary>
    Public Function Describe(ByVal form As Form) As String
        Dim lines As New List(Of String)
        DescribeMenu(GetSystemMenu(form.Handle.ToInt32, False), "", lines)
        Return String.Join(vbLf, lines)
    End Function

    Private Sub DescribeMenu(ByVal menu As Integer, ByVal indent As String, ByVal lines As List(Of String))
        For pos As Integer = 0 To GetMenuItemCount(menu) - 1
            Dim text As New StringBuilder(64)
            GetMenuString(menu, pos, text, 64, MF_BYPOSITION)
            Dim state As Integer = GetMenuState(menu, pos, MF_BYPOSITION)
            Dim mark As String = If((state And MF_CHECKED) <> 0, "*", "")
            If (state And MF_SEPARATOR) <> 0 Then
                lines.Add(indent & "-")
            ElseIf GetSubMenu(menu, pos) <> 0 Then
                lines.Add(indent & text.ToString & ">")
                DescribeMenu(GetSubMenu(menu, pos), indent & "  ", lines)
            Else
                lines.Add(indent & mark & text.ToString & "=" & GetMenuItemID(menu, pos))
            End If
        Next
    End Sub

    ''' <summary>Reads a private field of an object, such as the form's tray icon.</summary>
    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>The Desktop folder under the HOME that the test command sets (Mono reads HOME
    ''' once), emptied of earlier screenshots.</summary>
    Public Function NewDesktop() As String
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        IO.Directory.CreateDirectory(desktop)
        For Each shot As String In IO.Directory.GetFiles(desktop, "screenshot *.bmp")
            IO.File.Delete(shot)
        Next
        Return desktop
    End Function

    ''' <summary>The system menu that both programs add, with the checks that a new window has.</summary>
    Public Const StartMenu As String = "-" & vbLf & "Priority>" & vbLf & "  Realtime=1026" & vbLf & "  High=1025" & vbLf & "  Above Normal=1024" & vbLf & "  *Normal=1023" & vbLf & "  Below Normal=1022" & vbLf & "  Lowest=1021" & vbLf &
        "Transparency>" & vbLf & "  0% Transparent=10000" & vbLf & "  10%=10010" & vbLf & "  20%=10020" & vbLf & "  30%=10030" & vbLf & "  40%=10040" & vbLf & "  50%=10050" & vbLf & "  60%=10060" & vbLf & "  70%=10070" & vbLf & "  80%=10080" & vbLf & "  90%=10090" & vbLf & "  *100% Opaque=10100" & vbLf &
        "Always On Top=1001" & vbLf & "Minimize To Tray=1030" & vbLf & "Screenshot=1031"
End Module

''' <summary>The system-menu jobs, which both programs have word for word.</summary>
Public Module SharedJobs
    Public Sub AssertStartMenu(ByVal form As Form)
        Assert.Equal(StartMenu, Describe(form))
    End Sub

    ''' <summary>A click sets TopMost and checks the item; a second click clears both.</summary>
    Public Sub AssertAlwaysOnTop(ByVal form As Form)
        Click(form, 1001)
        Assert.True(form.TopMost)
        Assert.True(IsChecked(form, 1001))
        Click(form, 1001)
        Assert.False(form.TopMost)
        Assert.False(IsChecked(form, 1001))
    End Sub

    ''' <summary>50% sets Opacity 0.5 and moves the check from 100% to 50%.</summary>
    Public Sub AssertTransparency(ByVal form As Form)
        Click(form, 10050)
        Assert.Equal(0.5, form.Opacity, 2)
        Assert.True(IsChecked(form, 10050))
        Assert.False(IsChecked(form, 10100))
    End Sub

    ''' <summary>Below Normal sets the process's priority class, and the check follows it.</summary>
    Public Sub AssertPriority(ByVal form As Form)
        Try
            Click(form, 1022)
            Assert.Equal(ProcessPriorityClass.BelowNormal, Process.GetCurrentProcess.PriorityClass)
            Assert.True(IsChecked(form, 1022))
            Assert.False(IsChecked(form, 1023))
        Finally
            Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Normal
        End Try
    End Sub

    ''' <summary>With "screenshot 1.bmp" and "screenshot 2.bmp" on the desktop, the window is
    ''' saved as "screenshot 3.bmp", at its own size and with its own pixels (the control at its
    ''' centre is coloured first).</summary>
    Public Sub AssertScreenshot(ByVal form As Form)
        Dim desktop As String = NewDesktop()
        IO.File.WriteAllText(IO.Path.Combine(desktop, "screenshot 1.bmp"), "")
        IO.File.WriteAllText(IO.Path.Combine(desktop, "screenshot 2.bmp"), "")
        Dim target As Control = form
        Dim point As New Point(form.ClientSize.Width \ 2, form.ClientSize.Height \ 2)
        Do While target.GetChildAtPoint(point) IsNot Nothing
            Dim child As Control = target.GetChildAtPoint(point)
            point = child.PointToClient(target.PointToScreen(point))
            target = child
        Loop
        target.BackColor = Color.FromArgb(255, 0, 128)
        form.Refresh()
        Application.DoEvents()
        Click(form, 1031)
        Using shot As New Bitmap(IO.Path.Combine(desktop, "screenshot 3.bmp"))
            Assert.Equal(WindowSize(form), shot.Size)
            Assert.Equal(target.BackColor.ToArgb, shot.GetPixel(shot.Width \ 2, shot.Height \ 2).ToArgb)
        End Using
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XGetGeometry Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef root As IntPtr, ByRef x As Integer, ByRef y As Integer, ByRef width As Integer, ByRef height As Integer, ByRef border As Integer, ByRef depth As Integer) As Integer

    ''' <summary>The size of the form's own X window, as the X server has it.</summary>
    Private Function WindowSize(ByVal form As Form) As Size
        Dim root As IntPtr, x, y, width, height, border, depth As Integer
        XGetGeometry(XOpenDisplay(IntPtr.Zero), form.Handle, root, x, y, width, height, border, depth)
        Return New Size(width, height)
    End Function

    ''' <summary>The form hides behind a tray icon with its icon and text; the tray menu's Open
    ''' shows it again and its Close closes it.</summary>
    Public Sub AssertMinimizeToTray(ByVal form As Form)
        form.Text = "Tray test"
        Click(form, 1030)
        Dim tray As NotifyIcon = CType(Field(form, "_oTrayIcon"), NotifyIcon)
        Assert.False(form.Visible)
        Assert.True(tray.Visible)
        Assert.Same(form.Icon, tray.Icon)
        Assert.Equal("Tray test", tray.Text)
        CType(Field(form, "_mnuItemOpen"), MenuItem).PerformClick()
        Assert.True(form.Visible)
        Assert.False(tray.Visible)
        CType(Field(form, "_mnuItemClose"), MenuItem).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Module
