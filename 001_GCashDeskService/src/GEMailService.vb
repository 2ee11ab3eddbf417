Imports System.Net.Mail
Imports Skidata.Services
Imports GApplication
Imports GBasic.GeneralModule
Imports GData

''' <summary>
'''  Implements a MyInstance which controls the mail actions of the cash desk services.
''' </summary>
Public Class GEMailService
    Inherits EMailService

#Region "Singleton"
    Private Sub New()
        'Singleton
    End Sub

    Public Shared ReadOnly Property MyInstance As GEMailService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GEMailService()
            End If
            Return _myInstance
        End Get
    End Property
    Private Shared _myInstance As GEMailService
#End Region 'Singleton

#Region "IEMailService"
    ''' <summary>
    '''  Gets the mail configuration of the application by MyInstance the configuration file of the application.
    ''' </summary>
    ''' <returns>
    '''  A <seealso cref="EMailConfigurationView">mail configuration</seealso> or <c>Nothing</c>,
    '''  if the mail configuration can not be extracted.
    ''' </returns>
    Public Overrides Function GetEMailConfiguration() As EMailConfigurationView
        ' FindCompany fills this fresh company object for the current MyGData.CompanyCode.
        Dim comp As New GData.GCompany
        If MyGData.FindCompany(MyGData.CompanyCode, comp) Then
            Return New EMailConfigurationView(SettingsLevelEnum.Application) With {
                .Login = comp.MailServerLogin.Value,
                .Password = comp.MailServerPwd.Value,
                .ShipperAddress = comp.Mail.Value,
                .SMTPPortNumber = comp.MailServerPort,
                .SMTPServerAddress = comp.MailServerName.Value,
                .UseSSLEncryption = comp.MailSSL.Value}
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    '''  Checks the EMailConfiguration of the application.
    ''' </summary>
    ''' <param name="eMailConfiguration">
    '''  The <seealso cref="EMailConfigurationView">EMail configuration</seealso> which should be validated.
    ''' </param>
    ''' <returns>
    '''  A <seealso cref="EMailConfigurationValidationView">validation view</seealso>.
    '''  -In case the <paramref name="eMailConfiguration"/> is set to <paramref name="Nothing"/> or 
    '''  the <seealso cref="EMailConfigurationView.SMTPServerAddress"/> inside the eMailConfiguration
    '''  is not set, the method returns a <seealso cref="EMailConfigurationValidationView">validation view</seealso> with 
    '''  <seealso cref="EMailConfigurationValidationValueEnum.Error_NoSMTPServerConfigured"/>.
    '''  -Otherwise the e-mail head configuration will be validated.
    ''' </returns>
    Public Overrides Function ValidateEMailConfiguration(eMailConfiguration As EMailConfigurationView) As EMailConfigurationValidationView
        ' A missing configuration is left to the base class. Otherwise only the SMTP server
        ' address is checked, and login, port and sender are not validated.
        If eMailConfiguration Is Nothing Then
            Return MyBase.ValidateEMailConfiguration(eMailConfiguration)
        ElseIf String.IsNullOrEmpty(eMailConfiguration.SMTPServerAddress) Then
            Return New EMailConfigurationValidationView(EMailConfigurationValidationValueEnum.Error_NoSMTPServerConfigured)
        Else
            Return New EMailConfigurationValidationView(EMailConfigurationValidationValueEnum.Success)
        End If

    End Function

    ''' <summary>
    '''  Sends an e-mail based on the given configuration values. 
    ''' </summary>
    ''' <param name="eMailConfiguration">
    '''  The <seealso cref="EMailConfigurationView">configuration view</seealso> containing all settings for an e-mail.
    ''' </param>
    ''' <param name="eMail">
    '''  The <seealso cref="EMailView">e-mail view</seealso>, defining the login information 
    '''  for the mail server as well as the content of the e-mail.
    ''' </param>
    ''' <returns>
    '''  A <seealso cref="ValidationView">ValidationView</seealso> which indicates whether or not the configuration value has been saved.
    ''' </returns>
    Public Overrides Function SendEMail(eMailConfiguration As EMailConfigurationView,
                                        eMail As EMailView) As ValidationView
        ' If either argument is Nothing, the base class handles the call.
        If eMailConfiguration Is Nothing Or eMail Is Nothing Then
            Return MyBase.SendEMail(eMailConfiguration, eMail)
        Else
            Dim CCsBCCsArray() As String = Nothing
            Dim to_address As String
            ' AddressTo may be a ';'-separated list. The first entry goes to the constructor and
            ' the others are added to To, so "a@x;b@y" gives to_address "a@x" and To also gets
            ' "b@y".
            If eMail.AddressTo.Contains(";") Then
                CCsBCCsArray = eMail.AddressTo.Split(";"c)
                to_address = CCsBCCsArray(0)
            Else
                to_address = eMail.AddressTo
            End If

            Dim mail As New MailMessage(eMail.AddressFrom, to_address, eMail.Subject, eMail.Body)
            ' The loop starts at 1 because entry 0 is already the constructor recipient.
            If CCsBCCsArray IsNot Nothing AndAlso CCsBCCsArray.Length > 0 Then
                For i As Integer = 1 To CCsBCCsArray.Length - 1
                    If Not String.IsNullOrWhiteSpace(CCsBCCsArray(i)) Then mail.To.Add(CCsBCCsArray(i))
                Next i
            End If
            If Not String.IsNullOrEmpty(eMail.AddressCC) Then
                If eMail.AddressCC.Contains(";") Then
                    ' The split array is reused here; its To entries have already been added.
                    CCsBCCsArray = eMail.AddressCC.Split(";"c)

                    ' Entries are not trimmed. Empty entries, such as one after a trailing ';',
                    ' are skipped.
                    For Each [single] As String In CCsBCCsArray
                        If Not String.IsNullOrWhiteSpace([single]) Then mail.CC.Add([single])
                    Next

                Else
                    mail.CC.Add(eMail.AddressCC)
                End If
            End If

            If Not String.IsNullOrEmpty(eMail.AddressBCC) Then
                If eMail.AddressBCC.Contains(";") Then
                    CCsBCCsArray = eMail.AddressBCC.Split(";"c)

                    For Each [single] As String In CCsBCCsArray
                        If Not String.IsNullOrWhiteSpace([single]) Then mail.Bcc.Add([single])
                    Next

                Else
                    mail.Bcc.Add(eMail.AddressBCC)
                End If
            End If
            ' No delivery status notifications are requested from the server.
            mail.DeliveryNotificationOptions = DeliveryNotificationOptions.None
            Dim att As Attachment = Nothing
            ' eMail.Attachments must not be Nothing. Each entry is a file path, and Attachment
            ' opens the file here, outside the Try.
            If eMail.Attachments.Length > 1 Then
                For Each f In eMail.Attachments
                    mail.Attachments.Add(New Attachment(f))
                Next
            ElseIf eMail.Attachments.Length = 1 Then
                mail.Attachments.Add(New Attachment(eMail.Attachments(0)))
            End If

            Dim smtp As SmtpClient
            ' A port of 0 means no port is configured. The one-argument constructor then uses the
            ' SmtpClient default port from the application configuration, or 25.
            If eMailConfiguration.SMTPPortNumber = 0 Then
                smtp = New SmtpClient(eMailConfiguration.SMTPServerAddress)
            Else
                smtp = New SmtpClient(eMailConfiguration.SMTPServerAddress, eMailConfiguration.SMTPPortNumber)
            End If

            If eMailConfiguration.UseSSLEncryption Then
                smtp.EnableSsl = True
            End If
            ' Credentials are set only when a login is given. Without one, the client's default
            ' credentials stay in place.
            If Not String.IsNullOrEmpty(eMailConfiguration.Login) Then
                smtp.Credentials = New System.Net.NetworkCredential(eMailConfiguration.Login, eMailConfiguration.Password)
            End If
            Try
                smtp.Send(mail)
            Catch ex As Exception
                ' Send failures are returned as a failed validation holding the full exception
                ' text.
                mail.Dispose()
                Return New ValidationView(False, ex.ToString)
            Finally
                smtp.Dispose()
            End Try
            If Not att Is Nothing Then
                att.Dispose()
            End If
            ' Disposing the MailMessage also disposes the attachments it holds.
            mail.Dispose()
            Return New ValidationView(True)
        End If
    End Function

#End Region 'IEMailService

End Class
