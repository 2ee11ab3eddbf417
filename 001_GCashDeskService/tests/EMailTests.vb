Imports Skidata.Services
Imports Xunit

''' <summary>
''' E-mail: the company's mail settings, sent over SMTP to the local receiver.
''' </summary>
Public Class EMailTests

    ''' <summary>
    ''' The receiver is started with the desk because the configuration under test must point at its
    ''' address and port.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
        SmtpReceiver.Start()
    End Sub

    Private ReadOnly Property Mail As EMailServiceManager = EMailServiceManager.MyInstance

    <Fact>
    Public Sub AMailIsSentThroughTheCompanysServerToEachRecipient()
        Dim configuration = Mail.GetEMailConfiguration()
        Assert.Equal("127.0.0.1", configuration.SMTPServerAddress)
        Assert.Equal(SmtpReceiver.Port, configuration.SMTPPortNumber)
        Assert.Equal(EMailConfigurationValidationValueEnum.Success, Mail.ValidateEMailConfiguration(configuration).Value)
        Dim subject = "Your tickets " & Guid.NewGuid().ToString("N")
        ' Counting the messages already received lets the lookups below skip mail left by earlier
        ' tests.
        Dim received = SmtpReceiver.Messages().Length

        ' Two recipients separated by a semicolon plus one CC make three envelope recipients,
        ' which the received header joins with comma and space.
        Dim sent = Mail.SendEMail(configuration, New EMailView With {.AddressFrom = configuration.ShipperAddress, .AddressTo = "anna@example.org;bob@example.org",
                                  .AddressCC = "desk@valley.example", .Subject = subject, .Body = "Two day passes.", .Attachments = New String() {}})

        Assert.True(sent.Value, sent.Message)
        ' Assert.Single on the fresh Guid subject checks that exactly one new message carries it.
        Dim message = Assert.Single(SmtpReceiver.Messages().Skip(received), Function(m) m.Contains(subject))
        Assert.Contains("X-Envelope-From: tickets@valley.example", message)
        Assert.Contains("X-Envelope-To: anna@example.org, bob@example.org, desk@valley.example", message)
        Assert.Contains("Two day passes.", message)

        ' A list that ends with its separator names no more recipients.
        sent = Mail.SendEMail(configuration, New EMailView With {.AddressFrom = configuration.ShipperAddress, .AddressTo = "anna@example.org;",
                              .AddressCC = "desk@valley.example;", .Subject = subject & " again", .Body = "Two day passes.", .Attachments = New String() {}})
        Assert.True(sent.Value, sent.Message)
        ' The " again" suffix selects only the second message; its envelope lists just the two
        ' real addresses.
        Assert.Contains("X-Envelope-To: anna@example.org, desk@valley.example", Assert.Single(SmtpReceiver.Messages().Skip(received), Function(m) m.Contains(subject & " again")))
    End Sub

    <Fact>
    Public Sub AConfigurationWithoutServerIsRefused()
        Dim configuration = Mail.GetEMailConfiguration()
        ' Emptying the server address is the only change from the valid configuration, so the
        ' error comes from it alone.
        configuration.SMTPServerAddress = ""

        Assert.Equal(EMailConfigurationValidationValueEnum.Error_NoSMTPServerConfigured, Mail.ValidateEMailConfiguration(configuration).Value)
    End Sub

End Class
