Option Compare Text

Partial Public Class ALTEREL

#Region "Protokoll und Meldungen"

    ''' <summary>
    ''' Schreibt einen Eintrag in die Fehlerprotokolldatei sCAD44ErrorLogfile (INI-Aufbau), aber nur
    ''' bei bErrorLog. psValue wird unter [psSection] psKey abgelegt; ohne Abschnitt gilt [LOG], ohne
    ''' Schlüssel der Zeitstempel. Gleiche Schlüssel werden überschrieben, so steht z.B. unter
    ''' [Start] ReadUseriniFile immer der zuletzt erreichte Schritt.
    ''' </summary>
    Public Sub WriteErrorLogEntry(ByVal psValue As String, ByVal psKey As String, ByVal psSection As String)
        If Not bErrorLog Then Exit Sub
        If String.IsNullOrEmpty(sCAD44ErrorLogfile) Then Exit Sub
        If String.IsNullOrEmpty(psSection) Then psSection = "LOG"
        If String.IsNullOrEmpty(psKey) Then
            ' Mehrere Einträge im selben Zeitstempel bekommen eine laufende Nummer
            Dim sStamp As String = Timestamp()
            Dim iNumber As Integer = 1
            psKey = sStamp
            Do While isNotEmpty(INI_ReadValue(psSection, psKey, "", sCAD44ErrorLogfile))
                iNumber += 1
                psKey = sStamp & "-" & iNumber
            Loop
        End If
        If psValue Is Nothing Then psValue = ""
        ' INI-Werte sind einzeilig
        psValue = psValue.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
        INI_WriteValue(psSection, psKey, psValue, sCAD44ErrorLogfile)
    End Sub

    ''' <summary>
    ''' Meldung nach einem erfolgreich ausgeführten Befehl.
    ''' </summary>
    Public Sub ActionSuccessMessage()
        CAD44MessageBox(GetText("Action_Successfully", "Befehl erfolgreich ausgeführt", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
    End Sub

#End Region

#Region "Zeichenketten"

    ''' <summary>
    ''' Schreibt das Zeichen nach jedem Vorkommen von psAfter groß, höchstens piMaxCount mal.
    ''' Beispiel: ("Abc-def-ghi", "-", 1000) ergibt "Abc-Def-Ghi".
    ''' </summary>
    Public Function CapitalizeAfter(ByVal psString As String, ByVal psAfter As String, ByVal piMaxCount As Integer) As String
        If String.IsNullOrEmpty(psString) Or String.IsNullOrEmpty(psAfter) Then Return psString
        Dim sResult As String = psString
        Dim iPosition As Integer = sResult.IndexOf(psAfter)
        Dim iCount As Integer = 0
        While iPosition > -1 And iCount < piMaxCount
            Dim iNext As Integer = iPosition + psAfter.Length
            If iNext >= sResult.Length Then Exit While
            sResult = sResult.Substring(0, iNext) & Char.ToUpper(sResult(iNext)) & sResult.Substring(iNext + 1)
            iCount += 1
            iPosition = sResult.IndexOf(psAfter, iNext)
        End While
        Return sResult
    End Function

    ''' <summary>
    ''' Zufällige Zeichenfolge aus Kleinbuchstaben und Ziffern, piMinLength bis piMaxLength Zeichen
    ''' lang (für eindeutige Dateinamen).
    ''' </summary>
    Public Function RandomString(ByVal piMaxLength As Integer, ByVal piMinLength As Integer) As String
        Const csRandomChars As String = "abcdefghijklmnopqrstuvwxyz" & csDigit
        Dim sResult As String = ""
        Dim iLength As Integer
        If piMinLength > piMaxLength Then piMinLength = piMaxLength
        Randomize()
        iLength = piMinLength + CInt(Math.Floor((piMaxLength - piMinLength + 1) * Rnd()))
        For i As Integer = 1 To iLength
            sResult &= csRandomChars(CInt(Math.Floor(csRandomChars.Length * Rnd())))
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Ersetzt Zeichen, die in Windows-Dateinamen nicht erlaubt sind (\ / : * ? " &lt; &gt; | und
    ''' Steuerzeichen), durch "_". Nur für den Dateinamen, nicht für den Pfad.
    ''' </summary>
    Public Function ToSaveFileName(ByVal psFileName As String) As String
        If psFileName Is Nothing Then Return ""
        Dim sResult As New System.Text.StringBuilder(psFileName.Length)
        For Each chChar As Char In psFileName
            If "\/:*?""<>|".IndexOf(chChar) > -1 Or AscW(chChar) < 32 Then
                sResult.Append("_"c)
            Else
                sResult.Append(chChar)
            End If
        Next
        Return sResult.ToString().Trim()
    End Function

    ''' <summary>
    ''' Liefert den Wert des Elements &lt;psTag&gt;...&lt;/psTag&gt; aus psXML (Groß-/Kleinschreibung
    ''' egal), sonst den Wert des Attributs psTag="...", sonst "".
    ''' </summary>
    Public Function GetXMLValue(ByVal psTag As String, ByVal psXML As String) As String
        If String.IsNullOrEmpty(psTag) Or String.IsNullOrEmpty(psXML) Then Return ""
        Dim sTag As String = Text.RegularExpressions.Regex.Escape(psTag)
        Dim oOptions As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline
        Dim oMatch As Text.RegularExpressions.Match
        oMatch = Text.RegularExpressions.Regex.Match(psXML, "<" & sTag & "(\s[^>]*)?>(.*?)</" & sTag & "\s*>", oOptions)
        If oMatch.Success Then Return oMatch.Groups(2).Value.Trim()
        oMatch = Text.RegularExpressions.Regex.Match(psXML, "\b" & sTag & "\s*=\s*(""([^""]*)""|'([^']*)')", oOptions)
        If oMatch.Success Then Return oMatch.Groups(2).Value & oMatch.Groups(3).Value
        Return ""
    End Function

    ''' <summary>
    ''' Programmkennung für die Eigenschaft "Generator": Programmname (Vorgabe sCAD44Program) und
    ''' Version (Vorgabe: Kennnummer.Hauptversion des Werkzeugs und Version von ALTEREL).
    ''' </summary>
    Public Function GetCAD44ProgramVersion(ByVal psProgram As String, ByVal psVersion As String) As String
        If isEmpty(psProgram) Or psProgram Is Nothing Then psProgram = sCAD44Program & ""
        If isEmpty(psVersion) Or psVersion Is Nothing Then
            Dim oVersion As Version = GetType(ALTEREL).Assembly.GetName().Version
            Select Case psProgram.ToLower()
                Case csBralaNoTool
                    psVersion = csBralaNoID & "." & csBralaNoMainVersion
                Case csCAD44checkTool
                    psVersion = csCAD44checkID & "." & csCAD44checkMainVersion
                Case csCAD44toolTool
                    psVersion = csCAD44toolID & "." & csCAD44toolMainVersion
                Case csCAD44testatTool
                    psVersion = csCAD44testatID & "." & csCAD44testatMainVersion
                Case csCAD44classroomTool
                    psVersion = csCAD44classroomID & "." & csCAD44classroomMainVersion
                Case csCAD44installerTool
                    psVersion = csCAD44installerID & "." & csCAD44installerMainVersion
                Case csCAD44appTool
                    psVersion = csCAD44appID & "." & csCAD44appMainVersion
                Case csCAD44datacollectTool
                    psVersion = csCAD44datacollectID & "." & csCAD44datacollectMainVersion
                Case Else
                    psVersion = csCAD44GeneralVersion
            End Select
            psVersion = psVersion & "." & oVersion.Minor & "." & oVersion.Build
        End If
        Return (psProgram & " " & psVersion).Trim()
    End Function

#End Region

#Region "Dateinamen und Versionen"

    ''' <summary>
    ''' Dateiname ohne Ordner; mit pbWithExtension True samt Endung, sonst ohne.
    ''' Beispiel: "Teil\4711_zb.c.ipt" ergibt "4711_zb.c.ipt" bzw. "4711_zb.c".
    ''' </summary>
    Public Function GetBasicFileName(ByVal psFile As String, Optional ByVal pbWithExtension As Boolean = True) As String
        If psFile Is Nothing Then Return ""
        Dim sName As String = psFile
        If sName.LastIndexOf("\") > -1 Then sName = Mid(sName, sName.LastIndexOf("\") + 2)
        If Not pbWithExtension And sName.LastIndexOf(".") > 0 Then sName = Left(sName, sName.LastIndexOf("."))
        Return sName
    End Function

    ''' <summary>
    ''' Endversion einer Datei: der Buchstabe nach dem letzten csVersionSeparator im Dateinamen
    ''' ohne Endung, klein geschrieben. "4711_zb.c.ipt" ergibt "c", "4711_zb.ipt" ergibt "".
    ''' </summary>
    Public Function EndVersion(ByVal psFile As String) As String
        Dim sName As String = GetBasicFileName(psFile, False)
        If sName.LastIndexOf(csVersionSeparator) = -1 Then Return ""
        Return Mid(sName, sName.LastIndexOf(csVersionSeparator) + 2).ToLower()
    End Function

    ''' <summary>
    ''' Schreibweise der ALTEREL-Abschnitte: das Mittelzeichen ("!" eigene, "+" optionale Datei)
    ''' wird durch csCAD44FileMiddleSign ersetzt. "Teil\4711+zb.ipt" ergibt "Teil\4711_zb.ipt".
    ''' </summary>
    Public Function GetNormalizedFileName(ByVal psFile As String) As String
        If isEmpty(psFile) Or psFile Is Nothing Then Return ""
        Return ReplaceMiddleSignFile(psFile, csCAD44FileMiddleSign)
    End Function

    ''' <summary>
    ''' Eine Datei ist abgeleitet (Sicherung einer früheren Version, Ableitungszeichen vor dem
    ''' Mittelzeichen), wenn sie selbst nicht in asCAD44Files steht, wohl aber ihr Name ohne
    ''' Ableitungszeichen. Verglichen wird der projektbezogene Name in Kleinschreibung.
    ''' </summary>
    Public Function isDerivatedFile(ByVal psFile As String) As Boolean
        If asCAD44Files Is Nothing Or isEmpty(psFile) Or psFile Is Nothing Then Return False
        Dim sFile As String = GetNormalizedFileName(psFile).ToLower()
        If Array.IndexOf(asCAD44Files, sFile) > -1 Then Return False
        Dim sBasicFile As String = DeDerivateFile(sFile, csCAD44FileMiddleSign, "")
        If areEqual(sBasicFile, sFile) Then Return False
        Return Array.IndexOf(asCAD44Files, sBasicFile) > -1
    End Function

    ''' <summary>
    ''' Name des Ursprungs einer Ableitung (z.B. Referenzfeature "Grundplatte.ipt"): ohne Ordner
    ''' und ohne Inventor-Endung ipt/iam. Andere Namen bleiben unverändert.
    ''' </summary>
    Public Function GetNameFromDerivation(ByVal psName As String) As String
        If psName Is Nothing Then Return ""
        Dim sName As String = GetBasicFileName(psName.Trim(), True)
        If isInventorConstructionFile(sName) And sName.Length > 4 Then
            If areEqual(Mid(sName, sName.Length - 3, 1), ".") Then sName = Left(sName, sName.Length - 4)
        End If
        Return sName
    End Function

