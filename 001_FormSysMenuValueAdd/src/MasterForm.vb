Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.IO

Public Class MasterForm

    Private WithEvents oSysMenu As SubclassedSystemMenu
    Private WithEvents oTrayIcon As NotifyIcon


    Private FormWindowState As System.Windows.Forms.FormWindowState
    Private FormShowInTaskBarState As Boolean


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        ' The handle exists by OnLoad, so the system menu can be fetched and hooked here.
        oSysMenu = New SubclassedSystemMenu(Me.Handle.ToInt32)
        oTrayIcon = New NotifyIcon

        '-- Set initial form state
        oSysMenu.SetAlwaysOnTop(Me.TopMost)
        ' Opacity is a Double and is narrowed to Int16 with rounding: 0.7 * 100 yields
        ' 70.00000000000001, which becomes 70 and checks item 10070. Only multiples of 0.1 land on
        ' an item that exists in the menu.
        oSysMenu.SetTransparency(Me.Opacity * 100)
        oSysMenu.SetPriority(System.Diagnostics.Process.GetCurrentProcess.PriorityClass)

        '-- Create the context menu for the tray icon
        Me.mnuPopup = New System.Windows.Forms.ContextMenu()
        Me.mnuItemOpen = New System.Windows.Forms.MenuItem()
        Me.mnuItemClose = New System.Windows.Forms.MenuItem()

        '-- Initialize mnuPopup
        Me.mnuPopup.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuItemOpen, Me.mnuItemClose})

        '-- Initialize mnuItemOpen
        Me.mnuItemOpen.Index = 0
        Me.mnuItemOpen.Text = "Open"

        '-- Initialize mnuItemClose
        Me.mnuItemClose.Index = 1
        Me.mnuItemClose.Text = "Close"

        oTrayIcon.ContextMenu = mnuPopup

        MyBase.OnLoad(e)
    End Sub

    Private Sub TakeScreenshot()

        Dim I As Integer = 1
        Dim b As Bitmap
        Dim strPath As String
        Dim strFileName As String

        ' Captures the whole window, including the title bar and borders. GrabWindow returns
        ' Nothing when the handle is not a window or a GDI step does not succeed.
        b = ScreenCapture.GrabWindow(Me.Handle.ToInt32)

        strPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        strFileName = Path.Combine(strPath, "screenshot " & I & ".bmp")

        ' Picks the first unused number. If "screenshot 1.bmp" and "screenshot 2.bmp" are on the
        ' desktop, the file is saved as "screenshot 3.bmp".
        Do While File.Exists(strFileName) = True
            I = I + 1
            strFileName = Path.Combine(strPath, "screenshot " & I & ".bmp")
        Loop

        b.Save(strFileName, ImageFormat.Bmp)

        b.Dispose()
        b = Nothing

    End Sub

    Private Sub oSysMenu_MenuClicked(ByVal ID As SubclassedSystemMenu.MenuIdentifier) Handles oSysMenu.MenuClicked

        Select Case ID
            Case SubclassedSystemMenu.MenuIdentifier.ID_ON_TOP
                ' Toggles first and then passes the new value, so the check mark reflects the
                ' actual TopMost state.
                TopMost = Not TopMost
                oSysMenu.SetAlwaysOnTop(TopMost)
            Case SubclassedSystemMenu.MenuIdentifier.ID_SCREENSHOT
                TakeScreenshot()
            Case SubclassedSystemMenu.MenuIdentifier.ID_MINIMIZE_TO_TRAY
                ' Records the window state and taskbar flag at the moment the form is hidden.
                FormWindowState = WindowState
                FormShowInTaskBarState = ShowInTaskbar
                Visible = False
                ' The tray icon borrows the form's icon and caption. A NotifyIcon with no Icon
                ' does not show in the tray.
                oTrayIcon.Icon = Icon
                oTrayIcon.Text = Text
                oTrayIcon.Visible = True
            Case SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0 To SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_100
                ' Turns an opacity item ID back into a fraction: 10070 gives 70, and 70 / 100 sets
                ' Opacity to 0.7. The menu check is then moved to the same item, so the window and
                ' the menu agree.
                Opacity = (ID - SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0) / 100
                oSysMenu.SetTransparency(ID - SubclassedSystemMenu.MenuIdentifier.ID_OPACITY_0)
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_LOWEST
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.Idle
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_BELOW_NORMAL
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.BelowNormal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_NORMAL
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.Normal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.AboveNormal
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_HIGH
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.High
            Case SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_REAL_TIME
                System.Diagnostics.Process.GetCurrentProcess.PriorityClass = System.Diagnostics.ProcessPriorityClass.RealTime

            Case Else
                '-- Do nothing
        End Select


        '-- Since the priority level could have been set differently by the system, read it back after a priority change
        If ID >= SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_LOWEST And ID <= SubclassedSystemMenu.MenuIdentifier.ID_PRIORITY_REAL_TIME Then
            oSysMenu.SetPriority(Process.GetCurrentProcess.PriorityClass)

        End If

    End Sub

    ''' <summary>
    ''' Showing the form again restores it in whatever WindowState it had when hidden.
    ''' </summary>
    Private Sub mnuItemOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItemOpen.Click

        '-- Make the icon invisible
        oTrayIcon.Visible = False
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Hiding the icon before Close keeps it from staying in the tray once the form is gone.
    ''' </summary>
    Private Sub mnuItemClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItemClose.Click

        '-- Make the icon invisible
        oTrayIcon.Visible = False

        '-- Close the form
        Me.Close()

    End Sub

    ''' <summary>
    ''' Subclasses the form's window through NativeWindow so that clicks on the items appended to
    ''' its system menu arrive as WM_SYSCOMMAND. This class never changes the window or the process
    ''' itself. It raises MenuClicked, and the owner calls SetAlwaysOnTop, SetTransparency and
    ''' SetPriority to keep the check marks in step.
    ''' </summary>
    Private Class SubclassedSystemMenu
        Inherits NativeWindow
        Implements IDisposable


