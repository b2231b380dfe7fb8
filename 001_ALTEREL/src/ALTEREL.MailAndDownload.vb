' Sends tutoring mail by one of three routes and fetches files from a configured source, both
' driven by connection data that ReadTransferData supplies for a named entry. SendMail chooses by
' mail type: it opens the desktop mail client through a mailto URI, sends through SMTP with the
' stored sender account, or writes an .eml file through CreateFileMail. FileDownload chooses by
' protocol: a directory copy, an FTP or HTTP download, an asynchronous download through the shared
' UpDownLoader, or a WebDAV GET streamed to disk and checked against Content-Length. Each failure
' path passes the Boolean result to ErrorMessage, and the method returns whatever that variable
' then holds. Option Compare Text makes the "=" and Select Case string tests in this file
' case-insensitive.
Option Compare Text
Imports System
Imports System.Net

Partial Public Class ALTEREL


    ''' <summary>
    ''' The result starts as True and only ErrorMessage calls can change it. Mail type 3 ignores the
    ''' path that CreateFileMail returns, and a mail type matching no Case returns True without
    ''' doing anything. psTransferMode, psEnvironment and psINIFile matter only to the SMTP route.
    ''' </summary>
    Public Function SendMail(ByVal psSubject As String,
                             ByVal psBody As String,
                             ByVal piMailType As Integer,
                             Optional ByVal psTransferMode As String = "CommTutorRequest",
                             Optional ByVal psEnvironment As String = "",
                             Optional ByVal psINIFile As String = "") As Boolean

        Dim boValueReturned As Boolean

        boValueReturned = True

        Select Case piMailType
            ' Process.Start returns once the handler has been launched, so True here means the
            ' mail client was opened, not that a mail was sent.
            Case ciStandardMailer

                ' CrLf becomes Lf first, so that no stray CR is left in front of a %0A
                ' (csMailLineFeed).
                psBody = psBody.Replace(ControlChars.CrLf, ControlChars.Lf)
                ' The whole string is handed to the shell as a mailto URI, which is why subject and
                ' body are percent-encoded: "&", "?" or "#" in them stay text, line breaks become %0A.
                Dim psCommand As String = "mailto:" + sTutoringEMailAdr + "?subject=" + Uri.EscapeDataString(psSubject) + "&body=" + Uri.EscapeDataString(psBody)

                ' On Unix the URI is passed to xdg-open as one quoted argument. Backslashes and
                ' quotes become %5C and %22, so they cannot end or escape that argument.
                ' EscapeDataString already encodes these characters in subject and body, so only
                ' sTutoringEMailAdr is still affected at this point.
                Try
                    ' Mono reicht unter Linux keine URL an xdg-open weiter (Process.Start meldet "Datei nicht gefunden"), darum dort direkt.
                    If System.Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", ControlChars.Quote & psCommand.Replace("\", "%5C").Replace(ControlChars.Quote, "%22") & ControlChars.Quote) Else Process.Start(psCommand)
                Catch ex As System.ObjectDisposedException
                    ErrorMessage(boValueReturned, "Das Prozessobjekt wurde bereits verworfen.", "")
                Catch ex As System.InvalidOperationException
                    ErrorMessage(boValueReturned, "Es wurde kein Dateiname angegeben.", "")
                Catch ex As System.ComponentModel.Win32Exception
                    ErrorMessage(boValueReturned, "Beim Öffnen der zugehörigen Datei ist ein Fehler aufgetreten" + ControlChars.NewLine + _
                                                  "oder die in fileName angegebene Datei konnte nicht gefunden werden." + ControlChars.NewLine + _
                                                  "Sie müssen ein Mail-Programm installiert und konfiguriert haben, um die Mailfunktion nutzen zu können.", "")
                Catch ex As PlatformNotSupportedException
                    ErrorMessage(boValueReturned, " Dieser Member, die unter Linux oder macOS nicht unterstützt wird (nur .NET Core).", "")
                Catch
                    ' Any exception type not listed above is reported with the generic
                    ' csErrorOccurred text.
                    ErrorMessage(boValueReturned, csErrorOccurred, "")
                End Try

            ' SMTP route: host, port, sender address and password come from the transfer entry
            ' named by psTransferMode. The recipient is always sTutoringEMailAdr.
            Case ciCAD44Mailer
                Dim oMailMessage As New System.Net.Mail.MailMessage()

                Dim psProtocol As String = ""
                Dim psHost As String = ""
                Dim psPort As String = ""
                Dim psTutoringEmailSender As String = ""
                Dim psTutoringEmailSenderPwd As String = ""

                Dim lscsSmtp As System.Net.Mail.SmtpClient

                ReadTransferData(psProtocol, psHost, psPort, psTutoringEmailSender, psTutoringEmailSenderPwd, psTransferMode, psEnvironment, psINIFile, True)

                ' The MailAddress constructor throws on an empty or malformed sender. This happens
                ' outside the Try below, so that exception reaches the caller instead of
                ' ErrorMessage.
                oMailMessage.From = New System.Net.Mail.MailAddress(psTutoringEmailSender)
                oMailMessage.To.Add(sTutoringEMailAdr)
                oMailMessage.Subject = psSubject
                oMailMessage.Body = psBody
                oMailMessage.Priority = System.Net.Mail.MailPriority.Normal

                lscsSmtp = New System.Net.Mail.SmtpClient()

                'Initialisierung des SMTP-Clients
                lscsSmtp.Host = psHost
                ' CInt throws on an empty or non-numeric port, and the Port setter rejects 0,
                ' negative values and values above 65535. Both happen before the Try, so these
                ' exceptions also propagate to the caller.
                lscsSmtp.Port = CInt(psPort)
                'Zusätzliche Einstellungen
                lscsSmtp.EnableSsl = True
                ' This must be set before Credentials. Setting UseDefaultCredentials replaces the
                ' Credentials property, so assigning it afterwards would discard the account
                ' assigned on the next lines.
                lscsSmtp.UseDefaultCredentials = False
                lscsSmtp.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
                lscsSmtp.Credentials = New System.Net.NetworkCredential(psTutoringEmailSender, psTutoringEmailSenderPwd)


                Try

                    lscsSmtp.Send(oMailMessage)

                Catch ex As System.ArgumentNullException
                    ErrorMessage(boValueReturned, "Message ist null", "")
                Catch ex As System.ObjectDisposedException
                    ErrorMessage(boValueReturned, "Dieses Objekt wurde verworfen.", "")
                Catch ex As System.InvalidOperationException
                    ErrorMessage(boValueReturned, "Für diesen SmtpClient wird gerade ein SendAsync-Aufruf ausgeführt." + ControlChars.NewLine + _
                                                "oder From ist null" + ControlChars.NewLine + _
                                                "oder in den Eigenschaften To, CC und Bcc sind keine Empfänger angegeben." + ControlChars.NewLine + _
                                                "oder die DeliveryMethod-Eigenschaft ist auf Network festgelegt, und Host ist null." + ControlChars.NewLine + _
                                                "oder die DeliveryMethod-Eigenschaft ist auf Network festgelegt, und Host ist gleich der leeren Zeichenfolge ('')." + ControlChars.NewLine + _
                                                "oder DeliveryMethod - Eigenschaft wird auf Network festgelegt, und Port ist 0 (null), eine negative Zahl oder größer als 65,535.", "")
                Catch ex As System.Net.Mail.SmtpFailedRecipientsException
                    ' SmtpFailedRecipientsException derives from SmtpFailedRecipientException,
                    ' which derives from SmtpException. The catches therefore run from most to
                    ' least derived; any other order would make the later catches unreachable.
                    ErrorMessage(boValueReturned, "Die Message konnte an mindestens zwei Empfänger In To, CC oder Bcc nicht übermittelt werden.", "")
                Catch ex As System.Net.Mail.SmtpFailedRecipientException
                    ErrorMessage(boValueReturned, "Die Message konnte an einen der Empfänger In To, CC oder Bcc nicht übermittelt werden.", "")
                Catch ex As System.Net.Mail.SmtpException
                    ErrorMessage(boValueReturned, "Die Verbindung mit dem SMTP-Server ist fehlgeschlagen." + ControlChars.NewLine + _
                                                  "oder die Authentifizierung ist fehlgeschlagen." + ControlChars.NewLine + _
                                                  "oder beim Vorgang ist ein Timeout aufgetreten. Oder EnableSsl ist auf True festgelegt," + _
                                                  " die DeliveryMethod-Eigenschaft ist jedoch auf SpecifiedPickupDirectory oder PickupDirectoryFromIis festgelegt." + ControlChars.NewLine + _
                                                  "oder EnableSsl wird auf True, festgelegt, aber der SMTP-E-Mail-Server hat nicht STARTTLS in der Antwort auf den EHLO-Befehl angeboten.", "")
                Catch
                    ErrorMessage(boValueReturned, csErrorOccurred, "")
                End Try

            ' File route: the .eml path is discarded, and errors while writing the file are not
            ' caught here, so they propagate with the result still unset.
            Case 3
                CreateFileMail(psSubject, psBody)

        End Select

        Return boValueReturned

    End Function

    ''' <summary>
    ''' Builds a plain-text message with CRLF-ended header lines, a blank separator line and the
    ''' unchanged body. It writes the message to sFileMailMailPath under a name made from the
    ''' subject, a category tag and a random part, and returns the full path.
    ''' </summary>
    Public Function CreateFileMail(ByVal psSubject As String, ByVal psBody As String) As String
        Dim psContent As String
        Dim psFileName As String

        psContent = "MIME-Version:  1.0" + ControlChars.CrLf
        psContent = psContent + "From:           " + CourseID("", "", "", "", "") + "@mail.example" + ControlChars.CrLf
        psContent = psContent + "To: tutor@mail.example" + ControlChars.CrLf
        ' Format "r" yields the RFC 1123 pattern, which always labels the time GMT; using UtcNow
        ' keeps that label correct.
        psContent = psContent + "Date:           " + DateTime.UtcNow.ToString("r") + ControlChars.CrLf
        psContent = psContent + "Subject:        " + psSubject + ControlChars.CrLf
        psContent = psContent + "Content-Type: text/plain; charset=utf-8" + ControlChars.CrLf
        psContent = psContent + "Content-Transfer-Encoding: 8bit" + ControlChars.CrLf
        psContent = psContent + ControlChars.CrLf
        ' The body is written as given; its line breaks are not converted to CRLF, unlike the
        ' header lines.
        psContent = psContent + psBody + ControlChars.CrLf

        ' Example: subject "Frage [ALTEREL Support]" yields the subject, then csMailSeperator,
        ' then "HTHSupport-", then the random string and ".eml".
        psFileName = psSubject & csMailSeperator
        ' The categories are tested in this order and the first match wins, so a subject
        ' containing two labels gets the earlier tag. String.IndexOf with one string argument
        ' compares case-sensitively under the current culture; Option Compare Text does not affect
        ' it.
        If psSubject.IndexOf(GetText("HTHSupport_Label", "[ALTEREL Support]", "", "", "")) > -1 Then
            psFileName = psFileName & "HTHSupport-"
        ElseIf psSubject.IndexOf(GetText("Certificate_Wish", csTutoringEmailSubjectCertificate, "", "", "")) > -1 Then
            psFileName = psFileName & "CertificateWish-"
        ElseIf psSubject.IndexOf(GetText("Data_Transfer", csCertificateEmailSubjectCertificate, "", "", "")) > -1 Then
            psFileName = psFileName & "DataTransfer-"
        ElseIf psSubject.IndexOf(GetText("Org_Question", "Organisatorische Frage", "", "", "")) > -1 Then
            psFileName = psFileName & "OrgQuestion-"
        ElseIf psSubject.IndexOf(GetText("Actual_Certificate_Changed", "Das aktuelle Testat wurde geändert.", "", "", "")) > -1 Then
            ' This category appends csMappingSeperator instead of a word tag, giving
            ' subject@@&brvbar;<random>.eml before ToSaveFileName.
            psFileName = psFileName & csMappingSeperator
        ElseIf psSubject.IndexOf(GetText("Workflow_Question", "Strukturierung", "", "", "")) > -1 Then
            psFileName = psFileName & "WorkFlowQuestion-"
        Else
            ' Subjects matching no known label are tagged as processing requests.
            psFileName = psFileName & "ProcessingRequest-"
        End If
        psFileName = psFileName & RandomString(15, 8) & ".eml"
        ' ToSaveFileName is applied to the file name alone, so the folder path in
        ' sFileMailMailPath never passes through it.
        psFileName = sFileMailMailPath & ToSaveFileName(psFileName)
        ' False means an existing file of that name is overwritten rather than appended to.
        My.Computer.FileSystem.WriteAllText(psFileName, psContent, False)

        Return psFileName

    End Function


    ''' <summary>
    ''' FindWindow is called with no class name, so it matches top-level windows by title alone. It
    ''' returns a window handle, or 0 if no window matches.
    ''' </summary>
    Public Function ExistsWindow(ByVal psWindowTitle As String) As Boolean
        Dim vlRc As Long
