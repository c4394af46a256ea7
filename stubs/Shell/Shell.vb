' Stand-in for the Windows shell's "Shell.Application" object, which the program makes with
' CreateObject (Mono's CreateObject finds a class by its ProgId among the program's assemblies).
' It holds only what the schedule button walks: the Control Panel (NameSpace 3) with its
' "Scheduled Tasks" folder, whose "Add Scheduled Task" item opens with its first verb; opening an
' item here writes one line naming the item and the verb on standard output.
Imports System.Runtime.InteropServices

<ProgId("Shell.Application")>
Public Class ShellApplication
    ''' <summary>Only the Control Panel (3) is here.</summary>
    Public Function [NameSpace](ByVal folder As Object) As Folder
        If CInt(folder) <> 3 Then Return Nothing
        Return New Folder(New FolderItem("Scheduled Tasks", New Folder(New FolderItem("Add Scheduled Task", Nothing))))
    End Function
End Class

Public Class Folder
    Public ReadOnly Items As New List(Of FolderItem)

    Friend Sub New(ByVal ParamArray items As FolderItem())
        Me.Items.AddRange(items)
    End Sub
End Class

Public Class FolderItem
    Public ReadOnly Name As String
    Public ReadOnly GetFolder As Folder
    Public ReadOnly Verbs As New List(Of String) From {"Open"}

    Friend Sub New(ByVal name As String, ByVal folder As Folder)
        Me.Name = name
        GetFolder = folder
    End Sub

    Public Sub InvokeVerb(ByVal verb As Object)
        Console.WriteLine(Name & ": " & CStr(verb))
    End Sub
End Class
