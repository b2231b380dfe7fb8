Option Compare Text
Imports System.Globalization

Partial Public Class ALTEREL

    ' *****************************************
    '
    '   Start der Bibliothek: Aufrufer, Vorgaben, allgemeine INI, Listen, Teilnehmer-INI, Netzlaufwerke
    '
    ' *****************************************

    ''' <summary>
    ''' Legt die Bibliothek für einen Aufrufer an, z.B. New ALTEREL(rlcArgs, "bralano"). "/addin" in
    ''' pasArgs kennzeichnet ein Inventor-Addin. Reihenfolge: Aufrufer, Vorgaben aus den Konstanten,
    ''' allgemeine INI suchen (CAD44GIni) und lesen ([Umgebung-PPS], [Pruefungen-PPS], [Arbeitsplatz]),
    ''' Listen füllen, Teilnehmer-INI (CAD44UIni), Netzlaufwerke, Admin-Modus.
    ''' Scheitert der Start, erscheint die Meldung und die Instanz bleibt inaktiv (bBralaNoIsInactive,
    ''' bInitOK = False).
    ''' </summary>
    Public Sub New(ByVal pasArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String), ByVal psCaller As String)

        ' Aufrufer
        sCAD44Program = psCaller
        bCallerIsAddin = False
        If pasArgs IsNot Nothing Then
            For Each sArg As String In pasArgs
                If areEqual(sArg, "/addin") Then bCallerIsAddin = True
            Next
        End If

        ' Vorgaben aus den Konstanten
        SetDefaults()

        ' Allgemeine INI-Datei suchen
        If Not IniFileFound(sGeneralIniFile, csCAD44GIni, csCAD44RegGeneralIniFile) Then
            WriteErrorLogEntry("N", "NoGeneralIni", "Start")
            CAD44MessageBox(GetText("No_General_Ini", "Die allgemeine INI-Datei (ALTEREL.ini) wurde nicht gefunden.%Paragraph%Bitte einen Betreuer rufen."), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            bInitOK = False
            bBralaNoIsInactive = True
            Exit Sub
        End If

        ' Allgemeine INI lesen; die Platzhalter zuerst, weil GetGroupDirectory sie anwendet
        sReplaceStringClass = ReadPlaceholder("Klasse")
        sReplaceStringGroup = ReadPlaceholder("Gruppe")
        sReplaceStringFirstName = ReadPlaceholder("Vorname")
        sReplaceStringPartner = ReadPlaceholder("Partner")
        sReplaceStringUserName = ReadPlaceholder("Kennung")
        ReadEnvironment(sGeneralIniFile)
        If bBralaNoIsInactive Then Exit Sub
        ReadChecks(sGeneralIniFile)
        ReadWorkPlace(sGeneralIniFile)
        sCAD44ErrorLogfile = sCompleteHomePathService & sCAD44Program & csLOGExtension   'Protokoll im Service-Ordner des Teilnehmers

        ' Listen aus der allgemeinen INI (ReadUserIniFile braucht asProjects, asProjectNames und asCertificates)
        FillMultiDimArray("Projekte", asProjects, 11)
        ReDim asProjectNames(asProjects.GetUpperBound(0) + 1)    'letzter Platz: Admin-Projekt
        FillArray("Testate", asCertificates)
        FillArray("Vorlagen", asTemplates)
        FillMultiDimArray("Dateitypen", asFileTypes, 3)
        FillMultiDimArray("Betreuer", asTutors, 2)
        FillArray("Loesungstypen", asSolutionTypes)
        FillArray("Inventor-Versionen", asInventorReleases)
        FillArray("Inventor-Besonderheiten", asInventorReleaseSpecials)
        bInventorReleaseSpecials = asInventorReleaseSpecials.GetUpperBound(0) > -1
        FillArray("Grossschreibung", asCapitalizeAfterChars)
        FillArray("Schreibweisen", asUnregularNotation, "", 0)              'Schreibweise;vereinfacht (klein)
        FillArray("Schreibweisen", asUnregularNotationSimplified, "", 1)
        FillArray("Statistik-Eigenschaften", asCAD44PropertySetItems)
        FillArray("ALTEREL-Dateien", asCAD44Files)

        ' Teilnehmer-INI
        ReadUserIniFile()

        ' Netzlaufwerke (INI, Registry, net use, subst); erst jetzt ist die Teilnehmer-INI bekannt, deren [Netzwerkpfade] vorgehen
        FillNetworkMapping()
        If Not bInitOK Then bBralaNoIsInactive = True

        ' Admin-Modus
        bAdminMode = isAdminMode(True)

    End Sub

    ''' <summary>
    ''' Platzhalter aus [Platzhalter] der allgemeinen INI, z.B. Vorname=%Vorname%. Ein fehlender
    ''' Eintrag bleibt Nothing, so überspringt ReplaceUserPlaceholders ihn.
    ''' </summary>
    Private Function ReadPlaceholder(ByVal psKey As String) As String
        Dim sPlaceholder As String = INI_ReadValue("Platzhalter", psKey, "", sGeneralIniFile)
        If isEmpty(sPlaceholder) Then Return Nothing
        Return sPlaceholder
    End Function

    ''' <summary>
    ''' Setzt die Felder, die nur die Konstanten vorgeben und die kein Leser setzt.
    ''' </summary>
    Private Sub SetDefaults()

        bSystemRecordingData = doDataCollect()      'Protokollieren erlaubt das System, ReadUserIniFile fragt den Teilnehmer

        ' Leere Dateinamen: ReadEnvironment bildet die Teilnehmer-INI nur, wenn noch keine gesetzt ist
        sGeneralIniFile = csEmpty
        sUserIniFile = csEmpty
        sPostFixUser = csEmpty
        sPostFixGroup = csEmpty

        ' Registry, Installation, Umgebung
        sCAD44RegKey = csCAD44RegKey
        sHTHCAD44AppDataPath = Environment.ExpandEnvironmentVariables(csHTHCAD44AppDataPath)
        sGeneralInstIniFileName = csGeneralInstIniFileName
        sCourseEnvironment = csCourseEnvironment
        sCourseType = csCourseType
        sInventorRelease = csInventorRelease
        sConsecutiveNumberFile = csConsecutiveNumberFile

        ' Verzeichnisse und Dateien
        sDirByVideo = csDirByVideo
        sDirByStructuring = csDirByStructuring
        sDirByOther = csDirByOther
        sDirTemplates = csDirTemplates
        sDirService = csDirService
        sDirTransfer = csDirTransfer
        sCAD44StyleLibrary = csCAD44StyleLibrary
        sCAD44AdminProject = csCAD44AdminProject
        sContentCenterDir = csDirContentCenter
        sContentCenterPath = csProjectPathReference & csDirContentCenter
        sOpen2ExplorersTool = csOpen2ExplorersTool
        sCAD44TestFile = csCAD44TestFile
        sAppOptionsFile = csAppOptionsFile
        sTutoringEMailAdr = csTutoringEMailAdr

        ' Eigenschaften: "!64x" steht für 64 Leerzeichen vor der versteckten ID
        sCAD44PropertySet = csCAD44PropertySet
        sHiddenIDSpaces = Space(CInt(Mid(csHiddenIDSpaces, 2, Len(csHiddenIDSpaces) - 2)))
        sDefaultCode = csDefaultCode
        sActualCertificate = csActualCertificate

        ' Schalter
        bClassRoom = areEqual(csClassRoom, csYes)
        bOpen2Explorers = areEqual(csOpen2Explorers, csYes)
        bCertificateHoldUpQuestion = areEqual(csCertificateHoldUpQuestion, csYes)
        bUseInventorViewForCertificates = areEqual(csUseInventorViewForCertificates, csYes)
        bErrorLog = areEqual(csErrorLog, csYes)
        bContentCenterFilesChecked = areEqual(csContentCenterFilesChecked, csYes)
        bMatchedDataShown = areEqual(csMatchedDataShown, csYes)
        bCAD44FileChecked = areEqual(csCAD44FileChecked, csYes)
        bSaveNEWFiles = areEqual(csSaveNEWFiles, csYes)
        bShowErrorValuesToAll = areEqual(csShowErrorValuesToAll, csYes)
        bShowVisualCheckCheckBoxToAll = areEqual(csShowVisualCheckCheckBoxToAll, csYes)
        bWorkElementsDiffNumMatched = areEqual(csWorkElementsDiffNumMatched, csYes)
        bCopyNorm = areEqual(csCopyNorm, csYes)
        bCopyAddIn = areEqual(csCopyAddIn, csYes)
        bCopyService = areEqual(csCopyService, csYes)
        bEnableFeedback = areEqual(csEnableFeedback, csYes)
        bEnableCourseDownloads = areEqual(csEnableCourseDownloads, csYes)
        bEnableParticipantDownloads = areEqual(csEnableParticipantDownloads, csYes)
        bTutorInitatedCertificate = areEqual(csTutorInitatedCertificate, csYes)

        ' Zahlen
        iDebugLevel = ciDebuglevel
        iMatchingThreshold = ciMatchingThreshold
        iLevenshteinThreshold = ciLevenshteinThreshold
        iDefaultLevel = CInt(csDefaultLevel)
        iMaxScoringLevel = CInt(csMaxScoringLevel)
        iDefaultPartner5 = CInt(csDefaultPartner5)
        iWrongPasswordCount = CInt(csWrongPasswordCount)
        iCommTestMode = -1                      'kein Testmodus: getCommMode liefert die eingestellten Modi
        iActiveProjectIndex = -1                'noch kein Projekt aktiv
        iInventorSetPropertySteps = -1          'Schrittzahl noch nicht gemessen
        tStartUnix = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        ' Kultur und Dezimaltrennzeichen: Werte in den INI-Dateien haben das Komma (de-DE)
        CAD44culture = New CultureInfo(csHomeLocale)
        sSystemDecimalSeperator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        bDecimalTranslationNeeded = areNotEqual(sSystemDecimalSeperator, csCAD44DecimalSeperator)
        dSignificantVariation = Double.Parse(csSignificantVariation, CAD44culture)
        dTolerableVariation = dSignificantVariation
        dTruncDouble = 10 ^ -ciTrunc

        ' Farben (Listen der iProperties, Abweichungen in den Prüfdialogen)
        colLightShown = System.Drawing.Color.LightSteelBlue
        colDarkShown = System.Drawing.Color.SteelBlue
        colGo = System.Drawing.Color.Green
        colStop = System.Drawing.Color.Red

        ' Übertragung und Netzlaufwerke A: bis Z: (Laufwerk, UNC-Pfad, subst-Ziel)
        UpDownLoader = New Net.WebClient
        ReDim asNetworkMapping(25, 2)

    End Sub

End Class