#Region "Win32 Code"

#Region "Public"

#Region "Public Enumerations"

        ''' <summary>
        ''' The opacity IDs follow the rule ID = 10000 + percent. The handler and SetTransparency
        ''' compute percent and ID from each other with that rule, so a new step has to keep it. The
        ''' custom IDs sit well below the 0xF000 range of the standard system commands, so they
        ''' cannot be mistaken for one in WM_SYSCOMMAND.
        ''' </summary>
        Public Enum MenuIdentifier
            ID_ON_TOP = 1001
            ID_MINIMIZE_TO_TRAY = 1030
            ID_SCREENSHOT = 1031

            ID_OPACITY_SUB_MENU = 1000
            ID_PRIORITY_SUB_MENU = 1020

            ID_OPACITY_0 = 10000
            ID_OPACITY_10 = 10010
            ID_OPACITY_20 = 10020
            ID_OPACITY_30 = 10030
            ID_OPACITY_40 = 10040
            ID_OPACITY_50 = 10050
            ID_OPACITY_60 = 10060
            ID_OPACITY_70 = 10070
            ID_OPACITY_80 = 10080
            ID_OPACITY_90 = 10090
            ID_OPACITY_100 = 10100

            ID_PRIORITY_LOWEST = 1021
            ID_PRIORITY_BELOW_NORMAL = 1022
            ID_PRIORITY_NORMAL = 1023
            ID_PRIORITY_ABOVE_NORMAL = 1024
            ID_PRIORITY_HIGH = 1025
            ID_PRIORITY_REAL_TIME = 1026


        End Enum


#End Region

#Region "Public Events"

        ''' <summary>
        ''' ID is the WM_SYSCOMMAND item ID, and it is always one of the forwarded values in
        ''' WndProc.
        ''' </summary>
        Public Event MenuClicked(ByVal ID As MenuIdentifier)


#End Region

#End Region

#Region "Private"