#End Region

#Region "Projekte und Partner"

    ''' <summary>
    ''' True, wenn psProject das ALTEREL-Administrationsprojekt ist (ohne Groß-/Kleinschreibung).
    ''' </summary>
    Public Function isCAD44AdminProject(ByVal psProject As String) As Boolean
        If isEmpty(psProject) Or psProject Is Nothing Then Return False
        Return String.Compare(psProject, sCAD44AdminProject, True) = 0
    End Function

    ''' <summary>
    ''' True, wenn psProject weder ein Kursprojekt noch das Administrationsprojekt ist
    ''' (asProjectNames, Kleinschreibung).
    ''' </summary>
    Public Function isNotCAD44Project(ByVal psProject As String) As Boolean
        If asProjectNames Is Nothing Or psProject Is Nothing Then Return True
        Return Array.IndexOf(asProjectNames, psProject.ToLower()) = -1
    End Function

    ''' <summary>
    ''' Zeile von psProject in asProjectPartners, wenn für das Projekt ein anderer Partner
    ''' möglich ist ([AndererPartner-Kurstyp]), sonst -1.
    ''' </summary>
    Private Function OtherPartnerIndex(ByVal psProject As String) As Integer
        If Not bOtherPartnerPossible Or asProjectPartners Is Nothing Or asProjectsWithOtherPartner Is Nothing Then Return -1
        For i As Integer = 0 To Math.Min(asProjectPartners.GetUpperBound(0), asProjectsWithOtherPartner.GetUpperBound(0))
            If isNotEmpty(asProjectsWithOtherPartner(i)) And String.Compare(asProjectsWithOtherPartner(i), psProject, True) = 0 Then Return i
        Next
        Return -1
    End Function

    Public Function isOtherPartnerPossible(ByVal psProject As String) As Boolean
        Return OtherPartnerIndex(psProject) > -1
    End Function

    ''' <summary>
    ''' Partner, mit dem psProject bearbeitet wird ([Teilnehmer] Project:&lt;Projekt&gt;), sonst
    ''' sPartner.
    ''' </summary>
    Public Function OtherPartner(ByVal psProject As String) As String
        Dim i As Integer = OtherPartnerIndex(psProject)
        If i = -1 Then Return sPartner
        If isEmpty(asProjectPartners(i, 0)) Or asProjectPartners(i, 0) Is Nothing Then Return sPartner
        Return asProjectPartners(i, 0)
    End Function

    ''' <summary>
    ''' Projektpfad von psProject: der beim anderen Partner angegebene Pfad
    ''' (Project:&lt;Projekt&gt;=Partner;Pfad), sonst psPath unverändert.
    ''' </summary>
    Public Function OtherPartnerPath(ByVal psPath As String, ByVal psProject As String) As String
        Dim i As Integer = OtherPartnerIndex(psProject)
        If i = -1 Then Return psPath
        Dim sPath As String = asProjectPartners(i, 1)
        If isEmpty(sPath) Or sPath Is Nothing Then Return psPath
        If Not sPath.EndsWith(csFolderSeparator) Then sPath = sPath & csFolderSeparator
        Return sPath
    End Function

    ''' <summary>
    ''' Füllt pasPartnerIds mit den Partnerkennungen der Gruppe psGroup (leer: eigene Gruppe), wie sie
    ''' die Gruppenmitglieder in der Gruppen-INI unter [CourseGroupID] "Partner&lt;p&gt;-CourseID"
    ''' eingetragen haben; sortiert, ohne Leereinträge.
    ''' </summary>
    Public Sub ReadGroupMember(ByRef pasPartnerIds() As String, ByVal psGroup As String)
        Dim asMembers As New List(Of String)
        If isNotEmpty(sGroupIniFile) And sGroupIniFile IsNot Nothing Then
            If My.Computer.FileSystem.FileExists(sGroupIniFile) Then
                For Each sKey As String In INI_ReadSectionKeys(CourseGroupID("", psGroup, "", ""), sGroupIniFile)
                    If sKey IsNot Nothing AndAlso sKey.StartsWith("Partner") AndAlso sKey.EndsWith("-CourseID") Then
                        Dim sPartnerId As String = sKey.Substring(7, sKey.Length - 7 - 9)
                        If isNotEmpty(sPartnerId) And Not asMembers.Contains(sPartnerId) Then asMembers.Add(sPartnerId)
                    End If
                Next
            End If
        End If
        asMembers.Sort()
        pasPartnerIds = asMembers.ToArray()
    End Sub

