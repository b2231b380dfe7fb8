' Stand-in for the course's home server (Heimserver). It serves and stores the files of one folder
' over HTTP and WebDAV (one HTTP port: GET/HEAD, PUT, POST multipart/form-data) and over FTP
' (passive mode), each behind the one login it was started with (HTTP Basic, FTP USER/PASS), and
' answers the home-server request (a form POST as ALTEREL's HTTPRequestSend sends it) from the
' fields the request carries: each field is confirmed as "name=ok" (or "name=leer" when empty) and
' the request is kept as a line of Anfragen.log in the folder.
'
' Aufruf: mono HomeServer.exe <ordner> <http-port> <ftp-port> <benutzer> <passwort>
' Both servers listen on 127.0.0.1 only. Runs until the process is ended.

Module HomeServerProgram

    Private sRoot As String
    Private sUser As String
    Private sPassword As String
    Private ReadOnly oLogLock As New Object()

    Function Main(asArgs As String()) As Integer
        If asArgs.Length < 5 Then
            Console.Error.WriteLine("Aufruf: HomeServer <ordner> <http-port> <ftp-port> <benutzer> <passwort>")
            Return 2
        End If
        sRoot = Path.GetFullPath(asArgs(0))
        Directory.CreateDirectory(sRoot)
        sUser = asArgs(3)
        sPassword = asArgs(4)

        Dim oHttp As New HttpListener()
        oHttp.Prefixes.Add("http://127.0.0.1:" & CInt(asArgs(1)) & "/")
        oHttp.Start()
        Dim oFtp As New TcpListener(IPAddress.Loopback, CInt(asArgs(2)))
        oFtp.Start()

        Dim tFtp As New Thread(Sub() FtpAcceptLoop(oFtp)) With {.IsBackground = True}
        tFtp.Start()
        Console.WriteLine("HomeServer " & sRoot & ": HTTP/WebDAV 127.0.0.1:" & asArgs(1) & ", FTP 127.0.0.1:" & asArgs(2))

        Do
            Dim oContext As HttpListenerContext = oHttp.GetContext()
            ThreadPool.QueueUserWorkItem(Sub(o) HandleHttp(oContext))
        Loop
    End Function

    ''' <summary>Maps a path of the request (URL path or FTP name) into the folder; Nothing outside it.</summary>
    Private Function LocalPath(psRelative As String) As String
        Dim sPath As String = Path.GetFullPath(Path.Combine(sRoot, psRelative.TrimStart("/"c).Replace("/"c, Path.DirectorySeparatorChar)))
        If Not (sPath & Path.DirectorySeparatorChar).StartsWith(sRoot & Path.DirectorySeparatorChar) Then Return Nothing
        Return sPath
    End Function

    Private Sub StoreFile(psTarget As String, pabContent As Byte())
        Directory.CreateDirectory(Path.GetDirectoryName(psTarget))
        ' Erst unter anderem Namen schreiben, damit niemand eine halbe Datei liest.
        File.WriteAllBytes(psTarget & ".part", pabContent)
        If File.Exists(psTarget) Then File.Delete(psTarget)
        File.Move(psTarget & ".part", psTarget)
        Console.WriteLine("gespeichert: " & psTarget)
    End Sub

#Region "HTTP und WebDAV"

    Private Sub HandleHttp(poContext As HttpListenerContext)
        Dim oRequest As HttpListenerRequest = poContext.Request
        Dim oResponse As HttpListenerResponse = poContext.Response
        Try
            If Not isAuthorized(oRequest.Headers("Authorization")) Then
                oResponse.AddHeader("WWW-Authenticate", "Basic realm=""HomeServer""")
                Answer(oResponse, 401, "Anmeldung erforderlich")
                Return
            End If

            Dim sTarget As String = LocalPath(Uri.UnescapeDataString(oRequest.Url.AbsolutePath))
            If sTarget Is Nothing Then
                Answer(oResponse, 403, "Pfad außerhalb des Ordners")
                Return
            End If

            Select Case oRequest.HttpMethod
                Case "GET", "HEAD"
                    If Not File.Exists(sTarget) Then
                        Answer(oResponse, 404, "Nicht gefunden")
                        Return
                    End If
                    Dim abContent As Byte() = File.ReadAllBytes(sTarget)
                    oResponse.StatusCode = 200
                    oResponse.ContentType = "application/octet-stream"
                    oResponse.ContentLength64 = abContent.Length
                    If oRequest.HttpMethod = "GET" Then oResponse.OutputStream.Write(abContent, 0, abContent.Length)
                    oResponse.Close()

                Case "PUT"
                    Dim bExisted As Boolean = File.Exists(sTarget)
                    StoreFile(sTarget, ReadBody(oRequest))
                    Answer(oResponse, If(bExisted, 204, 201), "")

                Case "POST"
                    Dim abBody As Byte() = ReadBody(oRequest)
                    Dim sContentType As String = If(oRequest.ContentType, "")
                    If sContentType.StartsWith("multipart/form-data", StringComparison.OrdinalIgnoreCase) Then
                        Dim abFile As Byte() = FirstMultipartContent(abBody, sContentType)
                        If abFile Is Nothing Then
                            Answer(oResponse, 400, "Keine Datei im Formular")
                        Else
                            StoreFile(sTarget, abFile)
                            Answer(oResponse, 200, "gespeichert=" & Path.GetFileName(sTarget))
                        End If
                    Else
                        Answer(oResponse, 200, AnswerRequest(Encoding.UTF8.GetString(abBody)))
                    End If

                Case Else
                    Answer(oResponse, 405, "Methode nicht unterstützt")
            End Select
        Catch ex As Exception
            Console.Error.WriteLine("HTTP-Fehler: " & ex.Message)
            Try
                Answer(oResponse, 500, ex.Message)
            Catch
            End Try
        End Try
    End Sub

    Private Function isAuthorized(psHeader As String) As Boolean
        If String.IsNullOrEmpty(psHeader) OrElse Not psHeader.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim sPair As String
        Try
            sPair = Encoding.UTF8.GetString(Convert.FromBase64String(psHeader.Substring(6).Trim()))
        Catch
            Return False
        End Try
        Dim iColon As Integer = sPair.IndexOf(":"c)
        If iColon < 0 Then Return False
        Return String.Equals(sPair.Substring(0, iColon), sUser, StringComparison.OrdinalIgnoreCase) AndAlso sPair.Substring(iColon + 1) = sPassword
    End Function

    Private Function ReadBody(poRequest As HttpListenerRequest) As Byte()
        Using oMemory As New MemoryStream()
            poRequest.InputStream.CopyTo(oMemory)
            Return oMemory.ToArray()
        End Using
    End Function

    Private Sub Answer(poResponse As HttpListenerResponse, piStatus As Integer, psText As String)
        Dim abText As Byte() = Encoding.UTF8.GetBytes(psText)
        poResponse.StatusCode = piStatus
        poResponse.ContentType = "text/plain; charset=utf-8"
        poResponse.ContentLength64 = abText.Length
        poResponse.OutputStream.Write(abText, 0, abText.Length)
        poResponse.Close()
    End Sub

    ''' <summary>The content of the first part of a multipart/form-data body (the uploaded file).</summary>
    Private Function FirstMultipartContent(pabBody As Byte(), psContentType As String) As Byte()
        Dim iBoundary As Integer = psContentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase)
        If iBoundary < 0 Then Return Nothing
        Dim sBoundary As String = psContentType.Substring(iBoundary + 9).Trim(""""c)
        Dim abDelimiter As Byte() = Encoding.ASCII.GetBytes("--" & sBoundary)
        Dim iPart As Integer = IndexOf(pabBody, abDelimiter, 0)
        If iPart < 0 Then Return Nothing
        Dim iStart As Integer = IndexOf(pabBody, Encoding.ASCII.GetBytes(vbCrLf & vbCrLf), iPart)
        If iStart < 0 Then Return Nothing
        iStart += 4
        Dim iEnd As Integer = IndexOf(pabBody, Encoding.ASCII.GetBytes(vbCrLf & "--" & sBoundary), iStart)
        If iEnd < 0 Then Return Nothing
        Dim abContent(iEnd - iStart - 1) As Byte
        Array.Copy(pabBody, iStart, abContent, 0, iEnd - iStart)
        Return abContent
    End Function

    Private Function IndexOf(pabData As Byte(), pabPattern As Byte(), piFrom As Integer) As Integer
        For i As Integer = piFrom To pabData.Length - pabPattern.Length
            Dim bMatch As Boolean = True
            For j As Integer = 0 To pabPattern.Length - 1
                If pabData(i + j) <> pabPattern(j) Then
                    bMatch = False
                    Exit For
                End If
            Next
            If bMatch Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Answers a request "name=wert&amp;..." field by field ("name=ok", or "name=leer" for an empty
    ''' value) and keeps it as a line of Anfragen.log.
    ''' </summary>
    Private Function AnswerRequest(psBody As String) As String
        Dim asAnswer As New List(Of String)
        Dim asLogged As New List(Of String)
        For Each sField As String In psBody.Split("&"c)
            If sField.Length = 0 Then Continue For
            Dim iEqual As Integer = sField.IndexOf("="c)
            Dim sName As String = Uri.UnescapeDataString(If(iEqual < 0, sField, sField.Substring(0, iEqual)).Replace("+", " "))
            Dim sValue As String = If(iEqual < 0, "", Uri.UnescapeDataString(sField.Substring(iEqual + 1).Replace("+", " ")))
            asAnswer.Add(Uri.EscapeDataString(sName) & "=" & If(sValue.Length > 0, "ok", "leer"))
            asLogged.Add(sName & "=" & sValue)
        Next
        SyncLock oLogLock
            File.AppendAllText(Path.Combine(sRoot, "Anfragen.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & String.Join(vbTab, asLogged) & vbLf)
        End SyncLock
        Return String.Join("&", asAnswer)
    End Function

#End Region

#Region "FTP"

    Private Sub FtpAcceptLoop(poListener As TcpListener)
        Do
            Dim oClient As TcpClient = poListener.AcceptTcpClient()
            Dim tSession As New Thread(Sub() FtpSession(oClient)) With {.IsBackground = True}
            tSession.Start()
        Loop
    End Sub

    Private Sub FtpSession(poClient As TcpClient)
        Dim oPassive As TcpListener = Nothing
        Dim sCwd As String = "/"
        Dim sGivenUser As String = ""
        Dim bLoggedIn As Boolean = False
        Try
            Using poClient
                Dim oStream As NetworkStream = poClient.GetStream()
                Dim oReader As New StreamReader(oStream, New UTF8Encoding(False))
                Dim oWriter As New StreamWriter(oStream, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
                oWriter.WriteLine("220 HomeServer bereit")
                Do
                    Dim sLine As String = oReader.ReadLine()
                    If sLine Is Nothing Then Exit Do
                    Dim iSpace As Integer = sLine.IndexOf(" "c)
                    Dim sCommand As String = If(iSpace < 0, sLine, sLine.Substring(0, iSpace)).ToUpperInvariant()
                    Dim sArgument As String = If(iSpace < 0, "", sLine.Substring(iSpace + 1))

                    If Not bLoggedIn AndAlso Not {"USER", "PASS", "QUIT", "SYST", "FEAT", "OPTS", "NOOP"}.Contains(sCommand) Then
                        oWriter.WriteLine("530 Bitte anmelden")
                        Continue Do
                    End If

                    Select Case sCommand
                        Case "USER"
                            sGivenUser = sArgument
                            oWriter.WriteLine("331 Passwort erforderlich")
                        Case "PASS"
                            bLoggedIn = String.Equals(sGivenUser, sUser, StringComparison.OrdinalIgnoreCase) AndAlso sArgument = sPassword
                            oWriter.WriteLine(If(bLoggedIn, "230 Angemeldet", "530 Anmeldung fehlgeschlagen"))
                        Case "SYST"
                            oWriter.WriteLine("215 UNIX Type: L8")
                        Case "FEAT"
                            oWriter.WriteLine("211 Keine Erweiterungen")
                        ' MODE and STRU get 200 whatever their argument is, and nothing changes.
                        ' Transfers always go as a plain byte stream, whatever the client asks
                        ' for.
                        Case "OPTS", "NOOP", "MODE", "STRU"
                            oWriter.WriteLine("200 OK")
                        ' The TYPE argument is only echoed back. Unlike ASCII type in the FTP
                        ' standard, no line endings are ever converted, so RETR and STOR always
                        ' move the file's bytes unchanged.
                        Case "TYPE"
                            oWriter.WriteLine("200 Typ " & sArgument)
                        Case "PWD", "XPWD"
                            oWriter.WriteLine("257 """ & sCwd & """")
                        Case "CWD", "CDUP"
                            Dim sNew As String = If(sCommand = "CDUP", "..", sArgument)
                            sNew = If(sNew.StartsWith("/"), sNew, sCwd.TrimEnd("/"c) & "/" & sNew)
                            Dim sLocal As String = LocalPath(sNew)
                            If sLocal IsNot Nothing AndAlso Directory.Exists(sLocal) Then
                                sCwd = "/" & sLocal.Substring(sRoot.Length).Replace(Path.DirectorySeparatorChar, "/"c).Trim("/"c)
                                oWriter.WriteLine("250 Verzeichnis " & sCwd)
                            Else
                                oWriter.WriteLine("550 Verzeichnis nicht gefunden")
                            End If
                        Case "PASV", "EPSV"
                            If oPassive IsNot Nothing Then oPassive.Stop()
                            oPassive = New TcpListener(IPAddress.Loopback, 0)
                            oPassive.Start()
                            Dim iPort As Integer = CType(oPassive.LocalEndpoint, IPEndPoint).Port
                            If sCommand = "PASV" Then
                                oWriter.WriteLine("227 Entering Passive Mode (127,0,0,1," & (iPort \ 256) & "," & (iPort Mod 256) & ")")
                            Else
                                oWriter.WriteLine("229 Entering Extended Passive Mode (|||" & iPort & "|)")
                            End If
                        Case "SIZE"
                            Dim sLocal As String = FtpPath(sCwd, sArgument)
                            If sLocal IsNot Nothing AndAlso File.Exists(sLocal) Then
                                oWriter.WriteLine("213 " & New FileInfo(sLocal).Length)
                            Else
                                oWriter.WriteLine("550 Datei nicht gefunden")
                            End If
                        Case "RETR"
                            Dim sLocal As String = FtpPath(sCwd, sArgument)
                            If sLocal Is Nothing OrElse Not File.Exists(sLocal) Then
                                oWriter.WriteLine("550 Datei nicht gefunden")
                            ElseIf oPassive Is Nothing Then
                                oWriter.WriteLine("425 Erst PASV")
                            Else
                                oWriter.WriteLine("150 Sende " & sArgument)
                                Using oData As TcpClient = AcceptData(oPassive)
                                    Dim abContent As Byte() = File.ReadAllBytes(sLocal)
                                    oData.GetStream().Write(abContent, 0, abContent.Length)
                                End Using
                                oPassive.Stop() : oPassive = Nothing
                                oWriter.WriteLine("226 Übertragung abgeschlossen")
                            End If
                        Case "STOR"
                            Dim sLocal As String = FtpPath(sCwd, sArgument)
                            If sLocal Is Nothing Then
                                oWriter.WriteLine("553 Name nicht erlaubt")
                            ElseIf oPassive Is Nothing Then
                                oWriter.WriteLine("425 Erst PASV")
                            Else
                                oWriter.WriteLine("150 Empfange " & sArgument)
                                Using oData As TcpClient = AcceptData(oPassive), oMemory As New MemoryStream()
                                    oData.GetStream().CopyTo(oMemory)
                                    StoreFile(sLocal, oMemory.ToArray())
                                End Using
                                oPassive.Stop() : oPassive = Nothing
                                oWriter.WriteLine("226 Übertragung abgeschlossen")
                            End If
                        Case "QUIT"
                            oWriter.WriteLine("221 Auf Wiedersehen")
                            Exit Do
                        ' Directory listings (LIST, NLST), deleting, renaming and making
                        ' directories all end here with 502, unlike a full FTP server, which
                        ' offers them.
                        Case Else
                            oWriter.WriteLine("502 Befehl nicht unterstützt")
                    End Select
                Loop
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("FTP-Fehler: " & ex.Message)
        Finally
            If oPassive IsNot Nothing Then oPassive.Stop()
        End Try
    End Sub

    Private Function FtpPath(psCwd As String, psName As String) As String
        Return LocalPath(If(psName.StartsWith("/"), psName, psCwd.TrimEnd("/"c) & "/" & psName))
    End Function

    ''' <summary>Waits at most 10 seconds for the client's data connection.</summary>
    Private Function AcceptData(poPassive As TcpListener) As TcpClient
        Dim dtUntil As DateTime = DateTime.Now.AddSeconds(10)
        Do Until poPassive.Pending()
            If DateTime.Now > dtUntil Then Throw New TimeoutException("Keine Datenverbindung")
            Thread.Sleep(20)
        Loop
        Return poPassive.AcceptTcpClient()
    End Function

#End Region

End Module