#Disable Warning BC42016 ' Impliziter Typ "String" in eine Konvertierung in "String".
        vlRc = FindWindow(vbNullString, psWindowTitle)
#Enable Warning BC42016 ' Impliziter Typ "String" in eine Konvertierung in "String".
        Return vlRc <> 0
    End Function

    ''' <summary>
    ''' Downloads psExternalFile from the source configured under psINIKey to psLocalFileName. The
    ''' stored sender account doubles as the login for FTP, HTTP and WebDAV. True means no failure
    ''' path reached ErrorMessage; for the asynchronous protocol it only means the download was
    ''' started.
    ''' </summary>
    Public Function FileDownload(ByVal psExternalFile As String,
                                 ByVal psLocalFileName As String,
                                 ByVal psINIKey As String,
                                 Optional ByVal psEnvironment As String = "",
                                 Optional ByVal psINIFile As String = ""
                                ) As Boolean

        Dim psProtocol As String = ""
        Dim psAddress As String = ""
        Dim psPort As String = ""
        Dim psTutoringEmailSender As String = ""
        Dim psTutoringEmailSenderPwd As String = ""
        Dim boValueReturned As Boolean = True

        ReadTransferData(psProtocol, psAddress, psPort, psTutoringEmailSender, psTutoringEmailSenderPwd, psINIKey, psEnvironment, psINIFile, True)

        ' Because of Option Compare Text, the protocol name from the configuration matches these
        ' constants regardless of case.
        Select Case psProtocol

            ' Ablage auf einer I.O. Drive
            Case csProtocolDirectory

                ' Address and file name are joined without a separator, so the configured address
                ' must end with one. CopyFile without an overwrite flag throws if the target
                ' already exists, and there is no Try here.
                My.Computer.FileSystem.CopyFile(psAddress + psExternalFile, psLocalFileName)

            Case csProtocolFTP

                Try
                    ' The arguments are: no progress UI, a 10000 ms connection timeout, and
                    ' overwrite of an existing local file.
                    My.Computer.Network.DownloadFile(psAddress + psExternalFile, psLocalFileName, psTutoringEmailSender, psTutoringEmailSenderPwd, False, 10000, True)
                Catch ex As System.Net.WebException
                    ErrorMessage(boValueReturned, "Die Anforderung wurde vom Zielwebserver abgelehnt.", "")
                Catch ex As System.ArgumentException
                    ErrorMessage(boValueReturned, "connectionTimeout ist kleiner gleich 0 (null).", "")
                Catch ex As System.InvalidOperationException
                    ErrorMessage(boValueReturned, "address enthält keinen Dateinamen.", "")
                Catch ex As System.TimeoutException
                    ErrorMessage(boValueReturned, "Der Server antwortet nicht innerhalb des Standardtimeouts (100 Sekunden).", "")
                Catch
                    ErrorMessage(boValueReturned, csErrorOccurred, "")
                End Try

            ' The security protocol is set on the process-wide ServicePointManager, so TLS 1.2
            ' stays in force for every later request in the process. On any failure the identical
            ' download is tried once more, and only errors from the second attempt are reported.
            Case csProtocolHTTP

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    My.Computer.Network.DownloadFile(psAddress + psExternalFile, psLocalFileName, psTutoringEmailSender, psTutoringEmailSenderPwd, False, 10000, True)

                Catch
                    Try
                        ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        My.Computer.Network.DownloadFile(psAddress + psExternalFile, psLocalFileName, psTutoringEmailSender, psTutoringEmailSenderPwd, False, 10000, True)
                    Catch ex As System.Net.WebException
                        ErrorMessage(boValueReturned, "Die Anforderung wurde vom Zielwebserver abgelehnt.", ex.Message)
                    Catch ex As System.ArgumentException
                        ErrorMessage(boValueReturned, "connectionTimeout ist kleiner gleich 0 (null).", "")
                    Catch ex As System.InvalidOperationException
                        ErrorMessage(boValueReturned, "address enthält keinen Dateinamen.", "")
                    Catch ex As System.TimeoutException
                        ErrorMessage(boValueReturned, "Der Server antwortet nicht innerhalb des Standardtimeouts (100 Sekunden).", "")
                    Catch
                        ErrorMessage(boValueReturned, csErrorOccurred, "")
                    End Try
                End Try

            ' DownloadFileAsync returns as soon as the transfer starts. Completion and later
            ' errors arrive through UpDownLoader's events, so this method cannot report them. The
            ' retry reuses whatever credentials the first attempt already assigned.
            Case csProtocolHTTPasync

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    UpDownLoader.Credentials = New NetworkCredential(psTutoringEmailSender, psTutoringEmailSenderPwd)
                    UpDownLoader.DownloadFileAsync(New Uri(psAddress + psExternalFile), psLocalFileName)

                Catch
                    Try
                        ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        UpDownLoader.DownloadFileAsync(New Uri(psAddress + psExternalFile), psLocalFileName)
                    Catch ex As System.Net.WebException
                        ErrorMessage(boValueReturned, "Der durch Kombinieren von BaseAddress und address gebildete URI ist ungültig.", "")
                    Catch ex As System.ArgumentException
                        ErrorMessage(boValueReturned, "Der Parameter address ist null" + ControlChars.NewLine + _
                                                      "oder der Parameter fileName ist null.", "")
                    Catch ex As System.InvalidOperationException
                        ErrorMessage(boValueReturned, "Die von fileName angegebene lokale Datei wird von einem anderen Thread verwendet.", "")
                    Catch
                        ErrorMessage(boValueReturned, csErrorOccurred, "")
                    End Try
                End Try

            ' WebDAV route: the joined URL gets the configured port if needed, is fetched with one
            ' GET, and is copied to disk in 4096-byte blocks. The copied byte count is then
            ' checked against Content-Length.
            Case csProtocolWebDav


                ' Cleaning externally file name
                psExternalFile = psAddress + psExternalFile

                ' Inserting PortNumber of its not included in Host (without Portnumber it will be set automatically )
                psExternalFile = InsertPort(psExternalFile, psPort)

                ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                ' Request-Objekt erstellen 
                Dim hwrGetFlags As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                Dim hwrUploadFlags As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                Dim hwrGetTimers As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                Dim hwrUploadTimers As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                Dim hwrGetResults As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                Dim hwrUploadResults As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(psExternalFile), System.Net.HttpWebRequest)
                ' Request mit Anmeldeinformationen versorgen 
                hwrGetFlags.Credentials = New NetworkCredential(psTutoringEmailSender, psTutoringEmailSenderPwd)


                ' Einstellungen des Request setzen 
                hwrGetFlags.Method = "GET"
                ' "Translate: f" asks a WebDAV server to return the file as stored instead of
                ' processing it as a script or page.
                hwrGetFlags.Headers.Add("Translate: f")


                ' Response in ein Objekt ablegen 
                Dim resp As HttpWebResponse

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    ' GetResponse throws WebException for error status codes, so a 404 or 401 ends
                    ' the method here with its message passed to ErrorMessage.
                    resp = DirectCast(hwrGetFlags.GetResponse(), HttpWebResponse)

                Catch ex As System.Net.WebException
                    ErrorMessage(boValueReturned, ex.Message, "")
                    Return boValueReturned
                Catch ex As System.InvalidCastException
                    ErrorMessage(boValueReturned, ex.Message, "")
                    Return boValueReturned
                End Try

                Dim BufferSize As Integer = 4096
                Dim MyBuffer() As Byte = New Byte(BufferSize - 1) {}
                Dim readCount As Integer = 0
                Dim BytesDownloaded As Long = 0
                Dim ServerFileSize As Long = 0
                ' If the header is missing, CLng receives an empty string and throws
                ' InvalidCastException. No Try surrounds this line, so that exception reaches the
                ' caller.
                ServerFileSize = CLng(resp.GetResponseHeader("Content-Length"))

                ' FileMode.Create truncates an existing local file, so a download that fails later
                ' leaves a partial file behind.
                Dim SourceStream As New System.IO.FileStream(psLocalFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Dim fs As System.IO.Stream = resp.GetResponseStream

                ' Read may return fewer bytes than requested before the end, so only readCount
                ' bytes are written each pass. It returns 0 only at the end of the stream.
                ' Example: 10000 bytes could arrive as 4096, 4096, 1808, then 0.
                Do
                    readCount = fs.Read(MyBuffer, 0, MyBuffer.Length)
                    If readCount > 0 Then
                        BytesDownloaded = BytesDownloaded + readCount
                        SourceStream.Write(MyBuffer, 0, readCount)
                    End If
                Loop While readCount > 0

                fs.Close()
                fs.Dispose()
                fs = Nothing

                SourceStream.Close()
                SourceStream.Dispose()
                SourceStream = Nothing

                ' Closing the response releases its connection. Without it, later requests to the
                ' same host can block waiting for a free connection.
                resp.Close()
                resp = Nothing

                ' Example: Content-Length 10000 but only 9000 bytes read reports the mismatch with
                ' its own caption, while the partial file stays on disk.
                If Not BytesDownloaded = ServerFileSize Then
                    ErrorMessage(boValueReturned, "The downloaded file did not download successfully, because the length of the downloaded file does not match the length of the file on the remote site.", "Download File Validation Failed")
                End If

            ' An unknown or empty protocol from the configuration ends up here.
            Case Else
                ErrorMessage(boValueReturned, csErrorOccurred, "")
        End Select

        Return boValueReturned

    End Function

    Private Function InsertPort(ByVal psAddress As String, ByVal psPort As String) As String

        Dim oUri As Uri
        If Not psPort = "" Then
            oUri = New Uri(psAddress)
            If Not oUri.IsDefaultPort Then Return psAddress
            Return New UriBuilder(oUri) With {.Port = CInt(psPort)}.Uri.AbsoluteUri
        Else
            Return psAddress
        End If
    End Function

End Class
