' Stand-in for the outside mail component ValviNixMail.ValviNixMail (not to be had here): the
' members that the forum calls, handing on to System.Net.Mail. Where the message goes is set by
' web.config (system.net/mailSettings); MailDomain is used as the SMTP host only for network delivery.
Imports System.Net
Imports System.Net.Mail

Namespace ValviNixMail

    Public Class ValviNixMail

        Public MailDomain, MailServerUserName, MailServerPassWord As String
        Public From, FromName, ReceiveName, Subject, Body As String
        Public IsHtml As Boolean
        Private Receivers As New System.Collections.Generic.List(Of String)

        Public Sub AddReceiveName(ByVal Address As String)
            Receivers.Add(Address)
        End Sub

        Public Function Send() As Boolean
            Try
                Using Message As New MailMessage()
                    Message.From = New MailAddress(From, FromName)
                    For Each Address As String In Receivers
                        Message.To.Add(New MailAddress(Address, ReceiveName))
                    Next
                    Message.Subject = Subject
                    Message.Body = Body
                    Message.IsBodyHtml = IsHtml
                    Message.BodyEncoding = System.Text.Encoding.UTF8
                    Dim Client As New SmtpClient()
                    ' Mono's SmtpClient takes only the host from mailSettings: take the pickup folder from there too.
                    Dim Smtp As Configuration.SmtpSection = CType(System.Web.Configuration.WebConfigurationManager.GetSection("system.net/mailSettings/smtp"), Configuration.SmtpSection)
                    If Smtp IsNot Nothing AndAlso Smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                        Client.DeliveryMethod = Smtp.DeliveryMethod
                        Client.PickupDirectoryLocation = Smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                    End If
                    If Client.DeliveryMethod = SmtpDeliveryMethod.Network AndAlso MailDomain <> "" Then
                        Client.Host = MailDomain
                        If MailServerUserName <> "" Then Client.Credentials = New NetworkCredential(MailServerUserName, MailServerPassWord)
                    End If
                    Client.Send(Message)
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class

End Namespace
