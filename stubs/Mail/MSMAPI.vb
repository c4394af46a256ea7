' Stand-in for the MSMAPI mail controls (MAPISession, MAPIMessages) behind the "exchange" mail
' setting: a session signs on, and a message composed in it is delivered through Outbox.
Namespace MSMAPI

    Public Class MAPISession
        Friend Shared ReadOnly signedOn As New Dictionary(Of Integer, String)
        Private Shared lastID As Integer

        Public LogonUI As Boolean
        Public UserName As String
        Public Password As String
        Public SessionID As Integer

        ''' <summary>
        ''' Here SignOn ignores LogonUI and Password and never fails, unlike the MAPI control, which
        ''' logs on to a mail profile.
        ''' </summary>
        Public Sub SignOn()
            lastID += 1
            SessionID = lastID
            signedOn(SessionID) = UserName
        End Sub

        Public Sub SignOff()
            signedOn.Remove(SessionID)
            SessionID = 0
        End Sub
    End Class

    Public Class MAPIMessages
        Public SessionID As Integer
        Public MsgSubject As String
        Public MsgNoteText As String
        Public AttachmentPathName As String
        Public RecipIndex As Integer
        Public RecipType As Integer
        Private recipients As New List(Of String)

        Public Sub Compose()
            MsgSubject = ""
            MsgNoteText = ""
            AttachmentPathName = ""
            recipients.Clear()
        End Sub

        Public ReadOnly Property RecipCount As Integer
            Get
                Return recipients.Count
            End Get
        End Property

        ''' <summary>The recipient at RecipIndex; an index one past the last adds a recipient.</summary>
        Public Property RecipDisplayName As String
            Get
                Return recipients(RecipIndex)
            End Get
            Set(ByVal value As String)
                If RecipIndex = recipients.Count Then recipients.Add(value) Else recipients(RecipIndex) = value
            End Set
        End Property

        ''' <summary>Fails for a recipient that is not an e-mail address.</summary>
        Public Sub ResolveName()
            Dim name As String = Trim(recipients(RecipIndex))
            Try
                recipients(RecipIndex) = New MailAddress(name).Address
            Catch ex As FormatException
                Throw New Exception("Unresolved recipient: " & name)
            End Try
        End Sub

        Public Sub Send()
            If Not MAPISession.signedOn.ContainsKey(SessionID) Then Throw New Exception("Login has not been completed")
            Using message As New MailMessage
                message.From = Sender(MAPISession.signedOn(SessionID))
                ' Every recipient goes on the To line whatever RecipType holds, unlike the MAPI
                ' control, where RecipType picks To, Cc or Bcc.
                For Each recipient As String In recipients
                    message.To.Add(recipient)
                Next
                message.Subject = MsgSubject
                message.Body = MsgNoteText
                If AttachmentPathName <> "" Then message.Attachments.Add(New Attachment(AttachmentPathName))
                Deliver(message)
            End Using
        End Sub
    End Class

End Namespace
