Imports System.Collections.ObjectModel
Imports System.IO.Compression
Imports System.Text.RegularExpressions

''' <summary>
''' ALTEREL's communication jobs against the stand-in servers (CommServers): each test starts the
''' library as the add-in does, from a copy of the shipped settings whose [Kommunikation-PPS] entries
''' it points at the servers, and looks at the result on the other side. Every dialog a job opens is
''' answered (Answered), its text kept in asMessages.
''' </summary>
<Collection("Heimserver")>
Public Class CommTests
    Inherits SettingsEnvironment

    ''' <summary>
    ''' One server set is shared by the whole collection, so files left in its folders by earlier
    ''' tests stay visible. Tests tell their own apart by GUIDs or by distinct names.
    ''' </summary>
    Private ReadOnly oServers As CommServers
    Private ReadOnly sOutbox As String
    ''' <summary>
    ''' Holds the texts of the dialogs Answered has closed in this test, in the order they appeared.
    ''' </summary>
    Private ReadOnly asMessages As New List(Of String)

    ''' <summary>Copies of the settings; xdg-open (stand-in, beside MailClient.exe) on the PATH for SendMail type 0.</summary>
    Public Sub New(poServers As CommServers)
        MyBase.New(True, "alterel-comm-", AppDomain.CurrentDomain.BaseDirectory & ":")
        oServers = poServers
        sOutbox = Path.Combine(sRoot, "postausgang")
        ' Appdata is moved under sRoot. The channel test writes its upload test file below this
        ' folder.
        SetEnv("Appdata", Path.Combine(sRoot, "appdata"))
        ' The mail-client test looks for the written .eml files in sOutbox, the folder this
        ' variable names.
        SetEnv("MAILCLIENT_OUTBOX", sOutbox)
    End Sub

    ''' <summary>Starts ALTEREL; each "Key=Value" first replaces that line of the INI copy.</summary>
    Private Function StartALTEREL(ParamArray asSettings() As String) As Global.ALTEREL.ALTEREL
        ' The settings are changed in the file before the instance is created, so the instance
        ' starts with them.
        Dim sIni As String = File.ReadAllText(sGeneralIni)
        For Each sSetting As String In asSettings
            ' A setting without '=' makes IndexOf return -1, and Substring then throws.
            Dim sKey As String = sSetting.Substring(0, sSetting.IndexOf("="c))
            ' (?m) makes ^ and $ match at each line, so only a whole line that starts with the key
            ' and '=' is replaced. A key that is not found leaves the text unchanged. Example:
            ' "ReportTransferMode=4" turns a line "ReportTransferMode=…" into exactly that
            ' setting.
            sIni = Regex.Replace(sIni, "(?m)^" & Regex.Escape(sKey) & "=.*$", sSetting)
        Next
        File.WriteAllText(sGeneralIni, sIni)
        ' The second argument reappears in the home server's request log as programm=bralano.
        Dim oALTEREL As New Global.ALTEREL.ALTEREL(New ReadOnlyCollection(Of String)({"/addin"}), "bralano")
        Assert.True(oALTEREL.bInitOK)
        Return oALTEREL
    End Function

    ''' <summary>Transfer data "Protokoll;Adresse;Port;Benutzer;Passwort" for the home server.</summary>
    Private Function HomeServer(sProtocol As String) As String
        Select Case sProtocol
            Case "Directory" : Return "Directory;" & oServers.sHomeFolder & "/;;;"
            Case "FTP" : Return "FTP;ftp://127.0.0.1:" & oServers.iFtpPort & "/;;" & CommServers.csUser & ";" & CommServers.csPassword
            Case "Webdav" : Return "Webdav;http://127.0.0.1/;" & oServers.iHttpPort & ";" & CommServers.csUser & ";" & CommServers.csPassword
            Case "HTTPRequest" : Return "HTTPRequest;http://127.0.0.1/anfrage;" & oServers.iHttpPort & ";" & CommServers.csUser & ";" & CommServers.csPassword
            Case "SMTP" : Return "SMTP;localhost;" & oServers.iSmtpPort & ";" & CommServers.csMailUser & ";" & CommServers.csPassword
            Case Else : Return sProtocol & ";http://127.0.0.1:" & oServers.iHttpPort & "/;;" & CommServers.csUser & ";" & CommServers.csPassword
        End Select
    End Function

    ''' <summary>
    ''' Unlike StartALTEREL, this writes through the running instance into its own sGeneralIniFile,
    ''' one key of [Kommunikation-PPS] at a time.
    ''' </summary>
    Private Sub SetTransfer(oALTEREL As Global.ALTEREL.ALTEREL, sKey As String, sData As String)
        oALTEREL.INI_WriteValue("Kommunikation-PPS", sKey, sData, oALTEREL.sGeneralIniFile)
    End Sub

    ''' <summary>
    ''' Runs a job that may open dialogs: each message box is answered with its first button and its
    ''' text kept in asMessages; a DownloadScreen gets row iDownloadRow chosen and Download pressed.
    ''' </summary>
    Private Function Answered(Of T)(fJob As Func(Of T), Optional iDownloadRow As Integer = 0) As T
        ' Holds the forms already answered. A closing form can still be open and visible on the
        ' next tick, and without this set it would be answered twice.
        Dim oHandled As New HashSet(Of Form)
        ' Ticks run on this thread's message loop. That lets dialogs be answered while a job waits
        ' in a modal dialog or in WaitUntil.
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick,
            Sub()
                ' OpenForms is copied first because clicking a button closes a form, which changes
                ' the collection.
                For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not oForm.Visible OrElse Not oHandled.Add(oForm) Then Continue For
                    If TypeOf oForm Is Global.ALTEREL.DownloadScreen Then
                        ' Rows are named Download0RadioButton, Download1RadioButton and so on, and
                        ' iDownloadRow picks one of them.
                        CType(oForm.Controls.Find("Download" & iDownloadRow & "RadioButton", True).First(), RadioButton).Checked = True
                        CType(oForm.Controls.Find("DownloadButton", True).First(), Button).PerformClick()
                    Else
                        ' The kept text joins the visible MessageLabel and MessageLinkLabel texts
                        ' in that order. A dialog showing only one of the two still yields its
                        ' message.
                        asMessages.Add(String.Join("", oForm.Controls.Find("MessageLabel", True).Concat(oForm.Controls.Find("MessageLinkLabel", True)).Where(Function(c) c.Visible).Select(Function(c) c.Text)))
                        CType(oForm.Controls.Find("Button1", True).First(), Button).PerformClick()
                    End If
                Next
            End Sub
        oTimer.Start()
        Try
            Return fJob()
        Finally
            oTimer.Stop()
            oTimer.Dispose()
        End Try
    End Function

    ''' <summary>Waits (at most 20 s, pumping messages for async transfers) until bDone holds.</summary>
    Private Shared Sub WaitUntil(bDone As Func(Of Boolean))
        ' On timeout it returns without error, and the caller's next assertion then reports what
        ' did not happen.
        Dim dtUntil As DateTime = DateTime.Now.AddSeconds(20)
        Do Until bDone()
            If DateTime.Now > dtUntil Then Exit Do
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' FileShare.ReadWrite lets this read a file that the server or the loader still has open for
    ''' writing. A missing or locked file gives Nothing, which never equals the expected text, so
    ''' polling goes on.
    ''' </summary>
    Private Shared Function ReadShared(sFile As String) As String
        Try
            Using oReader As New StreamReader(New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                Return oReader.ReadToEnd()
            End Using
        Catch ex As IOException
            Return Nothing
        End Try
    End Function

    ''' <summary>The text of the message the mail server received with this subject, else Nothing.</summary>
    Private Function ReceivedMail(sSubject As String) As String
        Dim sMail As String = Nothing
        WaitUntil(Function()
                      ' Every .eml in the mails folder is read again on each poll. Matching on the
                      ' GUID subject keeps out mails from other tests, since the mail folder is
                      ' shared.
                      sMail = Directory.GetFiles(Path.Combine(oServers.sMailFolder, "mails"), "*.eml").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(s) s.Contains("Subject: " & sSubject))
                      Return sMail IsNot Nothing
                  End Function)
        Return sMail
    End Function

    <Fact>
    Public Sub SendMailBySmtpArrivesAtTheMailServer()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        ' The mail goes by the SMTP data set under CommTutorRequest. The recipient is not set
        ' here, so the asserted one comes from the copied settings.
        SetTransfer(oALTEREL, "CommTutorRequest", HomeServer("SMTP"))
        Dim sSubject As String = "Testatwunsch " & Guid.NewGuid().ToString("N")

        Assert.True(Answered(Function() oALTEREL.SendMail(sSubject, "Bitte Hubwagen.I pruefen.", 1)))

        Dim sMail As String = ReceivedMail(sSubject)
        Assert.NotNull(sMail)
        Assert.Contains("From: " & CommServers.csMailUser, sMail)
        Assert.Contains("To: tutoring@support.example", sMail)
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub SendMailToTheMailClientHandsOverTheMailtoLink()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()

        ' The subject and body hold '&' and a line break, which must survive the mailto link. The
        ' asserts find them again, with CRLF endings, in the .eml the mail client writes.
        Assert.True(Answered(Function() oALTEREL.SendMail("Rahmen & Gabel", "Zeile 1" & vbCrLf & "Frage: Rahmen & Gabel?", 0)))

        WaitUntil(Function() Directory.Exists(sOutbox) AndAlso Directory.GetFiles(sOutbox, "*.eml").Any())
        Dim sMail As String = File.ReadAllText(Directory.GetFiles(sOutbox, "*.eml").Single())
        Assert.Contains("To: tutoring@support.example" & vbCrLf, sMail)
        Assert.Contains("Subject: Rahmen & Gabel" & vbCrLf, sMail)
        Assert.Contains(vbCrLf & vbCrLf & "Zeile 1" & vbCrLf & "Frage: Rahmen & Gabel?" & vbCrLf, sMail)
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub SendMailAsFileWritesTheMailIntoTheMailFolder()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        ' Backslashes become '/' so the configured folder works as a path on this host.
        Dim sMailFolder As String = oALTEREL.sFileMailMailPath.Replace("\", "/")
        Directory.CreateDirectory(sMailFolder)

        Assert.True(oALTEREL.SendMail("Organisatorische Frage", "Wann ist Testat?", 3))

        Dim sFile As String = Directory.GetFiles(sMailFolder, "*.eml").Single()
        Assert.Contains("OrgQuestion-", Path.GetFileName(sFile))
        Dim sMail As String = File.ReadAllText(sFile)
        ' The run of spaces after "Subject:" is part of the expected layout of file mails.
        Assert.Contains("Subject:        Organisatorische Frage", sMail)
        Assert.Contains("Wann ist Testat?", sMail)
    End Sub

    <Theory>
    <InlineData("Directory")>
    <InlineData("FTP")>
    <InlineData("HTTP")>
    <InlineData("HTTPasync")>
    <InlineData("Webdav")>
    Public Sub FileGoesUpAndDownByEachProtocol(sProtocol As String)
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        ' Upload and download use the same protocol and server, so the download fetches exactly
        ' the file just uploaded.
        SetTransfer(oALTEREL, "CommUploadINI", HomeServer(sProtocol))
        SetTransfer(oALTEREL, "CommDownloadLink", HomeServer(sProtocol))
        Dim sLocal As String = Path.Combine(sRoot, "Bericht.ini")
        ' A GUID line makes each run's content unique. That way a file left in the shared home
        ' folder by an earlier run cannot satisfy the wait.
        Dim sContent As String = "[Bericht]" & vbCrLf & "Protokoll=" & sProtocol & vbCrLf & "Nr=" & Guid.NewGuid().ToString("N") & vbCrLf
        File.WriteAllText(sLocal, sContent)
        ' Having the protocol in the name keeps the theory's cases from reading each other's
        ' files.
        Dim sName As String = "Bericht-" & sProtocol & ".ini"
        Dim sOnServer As String = Path.Combine(oServers.sHomeFolder, sName)

        Assert.True(Answered(Function() oALTEREL.FileUpload(sLocal, sName, "CommUploadINI")))
        ' The wait also requires UpDownLoader to be idle, because an asynchronous transfer can
        ' still be running after FileUpload has returned.
        WaitUntil(Function() ReadShared(sOnServer) = sContent AndAlso Not oALTEREL.UpDownLoader.IsBusy)
        Assert.Equal(sContent, ReadShared(sOnServer))

        Dim sBack As String = Path.Combine(sRoot, "zurueck.ini")
        Assert.True(Answered(Function() oALTEREL.FileDownload(sName, sBack, "CommDownloadLink")))
        WaitUntil(Function() ReadShared(sBack) = sContent AndAlso Not oALTEREL.UpDownLoader.IsBusy)
        Assert.Equal(sContent, ReadShared(sBack))
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub HTTPRequestSendGetsTheHomeServersAnswerToWhatItCarries()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        SetTransfer(oALTEREL, "CommStartup", HomeServer("HTTPRequest"))

        Dim sAnswer As String = Answered(Function() oALTEREL.HTTPRequestSend("CommStartup"))

        ' The expected answer has "=ok" for each field. The log line holds the fields
        ' tab-separated, with the course ID and the program name given in StartALTEREL.
        Assert.Equal("kursid=ok&programm=ok&test=ok", sAnswer)
        Assert.Contains("kursid=A:07:1:Hubwagen44" & vbTab & "programm=bralano" & vbTab & "test=", File.ReadAllText(Path.Combine(oServers.sHomeFolder, "Anfragen.log")))
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub TestCommunicationChannelTestsMailRequestUploadAndDownload()
        ' Five channel tests run in a fixed order, and each is expected to show one dialog. That
        ' makes asMessages entries 0 to 4 follow the same order.
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL("ReportTransferMode=4", "StartupCommunicationMode=3")
        ' Mail: Testatübermittlung im Modus 4 geht per SMTP
        SetTransfer(oALTEREL, "CommReportTransfer", HomeServer("SMTP"))
        Dim sSubject As String = "Kommunikationstest " & Guid.NewGuid().ToString("N")
        ' The GUID subject lets ReceivedMail pick out this mail among all the mails on the server.
        Answered(Function() oALTEREL.TestCommunicationChannel("CommReportTransfer", sSubject, pbMail:=True))
        Assert.NotNull(ReceivedMail(sSubject))
        ' Anfrage an den Heimserver
        SetTransfer(oALTEREL, "CommStartup", HomeServer("HTTPRequest"))
        Answered(Function() oALTEREL.TestCommunicationChannel("CommStartup", "", pbRequest:=True))
        ' Hochladen der Testdatei aus dem Anwendungsordner
        Dim sTestFile As String = Path.Combine(sRoot, "appdata", "BRAVIRIA-Soft", "ALTEREL_Tools", "InventorMaterial", "Test", "ToTest.ipt")
        Directory.CreateDirectory(Path.GetDirectoryName(sTestFile))
        File.WriteAllText(sTestFile, "Testbauteil")
        SetTransfer(oALTEREL, "CommUploadINI", HomeServer("Webdav"))
        Answered(Function() oALTEREL.TestCommunicationChannel("CommUploadINI", ""))
        ' The uploaded copy is found by its Test- prefix and its content. Its name is then
        ' expected in the upload message.
        Dim sUploaded As String = Path.GetFileName(Directory.GetFiles(oServers.sHomeFolder, "Test-*.ipt").Single(Function(f) File.ReadAllText(f) = "Testbauteil"))
        ' Herunterladen von Test.ipt auf den Desktop
        File.WriteAllText(Path.Combine(oServers.sHomeFolder, "Test.ipt"), "Heimserver-Bauteil")
        SetTransfer(oALTEREL, "CommDownloadLink", HomeServer("HTTP"))
        Dim sDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Directory.CreateDirectory(sDesktop)
        Answered(Function() oALTEREL.TestCommunicationChannel("CommDownloadLink", ""))
        Dim sDownloaded As String = Directory.GetFiles(sDesktop, "Test-*.ipt").Single(Function(f) File.ReadAllText(f) = "Heimserver-Bauteil")
        ' The downloaded copy is removed so that a later run's Single finds only its own file on
        ' the Desktop.
        File.Delete(sDownloaded)
        ' Betreueranfragen im Modus 0 brauchen keine Übertragungsdaten
        Answered(Function() oALTEREL.TestCommunicationChannel("CommTutorRequest", ""))

        ' Exactly five dialogs are expected, one per channel test and none besides.
        Assert.Equal(5, asMessages.Count)
        Assert.Equal("Versenden der Mail erfolgreich abgeschlossen.", asMessages(0).Trim())
        Assert.Equal("Die Anfrage konnte erfolgreich durchgeführt werden.", asMessages(1).Trim())
        Assert.StartsWith("Hochladen der Datei " & sUploaded & " abgeschlossen.", asMessages(2))
        Assert.StartsWith("Herunterladen der Datei ", asMessages(3))
        Assert.Contains("erfolgreich abgeschlossen.", asMessages(3))
        Assert.Equal("Test bestanden", asMessages(4).Trim())
    End Sub

    <Fact>
    Public Sub UpdateCAD44INIUpdatesALTERELiniAndKeepsTheOldOne()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL("UpdateCAD44INI=Y")
        ' Version 1 here against version 2 in the server's version file makes the update run.
        ' AllUserInstallation=N is set to check that [Installation] survives the update.
        oALTEREL.INI_WriteValue("Intern", "INI-Version", "1", sGeneralIni)
        oALTEREL.INI_WriteValue("Installation", "AllUserInstallation", "N", sGeneralIni)
        SetTransfer(oALTEREL, "CommCAD44INIUpdate", HomeServer("HTTP"))
        File.WriteAllText(Path.Combine(oServers.sHomeFolder, "CAD44version-Hubwagen44.ini"), "[Intern]" & vbCrLf & "INI-Version=2" & vbCrLf)
        ' The new file lists CompleteHomePath and CommCAD44INIUpdate as keys to keep, so its
        ' X:\falsch\ value must not replace the installed one. The unlisted TutorRequestMode=3 is
        ' taken over.
        File.WriteAllText(Path.Combine(oServers.sHomeFolder, "CAD44current-Hubwagen44.ini"),
                          "[Intern]" & vbCrLf & "INI-Version=2" & vbCrLf &
                          "[Update]" & vbCrLf & "EnvironmentKeys=CompleteHomePath$AdminDataPath" & vbCrLf & "GeneralKeys=Kommunikation-PPS;CommCAD44INIUpdate" & vbCrLf &
                          "[Umgebung-PPS]" & vbCrLf & "CompleteHomePath=X:\falsch\" & vbCrLf & "TutorRequestMode=3" & vbCrLf &
                          "[Texte]" & vbCrLf & "Kurs_Willkommen=Neue Fassung" & vbCrLf)

        Assert.True(Answered(Function() oALTEREL.UpdateCAD44INI()))

        Assert.Equal(2, oALTEREL.iActualCAD44INIversion)
        ' The previous file is kept beside the new one under a name that carries its old version:
        ' ALTEREL.1.
        Dim sOld As String = Path.Combine(Path.GetDirectoryName(sGeneralIni), "ALTEREL.1")
        Assert.Equal("1", oALTEREL.INI_ReadValue("Intern", "INI-Version", "", sOld))
        Assert.Equal("2", oALTEREL.INI_ReadValue("Intern", "INI-Version", "", sGeneralIni))
        Assert.Equal("Neue Fassung", oALTEREL.INI_ReadValue("Texte", "Kurs_Willkommen", "", sGeneralIni))
        Assert.Equal("3", oALTEREL.INI_ReadValue("Umgebung-PPS", "TutorRequestMode", "", sGeneralIni))
        ' übernommen: die gelisteten Schlüssel und [Installation] der installierten Fassung
        Assert.Equal("%CAD44ROOT%\home\", oALTEREL.INI_ReadValue("Umgebung-PPS", "CompleteHomePath", "", sGeneralIni))
        Assert.Equal(HomeServer("HTTP"), oALTEREL.INI_ReadValue("Kommunikation-PPS", "CommCAD44INIUpdate", "", sGeneralIni))
        Assert.Equal("N", oALTEREL.INI_ReadValue("Installation", "AllUserInstallation", "", sGeneralIni))
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub DownloadScreenChoiceIsDownloadedAndUnpacked()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        SetTransfer(oALTEREL, "CommDownloadLink", HomeServer("HTTP"))
        ' Row 0 is Download01, a plain file marked N. Row 1 is the zip, marked Y, with a target
        ' folder under %CompleteHomePath%.
        oALTEREL.INI_WriteValue("Downloads", "Download01", "Kursplan.txt;N;", sGeneralIni)
        oALTEREL.INI_WriteValue("Downloads", "Download02", "Vorlagen44.zip;Y;%CompleteHomePath%Vorlagen44", sGeneralIni)
        File.WriteAllText(Path.Combine(oServers.sHomeFolder, "Kursplan.txt"), "Plan")
        Dim sZip As String = Path.Combine(oServers.sHomeFolder, "Vorlagen44.zip")
        ' The zip is built only once, because the home folder lives for the whole collection.
        If Not File.Exists(sZip) Then
            Using oArchive As ZipArchive = ZipFile.Open(sZip, ZipArchiveMode.Create)
                Using oWriter As New StreamWriter(oArchive.CreateEntry("Vorlagen44/default44.ipt").Open())
                    oWriter.Write("Vorlage")
                End Using
            End Using
        End If
        Dim sHome As String = Path.Combine(sRoot, "home")
        Directory.CreateDirectory(Path.Combine(sHome, "Vorlagen44"))
        ' An old file is placed in the target folder, and the asserts expect it to be gone after
        ' unpacking.
        File.WriteAllText(Path.Combine(sHome, "Vorlagen44", "alt.ipt"), "alter Stand")

        ' iDownloadRow 1 picks the zip row, so Kursplan.txt must not be downloaded.
        Assert.True(Answered(Function() oALTEREL.DownloadFileFromHomelink("", ""), iDownloadRow:=1))

        Assert.True(File.Exists(Path.Combine(sHome, "Vorlagen44.zip")))
        Assert.Equal("Vorlage", File.ReadAllText(Path.Combine(sHome, "Vorlagen44", "default44.ipt")))
        Assert.False(File.Exists(Path.Combine(sHome, "Vorlagen44", "alt.ipt")))
        Assert.False(File.Exists(Path.Combine(sHome, "Kursplan.txt")))
        Assert.Empty(asMessages)
    End Sub

    <Fact>
    Public Sub UnreachableServerIsReportedThroughErrorMessage()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        ' No server listens on iClosedPort, so each of the three jobs is expected to fail.
        Dim sClosed As String = CStr(oServers.iClosedPort)
        SetTransfer(oALTEREL, "CommDownloadLink", "HTTP;http://127.0.0.1:" & sClosed & "/;;" & CommServers.csUser & ";" & CommServers.csPassword)
        SetTransfer(oALTEREL, "CommTutorRequest", "SMTP;localhost;" & sClosed & ";" & CommServers.csMailUser & ";" & CommServers.csPassword)
        SetTransfer(oALTEREL, "CommStartup", "HTTPRequest;http://127.0.0.1/anfrage;" & sClosed & ";" & CommServers.csUser & ";" & CommServers.csPassword)
        Dim sLocal As String = Path.Combine(sRoot, "Test.ipt")

        ' Each failure returns False or an empty answer and shows one dialog. The messages are
        ' checked below in call order.
        Assert.False(Answered(Function() oALTEREL.FileDownload("Test.ipt", sLocal, "CommDownloadLink")))
        Assert.False(Answered(Function() oALTEREL.SendMail("Testatwunsch", "Hubwagen.I", 1)))
        Assert.Equal("", Answered(Function() oALTEREL.HTTPRequestSend("CommStartup")))

        Assert.Equal(3, asMessages.Count)
        Assert.StartsWith("Die Anforderung wurde vom Zielwebserver abgelehnt.", asMessages(0))
        Assert.StartsWith("Die Verbindung mit dem SMTP-Server ist fehlgeschlagen.", asMessages(1))
        Assert.StartsWith("Die Anfrage wurde vom Heimserver nicht beantwortet.", asMessages(2))
        Assert.False(File.Exists(sLocal))
    End Sub

    <Fact>
    Public Sub CommunicationTestDownloadOfAMissingFileCreatesNoFile()
        Dim oALTEREL As Global.ALTEREL.ALTEREL = StartALTEREL()
        ' The /fehlt/ segment in the address makes the requested file unavailable, and the one
        ' dialog is expected to mention 404.
        SetTransfer(oALTEREL, "CommDownloadLink", HomeServer("Webdav").Replace("http://127.0.0.1/", "http://127.0.0.1/fehlt/"))
        Dim sDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Directory.CreateDirectory(sDesktop)
        Dim asBefore As String() = Directory.GetFiles(sDesktop)

        Answered(Function() oALTEREL.TestCommunicationChannel("CommDownloadLink", ""))

        ' Comparing the full listings shows that no file at all was created on the Desktop, not
        ' even an empty one.
        Assert.Equal(asBefore, Directory.GetFiles(sDesktop))
        Assert.Single(asMessages)
        Assert.Contains("404", asMessages(0))
    End Sub

End Class
