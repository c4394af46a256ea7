' Shared by the MAPI and Outlook stand-ins: where a message that they send goes. There is no
' Exchange or Outlook here, so each message is written as an .eml file into the folder named by
' the environment variable MAPI_OUTBOX.
Friend Module Outbox
    Friend Sub Deliver(ByVal message As MailMessage)
        Dim folder As String = Environment.GetEnvironmentVariable("MAPI_OUTBOX")
        If String.IsNullOrEmpty(folder) Then Throw New InvalidOperationException("MAPI_OUTBOX is not set")
        IO.Directory.CreateDirectory(folder)
        Using client As New SmtpClient
            client.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
            client.PickupDirectoryLocation = folder
            client.Send(message)
        End Using
    End Sub

    ''' <summary>The sender: the signed-on user where that is an address, else the local user.</summary>
    Friend Function Sender(ByVal userName As String) As MailAddress
        If userName IsNot Nothing AndAlso userName.Contains("@") Then Return New MailAddress(userName)
        Return New MailAddress(Environment.UserName & "@localhost")
    End Function
End Module
