Option Strict Off
Option Explicit On 

Imports System
Imports System.IO.Compression
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Class to add, remove, and act on menu items
    ''' in a form's System menu
    ''' </summary>
    Partial Private Class SubclassedSystemMenu
        'This class inherits NativeWindow. This means it is
        'an object which can have a way to communicate (on a 
        ' low level) with a specific window. In our case
        'we want to respond to messages wich may arrive 
        'to the window.
        Inherits NativeWindow
        Implements IDisposable

        'Delegate for the event that clients can use to be notified
        'whenever the elements of the system menu
        'is clicked.
        Public Delegate Sub MenuClickedEventHandler(ByVal ID As MenuIdentifier)

        'The Identifiers for the menu elements
        Public Enum MenuIdentifier
            ''' <summary>
            ''' These IDs must stay distinct from each other and below &amp;HF000, where the system
            ''' menu's own commands start.
            ''' </summary>
            ID_ON_TOP = 1001
            ID_MINIMIZE_TO_TRAY = 1030
            ID_SCREENSHOT = 1031
            'OPACITY menu
            ID_OPACITY_SUB_MENU = 1000
            'Priority Menu
            ID_PRIORITY_SUB_MENU = 1020

            'O P A C I T Y
            ID_OPACITY_0 = 10000
            ''' <summary>
            ''' Each opacity ID is 10000 plus its percent, so ID_OPACITY_30 = 10030 and 10030 -
            ''' 10000 = 30.
            ''' </summary>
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

            'P R I O R I T Y
            'This ID correspond to Low Priority
            ID_PRIORITY_LOWEST = 1021
            ''' <summary>
            ''' The priority IDs run one apart from 1021 to 1026, just above ID_PRIORITY_SUB_MENU
            ''' (1020).
            ''' </summary>
            ID_PRIORITY_BELOW_NORMAL = 1022
            ID_PRIORITY_NORMAL = 1023
            ID_PRIORITY_ABOVE_NORMAL = 1024
            ID_PRIORITY_HIGH = 1025
            ID_PRIORITY_REAL_TIME = 1026
        End Enum

        'Constants used to customize the System Menu 

        'This variable will hold the handle of the System Menu of the form

        'This variable will hold the text that we will 
        'append to the forms' System Menu

        'The opacity sub menu


        ''' <summary>
        ''' Each value in arrayOpacityValues becomes a menu item ID, and its caption is read at the
        ''' same index. arrayOpacityCaptions must therefore be at least as long as
        ''' arrayOpacityValues. If arrayOpacityValues is Nothing, the call throws; if it is empty,
        ''' an empty Transparency popup is still added.
        ''' </summary>
        Private Sub AddTransparencySubMenu(ByVal SysMenuHandle As Integer)
            Dim SubMenuHandle As Integer
            'Add the opacity menu
            SubMenuHandle = CreatePopupMenu

            For i = 0 To arrayOpacityValues.Length - 1
                AppendMenu(SubMenuHandle, MF_STRING, arrayOpacityValues(i), arrayOpacityCaptions(i))
            Next

            ' With MF_POPUP, AppendMenu reads the third argument as a menu handle instead of an
            ' item ID. The popup must be filled before this call.
            AppendMenu(SysMenuHandle, MF_POPUP, SubMenuHandle, "Transparency")

        End Sub

        ''' <summary>
        ''' ReleaseHandle only detaches this listener; the form's window is not destroyed. A zero
        ''' handle means nothing was attached.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            'If there's still a valid hWnd (Windows Handle) for a
            'window then release it
            If Me.Handle.Equals(IntPtr.Zero) = False Then
                Me.ReleaseHandle()
            End If

        End Sub



        ''This routine adds a menu item to the System Menu
        Private Function AddNewSystemMenuItem() As Boolean
            'Check whether we successfully attached to the 
            'form's system menu and added the new menu
            Try
                ' Any exception is reported as False, never rethrown to the caller.
                AddNewSystemMenuItem = AppendToSystemMenu(mintSystemMenu, mstrMenuItemText)
            Catch ex As System.Exception
                AddNewSystemMenuItem = False
            End Try

        End Function

        Private Function AppendToSystemMenu(ByVal intHandle As Integer, ByVal strText As String) As Boolean

            Return False

        End Function

        Private Function AppendToSystemMenuEx(ByVal intHandle As Integer, ByVal strText As String, ByVal ItemID As Integer) As Boolean
            Dim intReturnCode As Object
            Try
                intReturnCode = AppendMenu(intHandle, MF_STRING, ItemID, strText)
                ' Only a return of exactly 1 counts as success; any other value, or an exception,
                ' gives False.
                If intReturnCode = 1 Then
                    'Adding the menu item was successfull
                    AppendToSystemMenuEx = True
                Else
                    AppendToSystemMenuEx = False
                End If
            Catch ex As System.Exception
                AppendToSystemMenuEx = False
            End Try
        End Function

        Private Function AppendToSystemSubMenu(ByVal intHandle As Integer, ByVal ItemID As Integer) As Boolean
            Dim intReturnCode As Object
            Try
                intReturnCode = AppendMenu(intHandle, MF_POPUP, ItemID, "Papa")
                intReturnCode = AppendMenu(ItemID, MF_STRING, ItemID + 1, "Child1")
                AppendMenu(ItemID, MF_STRING, ItemID + 2, "Child2")
                AppendMenu(ItemID, MF_STRING, ItemID + 3, "Child3")
                AppendMenu(ItemID, MF_STRING, ItemID + 4, "Child4")
                If intReturnCode = 1 Then
                    'Adding the menu item was successfull
                    AppendToSystemSubMenu = True
                Else
                    AppendToSystemSubMenu = False
                End If
            Catch ex As System.Exception
                AppendToSystemSubMenu = False
            End Try
        End Function

        Private Function AppendSeparatorToSystemMenu(ByVal intHandle As Integer) As Boolean
            Dim intReturnCode As Integer
            Try
                ' For a separator, Windows ignores the item ID and text, so 0 and an empty string
                ' are passed.
                intReturnCode = AppendMenu(intHandle, MF_SEPARATOR, 0, String.Empty)
                If intReturnCode = 1 Then
                    'Adding the menu item was successfull
                    AppendSeparatorToSystemMenu = True
                Else
                    AppendSeparatorToSystemMenu = False
                End If
            Catch ex As System.Exception
                AppendSeparatorToSystemMenu = False
            End Try
        End Function

    End Class



End Class


Public Class connectionType
    Public author As String
    Public name As String
    Public str As String
    Public ID As String
    Public encrypted As Boolean
    Public driver As String
End Class

Class sqlType
    Public name As String
    Public sql As String
    Public connection As String
    Public ID As String
    Public withData As Boolean
    Public result As String
    Public active As Boolean
    Public author As String
End Class

Class reportType
    Public emailOption As String
    Public name As String
    Public subject As String
    Public subjectExt As String
    Public sqls As Hashtable
    Public emails As String
    Public ID As String
    Public author As String
    Public active As Boolean
    Public format As String
    Public appendSubject As String
    Public appendFileName As String
End Class