#Region "Private Consts"

        Const MF_STRING As Integer = &H0
        Const MF_POPUP As Integer = &H10
        Const MF_CHECKED As Long = &H8
        Const MF_UNCHECKED As Long = &H0
        Const MF_BYCOMMAND As Long = &H0
        Const MF_SEPARATOR As Integer = &H800
        Const WM_SYSCOMMAND As Integer = &H112
        Const MF_MENUBREAK As Integer = &H40
        Const MF_MENUBARBREAK As Integer = &H20

#End Region

        Private mintSystemMenu As Integer = 0
        Private mintHandle As Integer = 0
        Private mstrMenuItemText As String = String.Empty

        ''' <summary>
        ''' Value and caption arrays are parallel, with index i pairing ID and text. Both hold 11
        ''' entries here, and their lengths must stay equal or the append loop reads past the
        ''' captions.
        ''' </summary>
        Private arrayOpacityValues As Integer() = New Integer() {MenuIdentifier.ID_OPACITY_0, MenuIdentifier.ID_OPACITY_10, MenuIdentifier.ID_OPACITY_20, MenuIdentifier.ID_OPACITY_30, MenuIdentifier.ID_OPACITY_40, _
                                                             MenuIdentifier.ID_OPACITY_50, MenuIdentifier.ID_OPACITY_60, MenuIdentifier.ID_OPACITY_70, MenuIdentifier.ID_OPACITY_80, MenuIdentifier.ID_OPACITY_90, _
                                                             MenuIdentifier.ID_OPACITY_100}

        Private arrayOpacityCaptions As String() = New String() {"0% Transparent", "10%", "20%", "30%", "40%", "50%", "60%", "70%", "80%", "90%", "100% Opaque"}

        ''' <summary>
        ''' Listed highest first, so Realtime is at the top of the Priority submenu. The captions
        ''' array follows the same order.
        ''' </summary>
        Private arrayPriorityValues As Integer() = New Integer() {MenuIdentifier.ID_PRIORITY_REAL_TIME, MenuIdentifier.ID_PRIORITY_HIGH, MenuIdentifier.ID_PRIORITY_ABOVE_NORMAL, MenuIdentifier.ID_PRIORITY_NORMAL, MenuIdentifier.ID_PRIORITY_BELOW_NORMAL, MenuIdentifier.ID_PRIORITY_LOWEST}

        Private arrayPriorityCaptions As String() = New String() {"Realtime", "High", "Above Normal", "Normal", "Below Normal", "Lowest"}

        ''' <summary>
        ''' A value of -1 means no item has been checked yet, so there is nothing to uncheck on the
        ''' first call.
        ''' </summary>
        Private mintCurrentPriorityMenuItem As Integer = -1
        Private mintCurrentTransparencyMenuItem As Integer = -1


#End Region


#Region "Private Declarations"

        ''' <summary>
        ''' Passing False returns the window's current system menu for editing instead of resetting
        ''' it to the default.
        ''' </summary>
        Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Boolean) As Integer

        Private Declare Function CreatePopupMenu Lib "user32" () As Integer

        ''' <summary>
        ''' The ANSI entry point converts captions to the system code page.
        ''' </summary>
        Private Declare Function AppendMenu Lib "user32" Alias "AppendMenuA" (ByVal hMenu As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Integer
        Private Declare Function CheckMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDCheckItem As Integer, ByVal wCheck As Integer) As Integer

