Option Compare Text
Imports System.Net

Partial Public Class ALTEREL

    ' *****************************************
    '
    '   Kommunikation mit dem Heimserver: Übertragungsdaten, Hochladen, Anfragen
    '
    ' *****************************************

    ''' <summary>
    ''' Liest die Übertragungsdaten eines Kommunikationswegs (psINIKey, z.B. CommTutorRequest) aus
    ''' dem Abschnitt [Kommunikation-&lt;Umgebung&gt;] der allgemeinen INI-Datei. Der Wert hat die
    ''' Felder "Protokoll;Adresse;Port;Benutzer;Passwort", z.B.
    ''' CommReportTransfer=Webdav;http://heimserver.example/transfer/;8080;kurs44;geheim.
    ''' Die Adresse darf Umgebungsvariablen und die Pfad-Platzhalter (%CompleteHomePath% ...)
    ''' enthalten. Gibt False zurück, wenn für den Weg nichts eingetragen ist.
    ''' </summary>
    Public Function ReadTransferData(ByRef psProtocol As String,
                                     ByRef psAddress As String,
                                     ByRef psPort As String,
                                     ByRef psUser As String,
                                     ByRef psPassword As String,
                                     ByVal psINIKey As String,
                                     Optional ByVal psEnvironment As String = "",
                                     Optional ByVal psINIFile As String = "",
                                     Optional ByVal pbUseEnvironment As Boolean = True) As Boolean

        Dim sSection As String = "Kommunikation"
        Dim sTransferData As String

        If isEmpty(psINIFile) Then psINIFile = sGeneralIniFile
        If isEmpty(psEnvironment) Then psEnvironment = sCourseEnvironment
        ' Ohne Umgebung gilt der Abschnitt [Kommunikation] für alle Kursumgebungen.
        If pbUseEnvironment Then sSection = sSection & "-" & psEnvironment

        sTransferData = INI_ReadValue(sSection, psINIKey, "", psINIFile)

        psProtocol = GetIniParameter(sTransferData, 0).Trim
        psAddress = GetIniParameter(sTransferData, 1).Trim
        psPort = GetIniParameter(sTransferData, 2).Trim
        psUser = GetIniParameter(sTransferData, 3).Trim
        ' Das Passwort bleibt, wie es steht; Leerzeichen können dazugehören.
        psPassword = GetIniParameter(sTransferData, 4)

        psAddress = ReplacePathPlaceholders(System.Environment.ExpandEnvironmentVariables(psAddress))

        Return Not isEmpty(sTransferData)

    End Function

    ''' <summary>
    ''' Ob ein Kommunikationsweg im Modus piCommMode Übertragungsdaten (Server, Login) braucht.
    ''' Für Admin-Modus, Betreueranfrage, Testatübermittlung, Startmeldung und Betreuerverbindung
    ''' ist das ab dem Modus ciComm...MinTransferData der Fall; die INI-Aktualisierung braucht sie,
    ''' wenn sie eingeschaltet ist (pbUpdateCAD44INI); Download-Link und INI-Upload immer.
    ''' </summary>
    Public Function isTransferDataRequired(ByVal psINIKey As String, ByVal piCommMode As Integer, Optional ByVal pbUpdateCAD44INI As Boolean = False) As Boolean

        Select Case psINIKey
            Case csCommAdminMode
                Return piCommMode >= ciCommAdminModeMinTransferData
            Case csCommTutorRequest
                Return piCommMode >= ciCommTutorRequestMinTransferData
            Case csCommReportTransfer
                Return piCommMode >= ciCommReportTransferMinTransferData
            Case csCommStartup
                Return piCommMode >= ciCommStartupMinTransferData
            Case csCommTutorConnect
                Return piCommMode >= ciCommTutorConnectMinTransferData
            Case csCommCAD44INIUpdate
                Return pbUpdateCAD44INI
            Case csCommDownloadLink, csCommUploadINI
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Legt psLocalFileName unter dem Namen psExternalFile auf der Gegenseite ab, mit Protokoll,
    ''' Adresse, Port und Login der Übertragungsdaten von psINIKey (Gegenstück zu FileDownload).
    ''' Returns True unless an error was reported through ErrorMessage; for HTTPasync True only
    ''' means "started".
    ''' </summary>
    Public Function FileUpload(ByVal psLocalFileName As String,
                               ByVal psExternalFile As String,
                               ByVal psINIKey As String,
                               Optional ByVal psEnvironment As String = "",
                               Optional ByVal psINIFile As String = ""
                              ) As Boolean

        Dim sProtocol As String = ""
        Dim sAddress As String = ""
        Dim sPort As String = ""
        Dim sUser As String = ""
        Dim sPassword As String = ""
        Dim bValueReturned As Boolean = True

        ReadTransferData(sProtocol, sAddress, sPort, sUser, sPassword, psINIKey, psEnvironment, psINIFile, True)

        Select Case sProtocol

            ' Ablage auf einem Verzeichnis (Laufwerk oder Netzpfad)
            Case csProtocolDirectory

                Try
                    ' Ein vorhandener Stand auf der Gegenseite wird ersetzt (z.B. die Testatdatei
                    ' bei jeder Übermittlung).
                    My.Computer.FileSystem.CopyFile(psLocalFileName, sAddress + psExternalFile, True)
                Catch ex As System.IO.IOException
                    ErrorMessage(bValueReturned, GetText("Upload_Not_Stored", "Die Datei konnte nicht im Übertragungsverzeichnis abgelegt werden."), ex.Message)
                Catch ex As System.UnauthorizedAccessException
                    ErrorMessage(bValueReturned, GetText("Upload_No_Write_Permission", "Keine Schreibberechtigung im Übertragungsverzeichnis."), ex.Message)
                Catch ex As System.Exception
                    ErrorMessage(bValueReturned, csErrorOccurred, ex.Message)
                End Try

            Case csProtocolFTP, csProtocolHTTP

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' FTP legt die Datei mit STOR ab, HTTP sendet sie per POST (multipart/form-data);
                    ' showUI False, connectionTimeout 10000 ms wie beim Herunterladen.
                    My.Computer.Network.UploadFile(psLocalFileName, sAddress + psExternalFile, sUser, sPassword, False, 10000)
                Catch ex As System.Net.WebException
                    ErrorMessage(bValueReturned, GetText("Upload_Rejected", "Die Anforderung wurde vom Zielserver abgelehnt."), ex.Message)
                Catch ex As System.IO.FileNotFoundException
                    ErrorMessage(bValueReturned, GetText("Upload_File_Not_Found", "Die hochzuladende Datei wurde nicht gefunden."), psLocalFileName)
                Catch ex As System.TimeoutException
                    ErrorMessage(bValueReturned, GetText("Server_Timeout", "Der Server antwortet nicht innerhalb des Timeouts."), ex.Message)
                Catch ex As System.Exception
                    ErrorMessage(bValueReturned, csErrorOccurred, ex.Message)
                End Try

            Case csProtocolHTTPasync

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    UpDownLoader.Credentials = New NetworkCredential(sUser, sPassword)
                    ' UploadFileAsync kehrt zurück, sobald die Übertragung begonnen hat; Ende und
                    ' Fehler kommen über die Ereignisse von UpDownLoader.
                    UpDownLoader.UploadFileAsync(New Uri(sAddress + psExternalFile), psLocalFileName)
                Catch ex As System.Net.WebException
                    ErrorMessage(bValueReturned, GetText("Upload_Invalid_URI", "Der aus Adresse und Dateiname gebildete URI ist ungültig."), ex.Message)
                Catch ex As System.UriFormatException
                    ErrorMessage(bValueReturned, GetText("Upload_Invalid_URI", "Der aus Adresse und Dateiname gebildete URI ist ungültig."), ex.Message)
                Catch ex As System.Exception
                    ErrorMessage(bValueReturned, csErrorOccurred, ex.Message)
                End Try

            ' Wie beim Herunterladen setzt nur WebDAV den eingetragenen Port ein.
            Case csProtocolWebDav

                Dim sTarget As String = InsertPort(sAddress + psExternalFile, sPort)

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    Dim abContent() As Byte = My.Computer.FileSystem.ReadAllBytes(psLocalFileName)
                    ' Request-Objekt erstellen und mit Anmeldeinformationen versorgen
                    Dim hwrPut As HttpWebRequest = DirectCast(HttpWebRequest.Create(sTarget), HttpWebRequest)
                    hwrPut.Credentials = New NetworkCredential(sUser, sPassword)
                    hwrPut.Method = "PUT"
                    hwrPut.ContentType = "application/octet-stream"
                    hwrPut.ContentLength = abContent.Length
                    hwrPut.Timeout = 10000

                    Using sRequestStream As System.IO.Stream = hwrPut.GetRequestStream()
                        sRequestStream.Write(abContent, 0, abContent.Length)
                    End Using

                    ' Eine Antwort außerhalb 2xx wirft eine WebException.
                    Using resp As HttpWebResponse = DirectCast(hwrPut.GetResponse(), HttpWebResponse)
                    End Using

                Catch ex As System.Net.WebException
                    ErrorMessage(bValueReturned, ex.Message, sTarget)
                Catch ex As System.IO.IOException
                    ErrorMessage(bValueReturned, GetText("Upload_File_Not_Readable", "Die hochzuladende Datei konnte nicht gelesen werden."), ex.Message)
                Catch ex As System.Exception
                    ErrorMessage(bValueReturned, csErrorOccurred, ex.Message)
                End Try

            ' Ein unbekanntes oder leeres Protokoll wird als allgemeiner Fehler gemeldet.
            Case Else
                ErrorMessage(bValueReturned, csErrorOccurred, "")
        End Select

        Return bValueReturned

    End Function

    ''' <summary>
    ''' Schickt eine Anfrage (Formularfelder "name=wert&amp;...") an die Adresse der
    ''' Übertragungsdaten von psINIKey und gibt die Antwort des Heimservers zurück, bei einem Fehler
    ''' "". Ohne psRequest meldet sie Kurs-ID, Programm und einen Testwert (Feld "test"), den der
    ''' Heimserver bestätigt (csHTTPTestRequestOK).
    ''' </summary>
    Public Function HTTPRequestSend(ByVal psINIKey As String,
                                    Optional ByVal psRequest As String = "",
                                    Optional ByVal psEnvironment As String = "",
                                    Optional ByVal psINIFile As String = ""
                                   ) As String

        Dim sProtocol As String = ""
        Dim sAddress As String = ""
        Dim sPort As String = ""
        Dim sUser As String = ""
        Dim sPassword As String = ""
        Dim bValueReturned As Boolean = True
        Dim sAnswer As String = ""

        ReadTransferData(sProtocol, sAddress, sPort, sUser, sPassword, psINIKey, psEnvironment, psINIFile, True)

        If isEmpty(psRequest) Then
            psRequest = "kursid=" & Uri.EscapeDataString(CourseID()) _
                      & "&programm=" & Uri.EscapeDataString(sCAD44Program & "") _
                      & "&test=" & Timestamp()
        End If

        Select Case sProtocol
            Case csProtocolHTTPRequest, csProtocolHTTP

                sAddress = InsertPort(sAddress, sPort)

                Try
                    ' Sicherheitsprotokoll Verschlüsselung festlegen, welche verwendet wird.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    Using wcRequest As New WebClient()
                        wcRequest.Credentials = New NetworkCredential(sUser, sPassword)
                        wcRequest.Encoding = System.Text.Encoding.UTF8
                        wcRequest.Headers.Add(HttpRequestHeader.ContentType, "application/x-www-form-urlencoded")
                        sAnswer = wcRequest.UploadString(sAddress, "POST", psRequest)
                    End Using

                Catch ex As System.Net.WebException
                    ErrorMessage(bValueReturned, GetText("Request_Not_Answered", "Die Anfrage wurde vom Heimserver nicht beantwortet."), ex.Message)
                    sAnswer = ""
                Catch ex As System.Exception
                    ErrorMessage(bValueReturned, csErrorOccurred, ex.Message)
                    sAnswer = ""
                End Try

            Case Else
                ErrorMessage(bValueReturned, csErrorOccurred, "")
        End Select

        Return sAnswer

    End Function

    ''' <summary>
    ''' Bietet die Downloads aus [Downloads] der allgemeinen INI im DownloadScreen zur Wahl an
    ''' (DownloadNN=Datei;Entpacken Y/N;Löschpfad, höchstens neun) und holt die gewählte Datei über
    ''' den Download-Link (CommDownloadLink) in den Ordner psLocalFolder (leer: Heimordner). Vorher
    ''' wird der Löschpfad entfernt (der alte Stand); bei Entpacken=Y wird das ZIP-Archiv in den
    ''' Ordner entpackt. False, wenn nichts gewählt wurde oder ein Schritt scheiterte.
    ''' </summary>
    Private Function DownloadChosenFile(ByVal psLocalFolder As String) As Boolean

        Dim asOffered(,) As String = Nothing
        Dim oScreen As New DownloadScreen()
        Dim sLocalFile As String
        Dim sDeletePath As String
        Dim bValueReturned As Boolean = True

        FillMultiDimArray("Downloads", asOffered, 3)
        ' Nicht belegte Zeilen brauchen "", sonst zeigt DownloadScreen ihre Schaltfläche.
        For i As Integer = 0 To oScreen.asDownloads.GetUpperBound(0)
            For j As Integer = 0 To oScreen.asDownloads.GetUpperBound(1)
                If i <= asOffered.GetUpperBound(0) Then
                    oScreen.asDownloads(i, j) = asOffered(i, j + 1) & ""
                Else
                    oScreen.asDownloads(i, j) = ""
                End If
            Next
        Next
        oScreen.ShowDialog()
        If Not oScreen.bDoDownload Then
            oScreen.Dispose()
            Return False
        End If

        If isEmpty(psLocalFolder) Then psLocalFolder = sCompleteHomePath
        If Not (psLocalFolder.EndsWith("\") Or psLocalFolder.EndsWith("/")) Then psLocalFolder = psLocalFolder & csFolderSeparator
        sLocalFile = psLocalFolder & oScreen.sFileName

        ' Alten Stand entfernen (Ordner samt Inhalt oder Datei)
        sDeletePath = ReplacePathPlaceholders(System.Environment.ExpandEnvironmentVariables(oScreen.sDeletePath & ""))
        Try
            If isNotEmpty(sDeletePath) Then
                If My.Computer.FileSystem.DirectoryExists(sDeletePath) Then
                    My.Computer.FileSystem.DeleteDirectory(sDeletePath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                ElseIf My.Computer.FileSystem.FileExists(sDeletePath) Then
                    My.Computer.FileSystem.DeleteFile(sDeletePath)
                End If
            End If
        Catch ex As System.Exception
            ErrorMessage(bValueReturned, GetText("Download_Old_Not_Deleted", "Der alte Stand konnte nicht entfernt werden."), sDeletePath)
        End Try

        If bValueReturned Then bValueReturned = FileDownload(oScreen.sFileName, sLocalFile, csCommDownloadLink, "", "")

        If bValueReturned And areEqual(oScreen.sExtractPathFlag, csYes) And sLocalFile.EndsWith(csZIPExtension, StringComparison.OrdinalIgnoreCase) Then
            Try
                System.IO.Compression.ZipFile.ExtractToDirectory(sLocalFile, psLocalFolder)
            Catch ex As System.Exception
                ErrorMessage(bValueReturned, GetText("Download_Not_Extracted", "Das Archiv konnte nicht entpackt werden."), ex.Message)
            End Try
        End If

        oScreen.Dispose()
        Return bValueReturned

    End Function

End Class
