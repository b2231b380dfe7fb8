' Stand-in for the participant's mail client. It takes a mailto link (mailto:adresse?subject=...&body=...),
' as the desktop hands it on, decodes recipient, subject and body and keeps them as a message file
' (<zeitstempel>.eml) in its outbox: the folder in MAILCLIENT_OUTBOX, else ~/Postausgang. Nothing is sent.
'
' Aufruf: mono MailClient.exe "mailto:..."
Module MailClientProgram

    Function Main(asArgs As String()) As Integer
        If asArgs.Length < 1 OrElse Not asArgs(0).StartsWith("mailto:", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("Aufruf: MailClient ""mailto:adresse?subject=...&body=...""")
            Return 2
        End If
        Dim sLink As String = asArgs(0)
        Dim sRest As String = sLink.Substring("mailto:".Length)
        Dim iQuery As Integer = sRest.IndexOf("?"c)
        Dim sTo As String = Uri.UnescapeDataString(If(iQuery < 0, sRest, sRest.Substring(0, iQuery)))
        Dim sSubject As String = ""
        Dim sBody As String = ""
        Dim asCc As New List(Of String)
        If iQuery >= 0 Then
            For Each sField As String In sRest.Substring(iQuery + 1).Split("&"c)
                Dim iEqual As Integer = sField.IndexOf("="c)
                If iEqual < 0 Then Continue For
                Dim sValue As String = Uri.UnescapeDataString(sField.Substring(iEqual + 1))
                ' Only subject, body, to and cc are read; bcc and any other header field of the
                ' link are dropped, while a mailto handler following RFC 6068 would take bcc too.
                Select Case sField.Substring(0, iEqual).ToLowerInvariant()
                    Case "subject" : sSubject = sValue
                    Case "body" : sBody = sValue
                    Case "to" : sTo = sTo & If(sTo.Length > 0, ", ", "") & sValue
                    Case "cc" : asCc.Add(sValue)
                End Select
            Next
        End If

        Dim sOutbox As String = Environment.GetEnvironmentVariable("MAILCLIENT_OUTBOX")
        If String.IsNullOrEmpty(sOutbox) Then sOutbox = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Postausgang")
        Directory.CreateDirectory(sOutbox)
        Dim sFile As String = Path.Combine(sOutbox, DateTime.Now.ToString("yyyyMMddHHmmssfff") & "-" & Process.GetCurrentProcess().Id & ".eml")
        Dim sMessage As String = "To: " & sTo & vbCrLf &
                                 If(asCc.Count > 0, "Cc: " & String.Join(", ", asCc) & vbCrLf, "") &
                                 "Subject: " & sSubject & vbCrLf &
                                 "X-Mailto: " & sLink.Replace(vbCr, "").Replace(vbLf, "") & vbCrLf &
                                 vbCrLf &
                                 sBody.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) & vbCrLf
        File.WriteAllText(sFile & ".part", sMessage, New Text.UTF8Encoding(False))
        File.Move(sFile & ".part", sFile)
        Console.WriteLine("Nachricht abgelegt: " & sFile)
        Return 0
    End Function

End Module