#End Region

        Public Sub New(ByVal intWindowHandle As Integer, ByVal strMenuItemText As String)

            MyBase.New()

            '-- Assign handle to underlying window for hooking WndProc routine
            AssignHandle(New IntPtr(intWindowHandle))

            '-- Cache window handle and menu item text
            mintHandle = intWindowHandle
            mstrMenuItemText = strMenuItemText

            '-- Retrieves the handle to the System Menu of the desired window
            mintSystemMenu = GetSystemMenu(mintHandle, False)

            '-- Checks to see if everything was added okay
            If Not AddNewSystemMenuItem() Then
                ' An exception here aborts construction, and OnLoad does not catch it.
                Throw New Exception("Unable to add new system menu items")
            End If


        End Sub

        ''' <summary>
        ''' This is the constructor MasterForm uses. It throws if the separator or any plain item
        ''' cannot be appended.
        ''' </summary>
        Public Sub New(ByVal intWindowHandle As Integer)

            MyBase.New()

            '-- Assign handle to underlying window for hooking WndProc routine
            AssignHandle(New IntPtr(intWindowHandle))

            '-- Cache window handle
            mintHandle = intWindowHandle

            '-- Retrieves the handle to the System Menu of the desired window
            mintSystemMenu = GetSystemMenu(mintHandle, False)

            '-- Checks to see if everything was added okay
            If Not AddNecessarySystemMenus() Then
                Throw New Exception("Unable to add new system menu items")
            End If


        End Sub

        ''' <summary>
        ''' Reading oForm.Handle creates the window handle if the form does not have one yet.
        ''' </summary>
        Public Sub New(ByVal oForm As Form)

            MyBase.New()

            Dim intTempHandle As Integer

            intTempHandle = oForm.Handle.ToInt32


            '-- Assign handle to underlying window for hooking WndProc routine
            AssignHandle(oForm.Handle)

            '-- Cache window handle
            mintHandle = intTempHandle

            '-- Retrieves the handle to the System Menu of the desired window
            mintSystemMenu = GetSystemMenu(mintHandle, False)

            '-- Checks to see if everything was added okay
            If Not AddNecessarySystemMenus() Then
                Throw New Exception("Unable to add new system menu items")
            End If


        End Sub

        ''' <summary>
        ''' Clears the old check before setting the new one, so at most one priority item is ever
        ''' checked.
        ''' </summary>
        Public Sub SetPriority(ByVal PriorityClass As System.Diagnostics.ProcessPriorityClass)

            '-- Remove check from any previously checked menu, if needed
            If mintCurrentPriorityMenuItem > -1 Then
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

        ''' <summary>
        ''' Percent must be 0 to 100 in steps of 10 to match an item. For example, 30 checks ID
        ''' 10030.
        ''' </summary>
        Public Sub SetTransparency(ByVal Percent As Int16)

            '-- Remove check from any previously checked menu, if needed
            If mintCurrentTransparencyMenuItem > -1 Then
                CheckMenuItem(mintSystemMenu, mintCurrentTransparencyMenuItem, MF_UNCHECKED)
            End If


            CheckMenuItem(mintSystemMenu, Percent + MenuIdentifier.ID_OPACITY_0, MF_CHECKED)
            mintCurrentTransparencyMenuItem = Percent + MenuIdentifier.ID_OPACITY_0

        End Sub

        Public Sub SetAlwaysOnTop(ByVal AlwaysOnTop As Boolean)
            If AlwaysOnTop Then
                CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_ON_TOP, MF_CHECKED)
            Else
                CheckMenuItem(mintSystemMenu, MenuIdentifier.ID_ON_TOP, MF_UNCHECKED)
            End If

        End Sub

#Region "Override WndProc to trap the window message indicating a menu click event"

#Region "Protected Sub WndProc(ByRef m As System.Windows.Forms.Message)"
        ''' <summary>
        ''' Every message goes to the base WndProc first, so the form still handles move, size,
        ''' close and the other standard commands. MenuClicked is raised only after that processing
        ''' has returned.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            '-- If messages wasn't from the system menu, then just pass it on to the super class
            '-- for default processing
            If m.Msg <> WM_SYSCOMMAND Then
                MyBase.WndProc(m)
                Exit Sub
            End If

            '-- Call the super class' WndProc routine to allow system commands to get through
            MyBase.WndProc(m)

            ' Only the IDs this class appended are forwarded. Standard system commands pass
            ' through without raising MenuClicked.
            Select Case m.WParam.ToInt32
                Case MenuIdentifier.ID_ON_TOP

                    RaiseEvent MenuClicked(MenuIdentifier.ID_ON_TOP)
                Case MenuIdentifier.ID_SCREENSHOT
                    RaiseEvent MenuClicked(MenuIdentifier.ID_SCREENSHOT)
                Case MenuIdentifier.ID_MINIMIZE_TO_TRAY
                    RaiseEvent MenuClicked(MenuIdentifier.ID_MINIMIZE_TO_TRAY)
                Case MenuIdentifier.ID_OPACITY_0 To MenuIdentifier.ID_OPACITY_100
                    RaiseEvent MenuClicked(m.WParam.ToInt32)

                Case MenuIdentifier.ID_PRIORITY_LOWEST To MenuIdentifier.ID_PRIORITY_REAL_TIME
                    RaiseEvent MenuClicked(m.WParam.ToInt32)
                Case Else

            End Select

        End Sub
#End Region

#End Region

#Region "Private"

        ''' <summary>
        ''' Append order is menu order: separator, Priority, Transparency, Always On Top, Minimize
        ''' To Tray, Screenshot. Only the separator and the three plain items can make construction
        ''' fail. The two submenus are appended without a result check.
        ''' </summary>
        Private Function AddNecessarySystemMenus() As Boolean

            '-- Add the separator first
            If Not AppendSeparatorToSystemMenu(mintSystemMenu) Then Return False

            '-- Add the Priority and Transparency submenus
            AddPrioritySubMenu(mintSystemMenu)
            AddTransparencySubMenu(mintSystemMenu)

            '-- Add the always on top, minimize to tray and screenshot menu items
            If Not AppendToSystemMenuEx(mintSystemMenu, "Always On Top", MenuIdentifier.ID_ON_TOP) Then Return False
            If Not AppendToSystemMenuEx(mintSystemMenu, "Minimize To Tray", MenuIdentifier.ID_MINIMIZE_TO_TRAY) Then Return False
            If Not AppendToSystemMenuEx(mintSystemMenu, "Screenshot", MenuIdentifier.ID_SCREENSHOT) Then Return False

            '-- If we've made it this far, then all menu items have been added
            ' successfully
            Return True

        End Function

        Private Sub MyStuff(ByVal SysMenuHandle As Integer)

            Dim ContextMenuHandle As Integer

            ContextMenuHandle = CreatePopupMenu()

            AppendMenu(ContextMenuHandle, MF_STRING, &H6004, "Edit...")


            AppendMenu(ContextMenuHandle, MF_STRING, &H6005, "Paste...")


            AppendMenu(SysMenuHandle, MF_POPUP, ContextMenuHandle, "Sub Menu...")

        End Sub

        ''' <summary>
        ''' Once appended with MF_POPUP, the popup belongs to the system menu and is destroyed along
        ''' with it.
        ''' </summary>
        Private Sub AddPrioritySubMenu(ByVal SysMenuHandle As Integer)

            Dim ContextMenuHandle As Integer
            Dim I As Integer


            '-- Save the handle to our context menu
            ContextMenuHandle = CreatePopupMenu()


            '-- Enumerate the Priority Value array adding each element as another
            '   item in our popup submenu
            For I = 0 To arrayPriorityValues.Length - 1
                AppendMenu(ContextMenuHandle, MF_STRING, arrayPriorityValues(I), arrayPriorityCaptions(I))
            Next I

            '-- Add submenu to system menu
            AppendMenu(SysMenuHandle, MF_POPUP, ContextMenuHandle, "Priority")

        End Sub

        Private Sub AddTransparencySubMenu(ByVal SysMenuHandle As Integer)


            Dim ContextMenuHandle As Integer
            Dim I As Integer


            '-- Save the handle to our context menu
            ContextMenuHandle = CreatePopupMenu()

            '-- Enumerate the opacity Value array adding each element as another
            '   item in our popup submenu
            For I = 0 To arrayOpacityValues.Length - 1
                AppendMenu(ContextMenuHandle, MF_STRING, arrayOpacityValues(I), arrayOpacityCaptions(I))
            Next I

            '-- Add submenu to system menu
            AppendMenu(SysMenuHandle, MF_POPUP, ContextMenuHandle, "Transparency")


        End Sub

