Namespace braraVio.Web
Public Class ConfidenceSupport

    ''' <summary>
    ''' Returns the gateway's error message, or an empty string when the credentials are accepted.
    ''' </summary>
    Public Shared Function CheckAuth(ByVal username As String, ByVal password As String) As String

        Using Client As New Web.CCAPI.BriefManagerSoapClient()

            Dim resp As Web.CCAPI.CheckAuth_Response = Client.CheckAuth(New Web.CCAPI.Credential With {.Username = username, .Password = password})

            If resp.Result.ErrorNumber <> 0 Then
                Return resp.Result.ErrorMessage
            End If

            ' Close runs only on success; on an error the Using block still disposes the client.
            Client.Close()

        End Using

        Return String.Empty

    End Function

    ''' <summary>
    ''' send a SMS via confidence-group
    ''' </summary>
    ''' <param name="username">username for login</param>
    ''' <param name="password">password for login</param>
    ''' <param name="recipient">address they will send the message to</param>
    ''' <param name="sender">the reply address (default value is set by Confidence)</param>
    ''' <param name="message">the msg to send</param>
    ''' <returns>string: an errormessage || empty string if it was ok</returns>
    ''' <remarks>The approve parameter is a security measure: You need to explicit specify that you really want to send the message</remarks>
    Public Shared Function SendSMS(ByVal username As String, ByVal password As String, ByVal recipient As String, ByVal sender As String, ByVal message As String, ByVal approve As Boolean, ByVal time_to_deliver As DateTime) As String

        Using Client As New Web.CCAPI.BriefManagerSoapClient()

            Dim options As New CCAPI.Options() With {.Sms = New CCAPI.Sms}
            options.Sms.Message = message
            options.Sms.Recipient = recipient
            ' Like in PHP Function if default value is not set 
            options.Sms.Sender = sender
            ' SenderType and Transport switch together on whether a sender was given. A blank
            ' sender leaves the reply address to the gateway.
            options.Sms.SenderType = IIf(String.IsNullOrWhiteSpace(sender), 0, 1)
            options.Transport = IIf(String.IsNullOrWhiteSpace(sender), 256, 512)
            options.TimeToDeliver = time_to_deliver

            ' The message is only sent when the caller explicitly approves it.
            options.Approve = approve
            options.Testmode = False

            Dim resp As Web.CCAPI.CreateSms_Response = Client.CreateSms(New Web.CCAPI.Credential() With {.Username = username, .Password = password}, options)

            If resp.Result.ErrorNumber <> 0 Then
                Return resp.Result.ErrorMessage
            End If

        End Using

        ' An empty string means the gateway reported no error.
        Return String.Empty

    End Function

End Class
End Namespace
