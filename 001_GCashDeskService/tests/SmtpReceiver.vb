Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' The local SMTP receiver the e-mail tests send to (smtp_receiver.py, Python's standard smtpd),
''' started once per run on a free port of 127.0.0.1, which the start writes into the company's mail
''' settings of the run's data; each message it gets is a file of MailFolder.
''' </summary>
Public Module SmtpReceiver

    Public Port As Integer
    Public MailFolder As String
    Private _process As Process

    Public Sub Start()
        If _process IsNot Nothing Then Return
        MailFolder = Path.Combine(Path.GetTempPath(), "smtp-" & Guid.NewGuid().ToString("N"))
        Dim probe As New TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = DirectCast(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        _process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" {1} ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "smtp_receiver.py"), Port, MailFolder)) With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If Not _process.HasExited Then _process.Kill()
        For attempt = 1 To 50
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("The SMTP receiver did not start")
    End Sub

    ''' <summary>
    ''' The messages received so far, oldest first.
    ''' </summary>
    Public Function Messages() As String()
        If Not Directory.Exists(MailFolder) Then Return New String() {}
        Dim files = Directory.GetFiles(MailFolder, "*.eml")
        Array.Sort(files)
        Return Array.ConvertAll(files, Function(f) File.ReadAllText(f))
    End Function

End Module