#End Region

#Region "IDisposable Implementation"
        ''' <summary>
        ''' ReleaseHandle only detaches the hook. The appended items stay in the system menu.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose

            '-- Releases the handle from the underlying NativeWindow
            If Not Handle.Equals(IntPtr.Zero) Then ReleaseHandle()

        End Sub
#End Region

#Region "Private"

        Private Function AddNewSystemMenuItem() As Boolean

            Try
                '-- Add the menu item text to the end of the system menu
                Return AppendToSystemMenu(mintSystemMenu, mstrMenuItemText)

            Catch exc As Exception
                '-- Some type of error while adding item to the menu
                Return False

            End Try


        End Function

        Private Function AppendToSystemMenu(ByVal intHandle As Integer, ByVal strText As String) As Boolean

        End Function

        Private Function AppendToSystemMenuEx(ByVal intHandle As Integer, ByVal strText As String, ByVal ItemID As Integer) As Boolean

            Try
                ' A return of 1 from AppendMenu is treated as success, and any other value as
                ' failure.
                If AppendMenu(intHandle, MF_STRING, ItemID, strText) = 1 Then

                    Return True
                Else

                    Return False
                End If

            Catch exc As Exception
                '-- Some type of error while adding item to the menu
                Return False

            End Try


        End Function


        Private Function AppendToSystemSubMenu(ByVal intHandle As Integer, ByVal ItemID As Integer) As Boolean

            Dim lngRet As Object

            Try

                lngRet = AppendMenu(intHandle, MF_POPUP, ItemID, "Papa")
                lngRet = AppendMenu(ItemID, MF_STRING, ItemID + 1, "Child1")


                AppendMenu(ItemID, MF_STRING, ItemID + 2, "Child2")
                AppendMenu(ItemID, MF_STRING, ItemID + 3, "Child3")
                AppendMenu(ItemID, MF_STRING, ItemID + 4, "Child4")
                If lngRet = 1 Then

                    Return True
                Else

                    Return False
                End If

            Catch exc As Exception
                '-- Some type of error while adding item to the menu
                Return False

            End Try


        End Function


        Private Function AppendSeparatorToSystemMenu(ByVal intHandle As Integer) As Boolean

            Dim intRet As Integer

            Try

                '-- Add a menu item separator
                intRet = AppendMenu(intHandle, MF_SEPARATOR, 0, String.Empty)

                '-- Checks to see if separator was added okay
                If intRet = 1 Then

                    Return True
                Else

                    Return False
                End If

            Catch exc As Exception
                '-- Some type of error while adding item to the menu
                Return False

            End Try


        End Function

