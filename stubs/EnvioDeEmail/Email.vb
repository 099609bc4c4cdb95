' Stands in for the EnvioDeEmail library (EnvioDeEmail.Email): sends a message through
' System.Net.Mail with the configuration's mail settings. Mono's SmtpClient ignores the configured
' delivery method, so a pickup directory set in <mailSettings> is applied here.
Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail

Namespace EnvioDeEmail
    Public Class Email
        Public [To] As String() = New String(0) {}
        Public From As String
        Public FromName As String
        Public Subject As String
        Public Body As String
        Public IsHtml As Boolean
        Public SMTPServer As String

        Public Sub SendMail()
            Using msg As New MailMessage()
                msg.From = New MailAddress(From, FromName)
                For Each d As String In [To]
                    If Not String.IsNullOrEmpty(d) Then msg.To.Add(d)
                Next
                msg.Subject = Subject
                msg.Body = Body
                msg.IsBodyHtml = IsHtml
                Dim cliente As New SmtpClient()
                Dim cfg = TryCast(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                If cfg IsNot Nothing AndAlso cfg.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                    cliente.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    cliente.PickupDirectoryLocation = cfg.SpecifiedPickupDirectory.PickupDirectoryLocation
                ElseIf Not String.IsNullOrEmpty(SMTPServer) Then
                    cliente.Host = SMTPServer
                End If
                cliente.Send(msg)
            End Using
        End Sub
    End Class
End Namespace
