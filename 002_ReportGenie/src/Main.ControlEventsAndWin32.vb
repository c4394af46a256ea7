Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports PureComponents.NicePanel
Imports System.Text.RegularExpressions
Imports System.Diagnostics
Imports System.Runtime.InteropServices

Partial Public Class Main

    Inherits System.Windows.Forms.Form

#Region " ScreenCapture Code "
    ''' <summary>
    ''' All members are shared. A returned Bitmap belongs to the caller to dispose; Nothing
    ''' means the capture did not happen.
    ''' </summary>
    Private Class ScreenCapture

        ''--- GetDeviceCaps() Constants:
        Private Const HORZRES As Integer = 8
        Private Const VERTRES As Integer = 10

        ''--- BitBlt Code Constants:
        Private Const SRCCOPY As Integer = &HCC0020
        Private Const SRCINVERT As Integer = &H660046

        ''--- Define constants to be used with the Grab
        ''--- functions that take a width and height:
        Private Const USE_SCREEN_WIDTH As Integer = -1
        Private Const USE_SCREEN_HEIGHT As Integer = -1

        ''--- Used to get back a DC in GrabScreen:
        Private Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, ByVal lpDeviceName As String, ByVal lpOutput As String, ByVal lpInitData As String) As Integer

        ''--- Create a compatible device:
        Private Declare Function CreateCompatibleDC Lib "GDI32" (ByVal hDC As Integer) As Integer

        ''--- Closes an open DC:
        Private Declare Function DeleteDC Lib "GDI32" (ByVal hDC As Integer) As Integer

        ''--- Used to get back a DC for an hWnd in GrabWindow:
        Private Declare Function GetWindowDC Lib "user32" (ByVal hWnd As Integer) As Integer

        ''--- Used only when the DC is not needed again:
        Private Declare Function ReleaseDC Lib "user32" (ByVal hWnd As Integer, ByVal hDC As Integer) As Integer

        ''--- Used to find screen resolution:
        Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Integer, ByVal nIndex As Integer) As Integer

        ''--- Used the the blt code operations for the screen captured objects:
        Private Declare Function CreateCompatibleBitmap Lib "GDI32" (ByVal hDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
        Private Declare Function SelectObject Lib "GDI32" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer
        Private Declare Function DeleteObject Lib "GDI32" (ByVal hObj As Integer) As Integer
        Private Declare Function BitBlt Lib "GDI32" (ByVal hDestDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal Rop As Integer) As Integer

        ''/ Return the active window, used in GrabActiveWindow():
        Private Declare Function GetForegroundWindow Lib "user32" () As Integer

        ''/ Makes sure the window hasn't been closed since GetForegroundWindow():
        Private Declare Function IsWindow Lib "user32" (ByVal hWnd As Integer) As Integer

        Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As Int32, ByRef lpRect As RECT) As Int32

        Private Structure RECT
            Dim Left As Int32
            Dim Top As Int32
            Dim Right As Int32
            Dim Bottom As Int32
        End Structure

        ''/  Grab the entire desktop/screen:
        Public Shared Function GrabScreen() As Bitmap
            ' Origin 0,0 with both -1 sentinels means the whole primary display.
            Return GrabScreen(0, 0, USE_SCREEN_WIDTH, USE_SCREEN_HEIGHT)
        End Function

        ''/ Grab the screen using a rectangle structure:
        Public Shared Function GrabScreen(ByVal Rect As Rectangle) As Bitmap
            Return GrabScreen(Rect.X, Rect.Y, Rect.Width, Rect.Height)
        End Function

        ''/  Grab the screen using a location variable:
        Public Shared Function GrabScreen(ByVal Location As Point, ByVal Size As Size) As Bitmap
            Return GrabScreen(Location.X, Location.Y, Size.Width, Size.Height)
        End Function

        ''/ Grab the screen using the X,Y,Width,Height integers:
        Public Shared Function GrabScreen(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Bitmap

            ' The result is assigned only after every GDI call succeeds, so any failed step
            ' returns Nothing.
            Dim hDesktopDC As Integer
            Dim hGrabDC As Integer
            Dim hGrabObj As Integer
            Dim hOldObj As Integer

            ''/ Get a device context for the primary display:
            hDesktopDC = CreateDC("DISPLAY", "", "", "")

            ' A width or height of -1, from any overload including a Rectangle, is replaced by
            ' the primary display's size. On a 1920 by 1080 display GrabScreen() copies 1920
            ' by 1080 pixels from 0,0.
            If hDesktopDC Then

                ''/ Only if the caller wants the entire primary screen:
                If Width = USE_SCREEN_WIDTH Then Width = GetDeviceCaps(hDesktopDC, HORZRES)
                If Height = USE_SCREEN_HEIGHT Then Height = GetDeviceCaps(hDesktopDC, VERTRES)

                ''// Next grab a device context for the area we want to
                ''// copy the bitmap into:
                hGrabDC = CreateCompatibleDC(hDesktopDC)

                If hGrabDC Then

                    ''// Now grab the area into a Bitmap:
                    hGrabObj = CreateCompatibleBitmap(hDesktopDC, Width, Height)

                    ' If CreateCompatibleBitmap returns zero, the copy is skipped, both DCs
                    ' are still freed and Nothing is returned.
                    If hGrabObj Then

                        ''// Copy the bitmap object into the memory
                        ''// device context:
                        hOldObj = SelectObject(hGrabDC, hGrabObj)

                        ''// BitBlit does the copy from hDesktopDC to hGrabDC:
                        BitBlt(hGrabDC, 0, 0, Width, Height, hDesktopDC, X, Y, SRCCOPY)

                        ''// Now convert the bitmap object into Bitmap object
                        ''// for use in .NET:
                        Dim p As New IntPtr(hGrabObj)
                        ' FromHbitmap makes a separate GDI+ copy, so the GDI bitmap can be
                        ' deleted right after. It must first be deselected before it can be
                        ' deleted, which is why SelectObject restores hOldObj inside the
                        ' DeleteObject call.
                        GrabScreen = Bitmap.FromHbitmap(p)


                        ''// Restore the memory device context's
                        ''// previous object:
                        DeleteObject(SelectObject(hGrabDC, hOldObj))
                    End If

                    ''// Delete the memory context:
                    DeleteDC(hGrabDC)
                End If

                ''// Release the device context the desktop:
                DeleteDC(hDesktopDC)
            End If

        End Function

        ''/ Grab the active window:
        Public Shared Function GrabActiveWindow() As Bitmap
            ' With no foreground window GetForegroundWindow returns zero, and GrabWindow then
            ' returns Nothing.
            Return GrabWindow(GetForegroundWindow())
        End Function

        ''/ Grab any window by handle:
        Public Shared Function GrabWindow(ByVal hWnd As Integer) As Bitmap

            Dim hGrabDC As Long
            Dim hGrabObj As Long
            Dim hBmp As Long
            Dim hOldObj As Long

            Dim thisRECT As RECT
            Dim WindowWidth As Long
            Dim WindowHeight As Long

            ''//  Make sure we were passed a valid hWnd (not zero):
            If hWnd <> 0 And IsWindow(hWnd) Then

                ''// Next get a device context for the window:

                hBmp = GetWindowDC(hWnd)

                ' hBmp holds the window device context from GetWindowDC, not a bitmap. It
                ' covers the whole window, including title bar and borders.
                If hBmp Then

                    ''/ Use the win API so we get the proper width and height for both
                    ''/ normal and maximized windows. Window size values are negative if minimized.
                    If GetWindowRect(hWnd, thisRECT) Then

                        ' Size comes from the screen rectangle, so a window from Left 100 to
                        ' Right 900 gives width 800. The copy starts at 0,0 of the window DC,
                        ' its top-left corner.
                        WindowHeight = thisRECT.Bottom - thisRECT.Top
                        WindowWidth = thisRECT.Right - thisRECT.Left

                        ''// Second create a compatible device context we can
                        ''// copy the bitmap to:
                        hGrabDC = CreateCompatibleDC(hBmp)

                        If hGrabDC Then

                            hGrabObj = CreateCompatibleBitmap(hBmp, WindowWidth, WindowHeight)

                            ''// If we successfully create the grab object
                            ''// then copy the window to our new DC, in effect
                            ''// creating a screenshot of the window:
                            If hGrabObj Then ' <---- Check here for Nothing (zero) error.

                                hOldObj = SelectObject(hGrabDC, hGrabObj)

                                BitBlt(hGrabDC, 0, 0, WindowWidth, WindowHeight, hBmp, 0, 0, SRCCOPY)

                                ''// Convert the bitmap object into Bitmap object,
                                ''// Then call .NET's exposure to convert:
                                Dim p As New IntPtr(hGrabObj)
                                GrabWindow = Bitmap.FromHbitmap(p)

                                ''// Cleanup and send the screenshot back!
                                DeleteObject(SelectObject(hGrabDC, hOldObj))
                            End If

                            ''// Close the device context:
                            DeleteDC(hGrabDC)
                        End If

                    End If

                    ' Pairs with GetWindowDC and runs whether or not the copy succeeded.
                    ReleaseDC(hWnd, hBmp)
                End If

            End If

        End Function

    End Class
#End Region


    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the TabConfig control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub TabConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabConfig.SelectedIndexChanged
        Try
            ' Tabs are told apart by their Name. Renaming a tab page in the designer makes
            ' this handler skip it.
            If TabConfig.SelectedTab.Name = "TabSQL" Then
                ' If newing up an SQL then txtSQLName.Text will be set to ""
                ' If we are newing up and do a full save (meaning sqlChange is set) but click on
                ' another node and choose yes to save, but sqlChange might not be reset and we would
                ' then reach here (its an error condition but we dont saved but would reach here)
                ' So addressing that too here
                If Trim(txtSQLName.Text) = "" Then
                    ' An empty name means the tab holds a new, unsaved item. Exit Sub still
                    ' runs the Finally below.
                    resetNew("sql")
                    Exit Sub
                Else
                    ' SQL node ids are looked up under the node of the report named in
                    ' cboSQLReport, so the report node is found first and the query node
                    ' second. A query name that is not under that report fails here and ends
                    ' up in the Catch.
                    currentNode = TreeView1.Nodes("reports").Nodes(reports.Item(cboSQLReport.Text).id)
                    currentNode = currentNode.Nodes(reports.Item(cboSQLReport.Text).sqls(txtSQLName.Text).id)
                End If
            ElseIf TabConfig.SelectedTab.Name = "TabReport" Then
                If Trim(txtReportName.Text) = "" Then
                    resetNew("report")
                    Exit Sub
                Else
                    currentNode = TreeView1.Nodes("reports").Nodes(reports.Item(txtReportName.Text).id)
                End If
            ElseIf TabConfig.SelectedTab.Name = "TabConnection" Then
                If Trim(txtConnName.Text) = "" Then
                    resetNew("conn")
                Else
                    currentNode = TreeView1.Nodes("connections").Nodes(connections.Item(txtConnName.Text).id)
                End If
            End If
        Catch ex As Exception
            ' Any failure in the lookups above, such as a name with no entry, is treated as
            ' starting a new item on the tab being shown.
            If TabConfig.SelectedTab.Name = "TabSQL" Then
                resetNew("sql")
            ElseIf TabConfig.SelectedTab.Name = "TabReport" Then
                resetNew("report")
            ElseIf TabConfig.SelectedTab.Name = "TabConnection" Then
                resetNew("conn")
            End If
        Finally
            ' Finally runs after the Exit Sub branches and after the Catch as well, so the
            ' tree selection is always set to whatever currentNode holds at this point.
            TreeView1.SelectedNode = currentNode
        End Try

    End Sub


    ''' <summary>
    ''' Handles the LostFocus event of the txtConnName control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtConnName_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtConnName.LostFocus
        ' Names are used as lookup keys on tab change, so outer spaces are removed when
        ' leaving the box.
        txtConnName.Text = Trim(txtConnName.Text)
    End Sub


    ''' <summary>
    ''' Handles the LostFocus event of the txtSQLName control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtSQLName_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtSQLName.LostFocus
        ' If trimming changes the text, TextChanged fires and marks the query as changed.
        txtSQLName.Text = Trim(txtSQLName.Text)
    End Sub


    ''' <summary>
    ''' Handles the TextChanged event of the txtSQLName control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtSQLName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSQLName.TextChanged
        sqlChange = True
    End Sub


    ''' <summary>
    ''' Handles the Click event of the btnAbout control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnAbout_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        About.ShowDialog()
    End Sub


    ''' <summary>
    ''' Handles the Click event of the btnConnHelp control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnConnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnHelp.Click
        ConnHelp.ShowDialog()
    End Sub


    ''' <summary>
    ''' Handles the TextChanged event of the cboReportFormat control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cboReportFormat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReportFormat.TextChanged
        ' Any text entered is replaced with EXCEL, so that is the only format the box can
        ' hold. Once it reads EXCEL the assignment changes nothing further.
        cboReportFormat.Text = "EXCEL"
    End Sub


    ''' <summary>
    ''' Handles the CheckedChanged event of the RbMailSettingExchange control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub RbMailSettingExchange_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RbMailSettingExchange.CheckedChanged
        ' Switching radio buttons raises CheckedChanged on both; only the newly checked one
        ' acts.
        If RbMailSettingExchange.Checked Then
            GroupSMTP.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Handles the CheckedChanged event of the RbMailSettingSMTP control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub RbMailSettingSMTP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RbMailSettingSMTP.CheckedChanged
        If RbMailSettingSMTP.Checked Then
            GroupSMTP.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Handles the LostFocus event of the txtSMTPFrom control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtSMTPFrom_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMTPFrom.LostFocus
        Dim mailExp As String = "^\w+([\.-]?\w+)*@\w+([\.-]?\w+)*\.(\w{2}|(com|net|org|edu|int|mil|gov|arpa|biz|aero|name|coop|info|pro|museum))$"
        ' The address must end in a two-character top-level part or one of the listed names,
        ' so a longer ending outside the list fails. Empty text also fails, so leaving the box
        ' blank clears it and shows the message.
        If Not Regex.IsMatch(txtSMTPFrom.Text, mailExp) Then
            txtSMTPFrom.Text = ""
            MsgBox("Email address is invalid. Please enter full email address.")
        End If
    End Sub


    ''' <summary>
    ''' Handles the LostFocus event of the txtSMTPPort control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtSMTPPort_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMTPPort.LostFocus
        ' Empty or non-numeric text falls back to port 25.
        If Not IsNumeric(txtSMTPPort.Text) Then
            txtSMTPPort.Text = "25"
            MsgBox("Port has to be a number. Please enter a valid port number.")
        End If
    End Sub


    ''' <summary>
    ''' Handles the TextChanged event of the txtReportSubject control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtReportSubject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReportSubject.TextChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cboReportFormat control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cboReportFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReportFormat.SelectedIndexChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the TextChanged event of the txtReportEmail control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtReportEmail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReportEmail.TextChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the CheckedChanged event of the chkReportSubjectAppendDate control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub chkReportSubjectAppendDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReportSubjectAppendDate.CheckedChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the CheckedChanged event of the chkReportActive control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub chkReportActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReportActive.CheckedChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the CheckedChanged event of the chkReportNameAppendDate control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub chkReportNameAppendDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReportNameAppendDate.CheckedChanged
        reportChange = True
    End Sub


    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cboSQLReport control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cboSQLReport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSQLReport.SelectedIndexChanged
        sqlChange = True
    End Sub


    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cboSQLConnection control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cboSQLConnection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSQLConnection.SelectedIndexChanged
        sqlChange = True
    End Sub


    ''' <summary>
    ''' Handles the TextChanged event of the txtSQLsql control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub txtSQLsql_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSQLsql.TextChanged
        sqlChange = True
    End Sub

#Region " System Tray "

    ''' <summary>
    ''' Class for subclassing System menu for  putting ServiceControl commands
    ''' </summary>
    Partial Private Class SubclassedSystemMenu
        Inherits System.Windows.Forms.NativeWindow
        Implements IDisposable

        Private Declare Function GetSystemMenu Lib "user32" ( _
           ByVal hwnd As Integer, ByVal bRevert As Boolean) As Integer
        Private Declare Function CreatePopupMenu Lib "user32" () As Integer
        Private Declare Function AppendMenu Lib "user32" Alias "AppendMenuA" ( _
           ByVal hMenu As Integer, ByVal wFlags As Integer, _
           ByVal wIDNewItem As Integer, ByVal lpNewItem As String _
           ) As Integer
        Private Declare Function CheckMenuItem Lib "user32" ( _
           ByVal hMenu As Integer, ByVal wIDCheckItem As Integer, _
           ByVal wCheck As Integer) As Integer

        Private Const MF_STRING As Integer = 0
        Private Const MF_POPUP As Integer = &H10
        Private Const MF_CHECKED As Long = &H8
        Private Const MF_UNCHECKED As Long = &H0
        Private Const MF_BYCOMMAND As Long = &H0
        Private Const MF_SEPARATOR As Integer = &H800

        ' Windows message constant(s)
        Private Const WM_SYSCOMMAND As Integer = &H112

        ' menu append flags
        Private Const MF_MENUBREAK As Integer = &H40
        Private Const MF_MENUBARBREAK As Integer = &H20


        Private mintSystemMenu As Integer = 0
        Private mintHandle As Integer = 0
        Private mstrMenuItemText As String = String.Empty
        ''' <summary>
        ''' Index i pairs each value with its caption, so these arrays must keep equal length
        ''' and order. New Integer(10) gives 11 elements, indices 0 to 10, and each value is
        ''' 10000 + 10 × i.
        ''' </summary>
        Private arrayOpacityValues As Integer() = New Integer(10) {MenuIdentifier.ID_OPACITY_0, MenuIdentifier.ID_OPACITY_10, MenuIdentifier.ID_OPACITY_20, MenuIdentifier.ID_OPACITY_30, MenuIdentifier.ID_OPACITY_40, MenuIdentifier.ID_OPACITY_50, MenuIdentifier.ID_OPACITY_60, MenuIdentifier.ID_OPACITY_70, MenuIdentifier.ID_OPACITY_80, MenuIdentifier.ID_OPACITY_90, MenuIdentifier.ID_OPACITY_100}
        Private arrayOpacityCaptions As String() = New String(10) {"0% Transparent", "10%", "20%", "30%", "40%", "50%", "60%", "70%", "80%", "90%", "100% Opaque"}
        ''' <summary>
        ''' ID_PRIORITY_LOWEST, captioned "Lowest", is the item used for ProcessPriorityClass.Idle.
        ''' </summary>
        Private arrayPriorityValues As Integer() = New Integer(5) {MenuIdentifier.ID_PRIORITY_REAL_TIME, MenuIdentifier.ID_PRIORITY_HIGH, MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL, MenuIdentifier.ID_PRIORITY_NORMAL, MenuIdentifier.ID_PRIORITY_BELOW_NORMAL, MenuIdentifier.ID_PRIORITY_LOWEST}
        Private arrayPriorityCaptions As String() = New String(5) {"Realtime", "High", "Above Normal", "Normal", "Below Normal", "Lowest"}
        ''' <summary>
        ''' -1 means no priority item is checked yet, so the first SetPriority has nothing to
        ''' uncheck.
        ''' </summary>
        Private mintCurrentPriorityMenuItem As Integer = -1
        Private mintCurrentTransparencyMenuItem As Integer = -1

        ''' <summary>
        ''' The argument is a MenuIdentifier value for the single items, or the raw command ID
        ''' for priority and transparency entries.
        ''' </summary>
        Public Event MenuClicked As MenuClickedEventHandler

        ''' <summary>
        ''' Constructs new System Menu with a ServiceControl commands
        ''' </summary>
        ''' <param name="intWindowHandle">Connected system form</param>
        ''' <param name="strMenuItemText">Added menu item text</param>
        Public Sub New(ByVal intWindowHandle As Integer, ByVal strMenuItemText As String)
            ' The handle is assigned before the menu is built so that WM_SYSCOMMAND from the
            ' new items reaches WndProc.
            MyBase.AssignHandle(New System.IntPtr(intWindowHandle))

            mintHandle = intWindowHandle
            mstrMenuItemText = strMenuItemText

            ' With False, GetSystemMenu returns the window's modifiable menu copy, and the
            ' added items go there.
            mintSystemMenu = GetSystemMenu(mintHandle, False)
            If AddNewSystemMenuItem() = False Then
                Throw New Exception("Unable to add new system menu items")
            End If
        End Sub

        Public Sub New(ByVal intWindowHandle As Integer)
            MyBase.AssignHandle(New System.IntPtr(intWindowHandle))

            mintHandle = intWindowHandle

            mintSystemMenu = GetSystemMenu(mintHandle, False)
            If AddNecessarySystemMenus() = False Then
                Throw New Exception("Unable to add new system menu items")
            End If
        End Sub

        ''' <summary>
        ''' Constructs new System menu with a ServiceControl commands
        ''' </summary>
        ''' <param name="oForm">Connected system form</param>
        Public Sub New(ByVal oForm As System.Windows.Forms.Form)
            Dim intHandle As Integer
            intHandle = oForm.Handle.ToInt32
            MyBase.AssignHandle(New System.IntPtr(intHandle))

            mintHandle = intHandle

            mintSystemMenu = GetSystemMenu(mintHandle, False)
            If AddNecessarySystemMenus() = False Then
                Throw New Exception("Unable to add new system menu items")
            End If
        End Sub

        ''' <summary>
        ''' This only moves the check mark to the item for PriorityClass; nothing here changes
        ''' the process priority.
        ''' </summary>
        Public Sub SetPriority(ByVal PriorityClass As ProcessPriorityClass)
            If mintCurrentPriorityMenuItem > -1 Then
                ' uncheck current one
                CheckMenuItem(mintSystemMenu, mintCurrentPriorityMenuItem, MF_UNCHECKED)
            End If
            Select Case PriorityClass
                Case ProcessPriorityClass.AboveNormal
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL
                Case ProcessPriorityClass.BelowNormal
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_BELOW_NORMAL, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_BELOW_NORMAL
                Case ProcessPriorityClass.High
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_HIGH, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_HIGH
                Case ProcessPriorityClass.Idle
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_LOWEST, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_LOWEST
                Case ProcessPriorityClass.Normal
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_NORMAL, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_NORMAL
                Case ProcessPriorityClass.RealTime
                    CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_PRIORITY_REAL_TIME, MF_CHECKED)
                    mintCurrentPriorityMenuItem = MenuIdentifier.ID_PRIORITY_REAL_TIME
            End Select
        End Sub

        Public Sub SetTransparency(ByVal Percent As Short)
            If mintCurrentTransparencyMenuItem > -1 Then
                ' uncheck current one
                CheckMenuItem(mintSystemMenu, mintCurrentTransparencyMenuItem, MF_UNCHECKED)
            End If
            ' The item ID is Percent + 10000, so Percent must be a multiple of 10 from 0 to
            ' 100 to match an item; 30 checks 10030, captioned "30%". Any other value checks
            ' no existing item but is still remembered as the current one.
            CheckMenuItem(mintSystemMenu, Percent + MenuIdentifier.ID_OPACITY_0, MF_CHECKED)
            mintCurrentTransparencyMenuItem = Percent + MenuIdentifier.ID_OPACITY_0
        End Sub

        ''' <summary>
        ''' Only the check mark on item ID_ON_TOP changes; nothing here alters the window's z-order.
        ''' </summary>
        Public Sub SetAlwaysOnTop(ByVal AlwaysOnTop As Boolean)
            If AlwaysOnTop Then
                CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_ON_TOP, MF_CHECKED)
            Else
                CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_ON_TOP, MF_UNCHECKED)
            End If
        End Sub

        ''' <summary>
        ''' AssignHandle in the constructors routes the window's messages through here. Only
        ''' WM_SYSCOMMAND carrying one of the added IDs raises MenuClicked.
        ''' </summary>
        Protected Overrides Sub WndProc( _
              ByRef m As System.Windows.Forms.Message)

            Select Case m.Msg
                Case WM_SYSCOMMAND
                    ' Default system-command handling runs before the event, for the built-in
                    ' commands as well as the added IDs.
                    MyBase.WndProc(m)
                    ' check in case user selects ServiceControl members
                    Select Case m.WParam.ToInt32
                        Case MenuIdentifier.ID_ON_TOP
                            RaiseEvent MenuClicked(MenuIdentifier.ID_ON_TOP)
                        Case MenuIdentifier.ID_SCREENSHOT
                            RaiseEvent MenuClicked(MenuIdentifier.ID_SCREENSHOT)
                        Case MenuIdentifier.ID_MINIMIZE_TO_TRAY
                            RaiseEvent MenuClicked(MenuIdentifier.ID_MINIMIZE_TO_TRAY)
                        ' The raw command ID is raised, not a percent. A handler gets 10000 to
                        ' 10100 and subtracts 10000, so 10070 means 70.
                        Case MenuIdentifier.ID_OPACITY_0 To MenuIdentifier.ID_OPACITY_100
                            ' Transparency, tenth precision
                            RaiseEvent MenuClicked(m.WParam.ToInt32())
                        Case MenuIdentifier.ID_PRIORITY_LOWEST To MenuIdentifier.ID_PRIORITY_REAL_TIME
                            ' Priority setting
                            RaiseEvent MenuClicked(m.WParam.ToInt32)
                    End Select
                Case Else
                    MyBase.WndProc(m)
            End Select
        End Sub

        ''' <summary>
        ''' Builds the menu in display order: separator, Priority and transparency submenus,
        ''' then the three single items. The first failing append returns False, which makes the
        ''' constructor throw while items already appended stay in the menu. Submenu results are
        ''' not checked.
        ''' </summary>
        Private Function AddNecessarySystemMenus() As Boolean
            If AppendSeparatorToSystemMenu(mintSystemMenu) = False Then
                Return False
            End If

            AddPrioritySubMenu(mintSystemMenu)

            AddTransparencySubMenu(mintSystemMenu)

            If AppendToSystemMenuEx(mintSystemMenu, "Always On Top", MenuIdentifier.ID_ON_TOP) = False Then Return False
            If AppendToSystemMenuEx(mintSystemMenu, "Minimize To Tray", MenuIdentifier.ID_MINIMIZE_TO_TRAY) = False Then Return False
            If AppendToSystemMenuEx(mintSystemMenu, "Screenshot", MenuIdentifier.ID_SCREENSHOT) = False Then Return False
            Return True
        End Function

        Private Sub MyStuff(ByVal SysMenuHandle As Integer)
            Dim hPopupMenu As Integer
            hPopupMenu = CreatePopupMenu()
            Call AppendMenu(hPopupMenu, MF_STRING, 24580, "Edit...")
            Call AppendMenu(hPopupMenu, MF_STRING, 24581, "Paste...")
            Call AppendMenu(SysMenuHandle, MF_POPUP, hPopupMenu, "Sub Menu...")
        End Sub
        ''' <summary>
        ''' With MF_POPUP the popup handle is passed in place of an item ID. Choosing an entry
        ''' of the submenu sends that entry's own ID, 1021 to 1026.
        ''' </summary>
        Private Sub AddPrioritySubMenu(ByVal SysMenuHandle As Integer)
            Dim hPopupMenu As Integer
            Dim intPriority As Integer
            hPopupMenu = CreatePopupMenu()
            For intPriority = 0 To arrayPriorityValues.Length - 1
                Call AppendMenu(hPopupMenu, MF_STRING, arrayPriorityValues(intPriority), arrayPriorityCaptions(intPriority))
            Next
            Call AppendMenu(SysMenuHandle, MF_POPUP, hPopupMenu, "Priority")
        End Sub

    End Class

#End Region

End Class