#End Region

#End Region


    End Class

    ''' <summary>
    ''' Copies pixels from a GDI device context into a compatible bitmap with BitBlt and wraps the
    ''' result as a managed Bitmap. FromHbitmap copies the pixels, so the GDI bitmap can be deleted
    ''' right after.
    ''' </summary>
    Private Class ScreenCapture

#Region "Win32 Code"

        Private Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, _
                                                                ByVal lpDeviceName As String, _
                                                                ByVal lpOutput As String, _
                                                                ByVal lpInitData As String) As Integer

        Private Declare Function CreateCompatibleDC Lib "GDI32" (ByVal hDC As Integer) As Integer

        Private Declare Function DeleteDC Lib "GDI32" (ByVal hDC As Integer) As Integer

        Private Declare Function GetWindowDC Lib "user32" (ByVal hwnd As Integer) As Integer

        Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer

        Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer

        Private Declare Function CreateCompatibleBitmap Lib "GDI32" (ByVal hDC As Integer, _
                                                                     ByVal nWidth As Integer, _
                                                                     ByVal nHeight As Integer) As Integer

        Private Declare Function SelectObject Lib "GDI32" (ByVal hDC As Integer, _
                                                           ByVal hObject As Integer) As Integer

        Private Declare Function DeleteObject Lib "GDI32" (ByVal hObj As Integer) As Integer


        Private Declare Function BitBlt Lib "GDI32" (ByVal hDestDC As Integer, _
                                                     ByVal X As Integer, _
                                                     ByVal Y As Integer, _
                                                     ByVal nWidth As Integer, _
                                                     ByVal nHeight As Integer, _
                                                     ByVal hSrcDC As Integer, _
                                                     ByVal SrcX As Integer, _
                                                     ByVal SrcY As Integer, _
                                                     ByVal Rop As Integer) As Integer

        Private Declare Function GetForegroundWindow Lib "user32" () As Integer

        Private Declare Function IsWindow Lib "user32" (ByVal hwnd As Integer) As Integer

        Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As Int32, ByRef lpRect As RECT) As Int32

#End Region

#Region "Private Constants"

        '-- Various flags used for BitBlt

        Private Const HORZRES As Integer = 8
        Private Const VERTRES As Integer = 10
        ''' <summary>
        ''' SRCCOPY copies source pixels unchanged.
        ''' </summary>
        Private Const SRCCOPY As Integer = &HCC0020
        Private Const SRCINVERT As Integer = &H660046

        ''' <summary>
        ''' A value of -1 is a sentinel meaning the full primary display size, read through
        ''' GetDeviceCaps with HORZRES and VERTRES.
        ''' </summary>
        Private Const USE_SCREEN_WIDTH As Integer = -1
        Private Const USE_SCREEN_HEIGHT As Integer = -1

