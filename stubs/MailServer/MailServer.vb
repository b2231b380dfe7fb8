' Stand-in for the course's mail server: an SMTP server on 127.0.0.1 that offers STARTTLS and a
' login (AUTH PLAIN/LOGIN, only after STARTTLS; TLS 1.0 to 1.2, since Mono's SmtpClient offers only TLS 1.0) and keeps every message it receives as an .eml file
' in its mail folder. The SMTP protocol itself is the SmtpServer package's; this program only
' configures it, checks the login and stores the messages. Started by start.sh.
'
' Aufruf: MailServer <port> <mailordner> <zertifikat.pfx> <zertifikatspasswort> <benutzer> <passwort>
Imports System.Buffers
Imports System.Security.Cryptography.X509Certificates
Imports SmtpServer
Imports SmtpServer.Authentication
Imports SmtpServer.Protocol
Imports SmtpServer.Storage

Module MailServerProgram

    Function Main(asArgs As String()) As Integer
        If asArgs.Length < 6 Then
            Console.Error.WriteLine("Aufruf: MailServer <port> <mailordner> <zertifikat.pfx> <zertifikatspasswort> <benutzer> <passwort>")
            Return 2
        End If
        Dim iPort As Integer = CInt(asArgs(0))
        Dim sMailFolder As String = asArgs(1)
        Directory.CreateDirectory(sMailFolder)
        Dim oCertificate As X509Certificate2 = X509CertificateLoader.LoadPkcs12FromFile(asArgs(2), asArgs(3))

        Dim oOptions = New SmtpServerOptionsBuilder() _
            .ServerName("localhost") _
            .Endpoint(New EndpointDefinitionBuilder() _
                          .Endpoint(New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, iPort)) _
                          .AllowUnsecureAuthentication(False) _
                          .AuthenticationRequired(True) _
                          .Certificate(oCertificate) _
                          .SupportedSslProtocols(Security.Authentication.SslProtocols.Tls Or Security.Authentication.SslProtocols.Tls11 Or Security.Authentication.SslProtocols.Tls12) _
                          .Build()) _
            .Build()

        Dim oServices As New SmtpServer.ComponentModel.ServiceProvider()
        oServices.Add(New FolderMessageStore(sMailFolder))
        oServices.Add(New LoginCheck(asArgs(4), asArgs(5)))

        Dim oServer As New SmtpServer.SmtpServer(oOptions, oServices)
        Console.WriteLine("MailServer 127.0.0.1:" & iPort & " -> " & sMailFolder)
        oServer.StartAsync(CancellationToken.None).GetAwaiter().GetResult()
        Return 0
    End Function

    ''' <summary>Keeps each received message as it arrived, one .eml file per message.</summary>
    Private Class FolderMessageStore
        Inherits MessageStore
        Private ReadOnly sFolder As String
        Private Shared iCount As Integer

        Sub New(psFolder As String)
            sFolder = psFolder
        End Sub

        Public Overrides Function SaveAsync(context As ISessionContext, transaction As IMessageTransaction, buffer As ReadOnlySequence(Of Byte), cancellationToken As CancellationToken) As Task(Of SmtpResponse)
            Dim iNumber As Integer = Interlocked.Increment(iCount)
            Dim sName As String = Path.Combine(sFolder, DateTime.Now.ToString("yyyyMMddHHmmssfff") & "-" & iNumber & ".eml")
            ' Erst unter anderem Namen schreiben, damit ein Leser nie eine halbe Nachricht sieht.
            File.WriteAllBytes(sName & ".part", buffer.ToArray())
            File.Move(sName & ".part", sName)
            Console.WriteLine("Nachricht gespeichert: " & sName)
            Return Task.FromResult(SmtpResponse.Ok)
        End Function
    End Class

    ''' <summary>Accepts exactly the one login the server was started with.</summary>
    Private Class LoginCheck
        Inherits UserAuthenticator
        Private ReadOnly sUser As String
        Private ReadOnly sPassword As String

        Sub New(psUser As String, psPassword As String)
            sUser = psUser
            sPassword = psPassword
        End Sub

        Public Overrides Function AuthenticateAsync(context As ISessionContext, user As String, password As String, cancellationToken As CancellationToken) As Task(Of Boolean)
            Dim bOK As Boolean = String.Equals(user, sUser, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(password, sPassword)
            Console.WriteLine("Anmeldung " & user & ": " & If(bOK, "ok", "abgelehnt"))
            Return Task.FromResult(bOK)
        End Function
    End Class

End Module
