' Stand-in for Outlook's interop assembly (Outlook is a whole program): a mail item that the
' program fills and sends, delivered through Outbox as the MAPI stand-in does.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum

    Public Class Application
        ''' <summary>Item type 0 is a mail item, the only kind the program creates.</summary>
        Public Function CreateItem(ByVal ItemType As Integer) As MailItem
            Return New MailItem
        End Function
    End Class

    Public Class Attachments
        Friend ReadOnly paths As New List(Of String)

        Public Sub Add(ByVal Source As String)
            paths.Add(Source)
        End Sub
    End Class

    Public Class MailItem
        Public Subject As String = ""
        Public Body As String = ""
        Public BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public [To] As String = ""
        Public ReadOnly Attachments As New Attachments

        ''' <summary>Sends to the addresses in To, separated by semicolons.</summary>
        Public Sub Send()
            Using message As New MailMessage
                message.From = Sender(Nothing)
                For Each recipient As String In Split([To], ";")
                    If Trim(recipient) <> "" Then message.To.Add(Trim(recipient))
                Next
                message.Subject = Subject
                message.Body = Body
                message.IsBodyHtml = BodyFormat = OlBodyFormat.olFormatHTML
                For Each path As String In Attachments.paths
                    message.Attachments.Add(New Attachment(path))
                Next
                Deliver(message)
            End Using
        End Sub
    End Class

End Namespace