#End Region

#Region "Desktop Screen Grab"

#Region "Function GrabScreen() As Bitmap"
        Public Shared Function GrabScreen() As Bitmap
            Return GrabScreen(0, 0, USE_SCREEN_WIDTH, USE_SCREEN_HEIGHT)
        End Function
#End Region

#Region "Function GrabScreen(ByVal Rect As Rectangle) As Bitmap"
        Public Shared Function GrabScreen(ByVal Rect As Rectangle) As Bitmap
            Return GrabScreen(Rect.X, Rect.Y, Rect.Width, Rect.Height)
        End Function
#End Region

#Region "Function GrabScreen(ByVal Location As Point, ByVal Size As Size) As Bitmap"
        Public Shared Function GrabScreen(ByVal Location As Point, ByVal Size As Size) As Bitmap
            Return GrabScreen(Location.X, Location.Y, Size.Width, Size.Height)
        End Function
#End Region

#Region "Function GrabScreen(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Bitmap"
        ''' <summary>
        ''' X and Y are screen coordinates of the source. The output bitmap always starts at 0,0.
        ''' The screen DC comes from CreateDC and is released with DeleteDC. A window DC from
        ''' GetWindowDC is released with ReleaseDC instead.
        ''' </summary>
        Public Shared Function GrabScreen(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Bitmap
            Dim hDestDC As Integer
            Dim hSrcDC As Integer
            Dim hDestBMP As Integer
            Dim hOldSrcBMP As Integer
            Dim oGrabbedBitmap As Bitmap

            '-- Create a DC for the screen
            hSrcDC = CreateDC("DISPLAY", "", "", "")

            '-- If we got it, let's continue
            If hSrcDC <> 0 Then

                '-- If default values were used, then we need to
                '   modify the value based on the screen's dimensions
                If Width = USE_SCREEN_WIDTH Then

                    ' For example, on a 1920 by 1080 display, GrabScreen() captures 1920 x 1080
                    ' starting at 0,0.
                    Width = GetDeviceCaps(hSrcDC, HORZRES)
                End If

                If Height = USE_SCREEN_HEIGHT Then

                    Height = GetDeviceCaps(hSrcDC, VERTRES)
                End If

                '-- Create a compatible DC
                hDestDC = CreateCompatibleDC(hSrcDC)

                '-- Make sure the compatible DC was created
                If hDestDC Then

                    '-- Create a compatibile bitmap
                    hDestBMP = CreateCompatibleBitmap(hSrcDC, Width, Height)

                    '-- Make sure it was created
                    If hDestBMP Then

                        '-- Swap bitmaps
                        hOldSrcBMP = SelectObject(hDestDC, hDestBMP)

                        '-- Copy the parameterized portion of the screen to
                        '   the bitmap
                        BitBlt(hDestDC, 0, 0, Width, Height, hSrcDC, X, Y, SRCCOPY)

                        '-- Create bitmap for .NET interop
                        Dim bmp As New IntPtr(hDestBMP)

                        '-- Create .NET interop image from bitmap
                        oGrabbedBitmap = Bitmap.FromHbitmap(bmp)


                        '-- Restore the original bitmap
                        Call DeleteObject(SelectObject(hDestDC, hOldSrcBMP))
                    End If

                    '-- Delete the compatible DC
                    Call DeleteDC(hDestDC)
                End If

                '-- Remove the screen DC
                Call DeleteDC(hSrcDC)
            End If

            '-- Return the newly grabbed bitmap
            Return oGrabbedBitmap
        End Function
#End Region

#End Region

#Region "Active Window Grab"

#Region "Function GrabActiveWindow() As Bitmap"
        ''' <summary>
        ''' Captures the window in the foreground at call time, which is not necessarily this form.
        ''' </summary>
        Public Shared Function GrabActiveWindow() As Bitmap
            Return GrabWindow(GetForegroundWindow)
        End Function