#End Region

#Region "Start und Prüfungen"

    ''' <summary>
    ''' Kursname aus [Kurs] Kurs der INI-Datei, csNone wenn er fehlt.
    ''' </summary>
    Public Function GetCourse(ByVal psIniFile As String) As String
        Return INI_ReadValue("Kurs", "Kurs", csNone, psIniFile)
    End Function

    ''' <summary>
    ''' Schaltet die Prüfungen aus [Pruefungen] (ReadChecks) ab, z.B. wenn die Betreuer-INI die
    ''' Installationsdatei ist. Die Prüfung der Magic Number bleibt davon unberührt.
    ''' </summary>
    Public Sub NoChecks()
        bCheckAdditional = False
        bCheckAdditionalStrict = False
        bCheckAuthor = False
        bCheckAuthorGroup = False
        bCheckCopy = False
        bCheckNoDerivedParts = False
        bCheckVendor = False
        bCheckTemplatesPath = False : bForceTemplatesPath = False
        bCheckEmptyTemplates = False : bForceEmptyTemplates = False
        bCheckOldversions = False : bForceOldversions = False
        bCheckInventorUser = False : bForceInventorUser = False
        bCheckTemplates = False : bForceTemplates = False
        bCheckAuthorIDDefault = False : bForceAuthorIDDefault = False
        bCheckProjectCount = False
        bCheckProjectStrict = False
        bCheckGroup = False
        bCheckProject = False : bForceProject = False
        bCheckProjectPath = False : bForceProjectPath = False
        bCheckWorkGroupPaths = False : bForceWorkGroupPaths = False
        bCheckStyles = False : bForceStyles = False
        bCheckContentCenterPath = False : bForceContentCenterPath = False
        bCheckFileInProjectPath = False : bForceFileInProjectPath = False
        bCheckItemTests = False : bForceItemTests = False
        bCheckGeometricErrors = False
        bCheckComponentCheck = False
        bCheckComponent = False
        bCheckConstraint = False
        bCheckConstruction = False
        bCheckPhysics = False
        bCheckColour = False
        bCheckGeometry = False
        bCheckParameter = False
        bCheckPrevious = False
        bCheckCAD44Specific = False
        bCheckOrigin = False
        bCheckLastProject = False
        bCheckDeterminedSketches = False : bForceDeterminedSketches = False
        bCheckDerivedParts = False : bForceDerivedParts = False
        bCheckConsumedSketches = False : bForceConsumedSketches = False
        bCheckUnknownStatusSketches = False : bForceUnknownStatusSketches = False
        bCheckComponentReferences = False : bForceComponentReferences = False
        bCheckComponentChecked = False : bForceComponentChecked = False
    End Sub

#End Region

#Region "Inventor-Dateien und Berichtsdatei"

    ''' <summary>
    ''' Öffnet psFile über den Apprentice-Server (myInventorInterfaceApp, beim ersten Aufruf
    ''' angelegt) als oApprDoc/sApprDocFile. Ist die Datei schon geöffnet, wird sie ohne
    ''' pbReOpen weiterverwendet. False, wenn sie nicht geöffnet werden kann.
    ''' </summary>
    Public Function OpenApprenticeFile(ByVal psFile As String, Optional ByVal pbReOpen As Boolean = False) As Boolean
        If isEmpty(psFile) Or psFile Is Nothing Then Return False
        If Not pbReOpen And oApprDoc IsNot Nothing And areEqual(sApprDocFile, psFile) Then Return True
        CloseActualPropFile()
        oApprDoc = Nothing
        Try
            If myInventorInterfaceApp Is Nothing Then myInventorInterfaceApp = New Inventor.ApprenticeServerComponent()
            oApprDoc = myInventorInterfaceApp.Open(psFile)
        Catch ex As Exception
            oApprDoc = Nothing
        End Try
        If oApprDoc Is Nothing Then Return False
        sApprDocFile = psFile
        Return True
    End Function

    ''' <summary>
    ''' Baut den Abschnitt CourseID der Berichtsdatei neu auf, wenn die Unterschrift nicht mehr
    ''' stimmt: Teilnehmerdaten, dazu die erteilten Einträge aus [Erteilte] der Teilnehmerdatei, wenn
    ''' deren Magic Number stimmt; danach neu unterschrieben.
    ''' </summary>
    Public Sub ReBuildReportFile()
        Dim sCourseID As String = CourseID()
        WriteErrorLogEntry(sReportingFile, "ReBuildReportFile", "")
        INI_DeleteSection(sCourseID, sReportingFile)
        PreambleGroupUserSection(False)
        If CheckMagicNumber() Then
            For Each sKey As String In INI_ReadSectionKeys("Erteilte", sUserIniFile)
                If isNotEmpty(sKey) And sKey IsNot Nothing Then
                    REPORTING_WriteValue(sKey, INI_ReadValue("Erteilte", sKey, "", sUserIniFile), False, "", "", sCourseID)
                End If
            Next
        End If
        SignReportingFile(sCourseID)
    End Sub

#End Region

End Class