#End Region

#Region "Function GrabWindow(ByVal hWnd As Integer) As Bitmap"
        ''' <summary>
        ''' Returns Nothing when hWnd is 0, is not a window, or any GDI step returns 0.
        ''' </summary>
        Public Shared Function GrabWindow(ByVal hWnd As Integer) As Bitmap

            Dim hSrcDC As Long
            Dim hDestDC As Long
            Dim hDestBMP As Long
            Dim hOldDestBMP As Long
            Dim lngHeight As Long
            Dim lngWidth As Long
            Dim oGrabbedBitmap As Bitmap
            Dim rctDimensions As RECT
            Dim oBitmapPtr As IntPtr

            If hWnd <> 0 And IsWindow(hWnd) Then

                '-- Get the device context for the active window
                hSrcDC = GetWindowDC(hWnd)

                '-- Make sure we have a device context
                If hSrcDC Then

                    '-- Get the window's dimensions
                    If Not GetWindowRect(hWnd, rctDimensions) = 0 Then

                        '-- Set the width and height
                        lngWidth = rctDimensions.Right - rctDimensions.Left
                        ' GetWindowRect is in screen coordinates, while the window DC has its
                        ' origin at the window's top-left corner. That is why the copy reads from
                        ' source 0,0. For example, Left 100 and Right 740 give a width of 640.
                        lngHeight = rctDimensions.Bottom - rctDimensions.Top

                        '-- Create a compatible DC for the screen DC
                        hDestDC = CreateCompatibleDC(hSrcDC)

                        '-- Make sure we got it
                        If hDestDC Then

                            '-- Create a compatible bitmap for the DC
                            hDestBMP = CreateCompatibleBitmap(hSrcDC, lngWidth, lngHeight)

                            '-- Make sure we got it
                            If hDestBMP Then

                                '-- Swap bitmaps
                                hOldDestBMP = SelectObject(hDestDC, hDestBMP)

                                '-- Copy the window's image into the compatible bitmap
                                BitBlt(hDestDC, 0, 0, lngWidth, lngHeight, hSrcDC, 0, 0, SRCCOPY)

                                '-- Create bitmap for .NET interop
                                oBitmapPtr = New IntPtr(hDestBMP)

                                '-- Create .NET interop image from bitmap
                                oGrabbedBitmap = Bitmap.FromHbitmap(oBitmapPtr)

                                '-- Swap bitmaps
                                Call DeleteObject(SelectObject(hDestDC, hOldDestBMP))
                            End If

                            '-- Remove the compatible DC from memory
                            Call DeleteDC(hDestDC)
                        End If
                    End If

                    '-- Release the DC
                    Call ReleaseDC(hWnd, hSrcDC)
                End If
            End If

            '-- Return the newly grabbed bitmap
            Return oGrabbedBitmap
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Field order and Int32 size match the Win32 RECT layout. GetWindowRect fills it through
        ''' the ByRef pointer.
        ''' </summary>
        Private Structure RECT
            Public Left As Int32
            Public Top As Int32
            Public Right As Int32
            Public Bottom As Int32
        End Structure
    End Class


End Class
