' Reads the participant's user INI file into the class's shared fields at startup and resolves
' course, certificate, partner, project and group paths from it. It then checks the group and
' partner INI files and writes to them, and sets bInitOK to True only when every step gets
' through. The rest of the file reads and writes document properties through the Inventor
' Apprentice server. GetProp and SetNewProp work on the document held in oApprDoc, which
' OpenApprenticeFile opens and CloseActualPropFile releases, while SetProp opens, flushes and
' closes its own copy. Option Compare Text makes every string "=" and Select Case in this file
' case-insensitive.
Option Compare Text
Imports ALTEREL.ALTEREL
Imports System.Text.RegularExpressions
Imports Inventor
Imports System.Management
Imports System.Environment

Partial Public Class ALTEREL

    Sub ReadUserIniFile()
        ' Each early Exit Sub below leaves initialization unfinished; only the missing-file paths
        ' set bInitOK to False, while the environment, directory and write failures set
        ' bBralaNoIsInactive instead.
        DebugMsgBox("Start ReadUseriniFile", 9)
        WriteErrorLogEntry("Start", "ReadUseriniFile", "Start")
        '''' Benzerfile Ini Reading stuff
        If Not IniFileFound(sUserIniFile, csCAD44UIni, csCAD44RegUserIniFile) Then
            MsgBox("No user ini file found")
            bInitOK = False
            WriteErrorLogEntry("Y", "NoUserIni", "Start")
            Exit Sub
        End If

        '!!!! Wichtig ist die Reihenfolge, weil einige Parameterauswertungen vom LastLogin Level abhängen !!!!
        'Courses
        sKurs = INI_ReadValue("Kurs", "Kurs", sKurs, sUserIniFile)

        'Certificates
        sCourseType = INI_ReadValue("Teilnehmer", "Kurstyp", sCourseType, sUserIniFile)
        ' The array names are built from sCourseType, so the course type must be read before these
        ' three calls.
        FillArray("Vergebene-" & sCourseType, asPossibleCertificates, "", 0, True)
        FillArray("Level-" & sCourseType, asLevels, "", 0, True)
        FillArray("AndererPartner-" & sCourseType, asProjectsWithOtherPartner, "", 0, True)
        ' An empty array has an upper bound of -1, so the flag is True only when at least one
        ' project allows another partner.
        bOtherPartnerPossible = asProjectsWithOtherPartner.GetUpperBound(0) > -1       'Projekte, die mit einem anderen Partner bearbeitet werden können
        ' The matrix has one row per entry in asCertificates and one column per level, and is
        ' filled in the loop below.
        ReDim abCertificateLevels(asCertificates.GetUpperBound(0), asLevels.GetUpperBound(0))
        Dim iCertificateLevel As Integer, sCertificate As String, sKey As String
        For i = 0 To asCertificates.GetUpperBound(0)
            sCertificate = asCertificates(i)
            iCertificateLevel = CInt(INI_ReadValue(sCertificate, "Level", csMaxScoringLevel, sUserIniFile))
            For j = 0 To asLevels.GetUpperBound(0)
                ' A cell is True when level j+1 reaches the certificate's level; e.g. a
                ' certificate with Level 3 and five levels gives False, False, True, True, True.
                abCertificateLevels(i, j) = j + 1 >= iCertificateLevel
            Next
        Next

        sKey = ""


        sFirstName = INI_ReadValue("Teilnehmer", "Vorname", "", sUserIniFile)
        sUserName = INI_ReadValue("Teilnehmer", csUserName, "", sUserIniFile)
        sPartner = INI_ReadValue("Teilnehmer", "Partner", "", sUserIniFile)
        ' The consecutive number comes from its own file, not from the user INI file.
        sConsecutiveNumber = INI_ReadValue("Teilnehmer", "ConsecutiveNumber", "", sConsecutiveNumberFile)
        sGroup = INI_ReadValue("Teilnehmer", "Gruppe", "", sUserIniFile)
        bUserRecordingData = INI_ReadBoolValue("Teilnehmer", "DatenProtokollieren", "N", sUserIniFile)
        bUserSharingData = INI_ReadBoolValue("Teilnehmer", "DatenTeilen", "N", sUserIniFile)
        bShowAllCertificates = INI_ReadBoolValue("Teilnehmer", "AlleTestateZeigen", "N", sUserIniFile)
        bAdminModeLoad = INI_ReadBoolValue("Teilnehmer", "AdminModeDateiLaden", "N", sUserIniFile)
        sClass = INI_ReadValue("Teilnehmer", "Klasse", "", sUserIniFile)
        iLevel = CInt(INI_ReadValue("Teilnehmer", "Level", CStr(iDefaultLevel), sUserIniFile))
        ' The current in-memory value is the default, so a missing key keeps whatever
        ' bMatchedDataShown already held.
        bMatchedDataShown = INI_ReadBoolValue("Allgemein", "MatchedDataShown", If(bMatchedDataShown, csYes, "N"), sUserIniFile)
        bTutorMode = INI_ReadBoolValue("Erteilte", "IsTutor", "N", sUserIniFile)

        ' A level below 1 is raised to 1 and written back to the INI file.
        If iLevel < 1 Then iLevel = 1 : INI_WriteValue("Teilnehmer", "Level", CStr(iLevel), sUserIniFile)
        bParticipantInitialized = INI_ReadBoolValue("Teilnehmer", "Initialisiert", "N", sUserIniFile)
        ' Recording and sharing are active only when both the user and the system allow them.
        bRecordingData = bUserRecordingData And bSystemRecordingData
        bSharingData = bUserSharingData And bSystemSharingData
        bUseUserINIFIle = INI_ReadBoolValue("Arbeitsplatz", "UseThis", "N", sUserIniFile)
        ' Workplace settings come from the user file on a single installation, or whenever the
        ' file sets UseThis; environment and checks come from it only with UseThis.
        If Not (bLANInstallation Or bAllUserInstallation) Or bUseUserINIFIle Then
            DebugMsgBox("ReadUseriniFile Classroom True", 9)
            ReadWorkPlace(sUserIniFile)
        End If
        If bUseUserINIFIle Then
            ReadEnvironment(sUserIniFile)
            ReadChecks(sUserIniFile)
        End If

        DebugMsgBox("ReadUseriniFile Before Group Handling", 9)
        WriteErrorLogEntry("Group1", "ReadUseriniFile", "Start")
        ' The group directory depends on sCourseEnvironment, which ReadEnvironment may have just
        ' set; an empty result ends initialization.
        sCompleteGroupPath = GetGroupDirectory(sGroupPathRoot, sCourseEnvironment)
        If isEmpty(sCompleteGroupPath) Then
            MsgBox("Error in ini file Environment: " & sCourseEnvironment)
            bBralaNoIsInactive = True
            WriteErrorLogEntry(sCourseEnvironment, "Environment", "Start")
            Exit Sub
        End If
        sCompleteGroupPathService = ReplaceUserPlaceholders(sCompleteGroupPathService)
        DebugMsgBox("ReadUserIniFile GroupINIFile (not classroom)" & sGroupIniFile & " | " & sCompleteGroupPathService, 9)
        ' Fills asPartnerIds before the project paths are resolved.
        ReadGroupMember(asPartnerIds, "")
        If bOtherPartnerPossible Then
            ' One row per project that allows another partner: column 0 holds the partner, column
            ' 1 an optional path, "" when none.
            ReDim asProjectPartners(asProjectsWithOtherPartner.GetUpperBound(0), 1)
            Dim sPartnerwithPath As String = ""
            For i = 0 To asProjectPartners.GetUpperBound(0)
                ' The key defaults to the participant's own partner, so a missing key takes the
                ' Else branch; a value such as "B;%TEMP%\x" yields partner "B" and the expanded
                ' path.
                sPartnerwithPath = INI_ReadValue("Teilnehmer", "Project:" & asProjectsWithOtherPartner(i), sPartner, sUserIniFile)
                asProjectPartners(i, 1) = ""
                If areNotEqual(sPartnerwithPath, sPartner) Then
                    Dim asPartner() As String = sPartnerwithPath.Split(";"c)
                    asProjectPartners(i, 0) = asPartner(0)
                    If asPartner.GetUpperBound(0) > 0 Then asProjectPartners(i, 1) = ExpandEnvironmentVariables(asPartner(1))
                    ' Another partner counts as in use when either the partner differs or a path
                    ' is given; such projects are also collected in a semicolon-terminated list.
                    If areNotEqual(asProjectPartners(i, 0), sPartner) Or
                                    isNotEmpty(asProjectPartners(i, 1)) Then bUseOtherPartner = True : sUserProjectsWithOtherPartnersList = sUserProjectsWithOtherPartnersList & asProjectsWithOtherPartner(i) & ";"
                Else
                    asProjectPartners(i, 0) = sPartner
                End If
                ' The three lists gain one entry per project in the same order, so positions match
                ' across them; e.g. partners "A;B;" pair with paths ";C:\x;".
                sProjectsWithOtherPartnersList = sProjectsWithOtherPartnersList & asProjectsWithOtherPartner(i) & ";"
                sOtherPartnersList = sOtherPartnersList & asProjectPartners(i, 0) & ";"
                sOtherPartnersPathList = sOtherPartnersPathList & asProjectPartners(i, 1) & ";"
            Next
        End If
        ' Per project: column 1 is the name, 2 the path, 3 a type code, 4 a style library and 6 a
        ' subfolder.
        For i = 0 To asProjects.GetUpperBound(0)
            asProjects(i, 1) = ReplaceUserPlaceholders(asProjects(i, 1))
            asProjectNames(i) = asProjects(i, 1).ToLower
            asProjects(i, 2) = ReplaceUserPlaceholders(asProjects(i, 2))
            ' Codes V, S/E and W replace the path with a fixed base directory, while T, G and C
            ' prefix a base directory and add a trailing backslash; lower-case codes match too
            ' under Option Compare Text.
            Select Case asProjects(i, 3)
                Case "V"
                    asProjects(i, 2) = sCompleteHomePathByVideo
                Case "S", "E"
                    asProjects(i, 2) = sCompleteHomePathByStructuring
                Case "W"
                    asProjects(i, 2) = sCompleteHomePathByOther
                Case "T"
                    asProjects(i, 2) = sCompleteHomePath & asProjects(i, 2) & "\"
                Case "G"
                    asProjects(i, 2) = sCompleteGroupPath & asProjects(i, 2) & "\"
                Case "C"
                    asProjects(i, 2) = sAdminProjectPath & asProjects(i, 2) & "\"
            End Select
            ' Runs after asProjectPartners is built, so the partner settings above are available
            ' to OtherPartnerPath.
            asProjects(i, 2) = OtherPartnerPath(asProjects(i, 2), asProjects(i, 1))
            ' csNone stays as is; an empty entry becomes the default style library under the
            ' templates path, or csNone when there is none; a relative entry is appended to the
            ' project path.
            If areNotEqual(asProjects(i, 4), csNone) Then
                If isEmpty(asProjects(i, 4)) Then
                    If areNotEqual(sCAD44StyleLibrary, csNone) Then
                        asProjects(i, 4) = sCompleteHomePathTemplates.ToLower & sCAD44StyleLibrary.ToLower
                    Else
                        asProjects(i, 4) = csNone
                    End If
                Else
                    If Not IO.Path.IsPathRooted(asProjects(i, 4)) Then asProjects(i, 4) = asProjects(i, 2) & asProjects(i, 4)
                End If
            End If
            If isNotEmpty(asProjects(i, 6)) Then
                ' The subfolder is taken relative to the project path; FullName turns it into an
                ' absolute path with ".." segments resolved.
                asProjects(i, 6) = asProjects(i, 2) & asProjects(i, 6) & "\"
                asProjects(i, 6) = My.Computer.FileSystem.GetDirectoryInfo(asProjects(i, 6)).FullName
            End If
        Next
        ' The admin project is added after the last project, so asProjectNames must hold one more
        ' entry than asProjects has rows.
        asProjectNames(asProjects.GetUpperBound(0) + 1) = sCAD44AdminProject.ToLower
        DebugMsgBox("ReadUseriniFile Before File Handling " & sCompleteGroupPathService, 9)
        WriteErrorLogEntry(csFile, "ReadUseriniFile", "Start")
        ' The directory is created when missing and checked again, because only a second existence
        ' check shows whether creation worked.
        If Not My.Computer.FileSystem.DirectoryExists(sCompleteGroupPathService) Then
            My.Computer.FileSystem.CreateDirectory(sCompleteGroupPathService)
            If Not My.Computer.FileSystem.DirectoryExists(sCompleteGroupPathService) Then
                MsgBox("Directory " & sCompleteGroupPathService & " could not be created")
                bBralaNoIsInactive = True
                WriteErrorLogEntry(sCompleteGroupPathService, "sCompleteGroupPathService", "Start")
                Exit Sub
            End If
        End If
        DebugMsgBox("ReadUseriniFile Before Group File Handling " & sGroupIniFile, 9)
        WriteErrorLogEntry(sGroupIniFile, "sGroupIniFile", "Start")
        Dim sTrainerIniFile As String
        ' GetEnvironmentVariable returns Nothing for an unset variable, and the empty string keeps
        ' the later ToLower and FileExists calls working.
        sTrainerIniFile = System.Environment.GetEnvironmentVariable(csCAD44TIni)
        If sTrainerIniFile Is Nothing Then sTrainerIniFile = ""
        ' Reports go to the group INI file only in the group-INI transfer mode.
        bWriteToGroupFile = iReportTransferMode = ciReportTransferModeGroupINI
        ' Placeholders are expanded before the existence checks and before the reporting file is
        ' chosen.
        sGroupIniFile = ReplaceUserPlaceholders(sGroupIniFile)
        sPartnerIniFile = ReplaceUserPlaceholders(sPartnerIniFile)
        ' When the group file is missing, the trainer file stands in; when both are missing, this
        ' is fatal only if the group file is essential or receives reports, and otherwise it is
        ' only logged.
        If Not My.Computer.FileSystem.FileExists(sGroupIniFile) Then
            If Not My.Computer.FileSystem.FileExists(sTrainerIniFile) Then
                If bGroupINIEssential Or bWriteToGroupFile Then
                    CAD44MessageBox("File " & vbNewLine & vbNewLine & sGroupIniFile & vbNewLine & vbNewLine & " could not be found", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    bInitOK = False
                    Exit Sub
                Else
                    WriteErrorLogEntry("N", "sGroupIniFileExists", "Start")
                End If
            Else
                sGroupIniFile = sTrainerIniFile
            End If
        End If
        If Not My.Computer.FileSystem.FileExists(sPartnerIniFile) Then
            If bGroupINIEssential Or bWriteToGroupFile Then
                CAD44MessageBox("File " & vbNewLine & vbNewLine & sPartnerIniFile & vbNewLine & vbNewLine & " could not be found", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                bInitOK = False
                Exit Sub
            End If
        End If
        ' A trainer file named like the general installation INI file turns checks off.
        If sTrainerIniFile.ToLower.EndsWith(sGeneralInstIniFileName.ToLower) Then
            NoChecks()
        End If
        If bWriteToGroupFile Then
            sReportingFile = sGroupIniFile
        Else
            ' Otherwise the report file sits in the admin data path, named "Report-", the short
            ' course ID, "-", the course and the INI extension.
            sReportingFile = sAdminDataPath & "Report-" & ShortCourseID("", "", "", "") & "-" & sKurs & csINIExtension
        End If
        ' Writing the course ID doubles as a test that the group file is writable; the partner
        ' file is tested the same way next.
        If Not GROUPINI_WriteValue("Partner" & sPartner & "-CourseID", CourseID("", "", "", "", ""), CourseGroupID("", "", "", "")) Then
            MsgBox("Can not write to " & sGroupIniFile)
            bBralaNoIsInactive = True
            WriteErrorLogEntry(sGroupIniFile & " Not writable", "sGroupIniFile", "Start")
            Exit Sub
        End If
        If Not PARTNERINI_WriteValue("Partner-CourseID", CourseID("", "", "", "", ""), "Partner") Then
            MsgBox("Can not write to " & sPartnerIniFile)
            bBralaNoIsInactive = True
            WriteErrorLogEntry(sPartnerIniFile & " Not writable", "sPartnerIniFile", "Start")
            Exit Sub
        End If
        ' Reached only after every check and write above has succeeded.
        bInitOK = True
        DebugMsgBox("ReadUseriniFile End", 9)
        WriteErrorLogEntry("End", "ReadUseriniFile", "Start")
    End Sub

    ''' <summary>
    ''' Sets the active project's design parameter from its project row, or clears it for an unknown
    ''' project.
    ''' </summary>
    Sub GetDesignParameterValues(ByVal psProject As String)
        ' Array.IndexOf compares case-sensitively, so the name is lowered to match asProjectNames,
        ' which holds lower-case names.
        Dim iIndex As Integer = Array.IndexOf(asProjectNames, psProject.ToLower)
        iActiveProjectIndex = iIndex            'Zeile des aktiven Projekts in asProjects (-1: unbekannt)
        If iIndex < 0 Then
            sDesignParameter = ""
            sDesignParameterStartupValue = ""
            ' "".Split yields a one-element array holding "", not an empty array.
            asDesignParameterOtherValues = "".Split(";"c)
        Else
            ' The entry has the form name:startup:others; e.g. "W:10:20|30" gives parameter "W",
            ' startup "10" and other values "20" and "30".
            Dim asParameterValue() As String = asProjects(iIndex, ciLevenshteinThreshold).Split(":"c)
            If asParameterValue.GetUpperBound(0) < 2 Then
                ' With fewer than three parts the message is shown and the previous parameter
                ' values stay in place.
                CAD44MessageBox("Configuration error in project " & psProject, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Else
                sDesignParameter = asParameterValue(0)
                sDesignParameterStartupValue = asParameterValue(1)
                asDesignParameterOtherValues = asParameterValue(2).Split("|"c)
            End If
        End If
    End Sub

    Function GetPropReadOnly(ByVal psFile As String, ByVal psPropertity As String, Optional ByVal psType As String = "") As Object
        ' Passing False means a missing ALTEREL property set is not created, and the property reads
        ' as "".
        GetPropReadOnly = GetProp(psFile, psPropertity, psType, False)
    End Function

    ''' <summary>
    ''' Errors from Close are ignored; clearing sApprDocFile marks that no document is held, so a
    ''' second call does nothing.
    ''' </summary>
    Sub CloseActualPropFile()
        If Not isEmpty(sApprDocFile) Then
            Try
                oApprDoc.Close()
            Catch ex As Exception
            End Try
            sApprDocFile = ""
        End If
    End Sub

    Function GetProp(ByVal psFile As String, ByVal psPropertity As String, Optional ByVal psType As String = "", _
                        Optional ByVal pbAddCAD44PropertySet As Boolean = True) As String
        Dim sVal As String
        ' Add-in callers always get "", and "@FEHLER@" is returned when the file cannot be opened.
        If bCallerIsAddin Then Return ""
        sVal = "@FEHLER@"
        Dim sHiddenIDHost As String = ""
        If Not OpenApprenticeFile(psFile, False) Then
            Return sVal
        End If
        Dim sOpen As String, bDirty As Boolean, sServerStatus As String

        ' Reading Dirty tests whether the held document still responds; if not, psFile is opened
        ' again directly and recorded as the current file.
        Try
            bDirty = oApprDoc.Dirty
        Catch ex As Exception
            Try
                oApprDoc = myInventorInterfaceApp.Open(psFile)
                sApprDocFile = psFile
            Catch ex2 As Exception
                Return sVal
            End Try

        End Try
        sServerStatus = oApprDoc.HealthStatus.ToString

        ' These document attributes are returned as they are, without property-set lookup and
        ' without the numeric default below.
        Select Case psPropertity
            Case csDisplayName
                Return oApprDoc.DisplayName
            Case csInternalName
                Return oApprDoc.InternalName
            Case csRevisionID
                Return oApprDoc.RevisionId
            Case csFullFileName
                Return oApprDoc.File.FullFileName
            Case csModifiable
                Return oApprDoc.IsModifiable.ToString

        End Select
        Dim oPropertySets As PropertySets = oApprDoc.PropertySets
        Dim oPropSet As PropertySet
        ' Properties of the ALTEREL set are read directly from that set. If the set is missing, it
        ' is added (when allowed) and the read is tried again.
        If Array.IndexOf(asCAD44PropertySetItems, psPropertity) > -1 Then
            Try
                oPropSet = oPropertySets.Item(sCAD44PropertySet)
                sVal = oPropSet.Item(psPropertity).Value.ToString
            Catch ex As Exception
                If pbAddCAD44PropertySet Then
                    AddCAD44PropertySet(oApprDoc.PropertySets)
                    oPropSet = oPropertySets.Item(sCAD44PropertySet)
                    sVal = oPropSet.Item(psPropertity).Value.ToString
                Else
                    sVal = ""
                End If
            End Try
        Else
            ' Every property in every set is visited, so when names repeat, the last match wins.
            For Each oPropSet In oPropertySets
                sOpen = oPropSet.Name & vbNewLine & vbNewLine
                For Each oProperty As [Property] In oPropSet
                    sOpen = oProperty.Name & vbNewLine
                    Select Case psPropertity
                        Case csHiddenID 'sHiddenIDSpaces "Teilnehmer:"
                            If oProperty.Name = csHiddenIDHost Then
                                sHiddenIDHost = oProperty.Value
                                sVal = oProperty.Value.trim
                                ' The stored value carries a prefix of sHiddenIDSpaces.Length
                                ' characters; if trimming removes a different count, the value is
                                ' wrapped in parentheses, e.g. lengths 13, 2 and 11 give 0 and
                                ' plain "AB".
                                If sHiddenIDHost.Length - sVal.Length - sHiddenIDSpaces.Length <> 0 Then sVal = "(" & sVal & ")"
                            End If
                        Case csVisibleID
                            If oProperty.Name = csVisibleIDHost Then sVal = oProperty.Value
                        Case csHiddenVendorID 'sHiddenIDSpaces "Teilnehmer:"
                            If oProperty.Name = csHiddenVendorIDHost Then
                                sHiddenIDHost = oProperty.Value
                                sVal = oProperty.Value.trim
                                If sHiddenIDHost.Length - sVal.Length - sHiddenIDSpaces.Length <> 0 Then sVal = "(" & sVal & ")"
                            End If
                        Case csVisibleVendorID
                            If oProperty.Name = "Vendor" Then sVal = oProperty.Value
                        Case Else
                            If oProperty.Name = psPropertity Then sVal = oProperty.Value
                    End Select

                Next
                DebugMsgBox(sOpen, 3)
            Next
        End If

        ' For numeric reads an empty value becomes "0"; "@FEHLER@" is not empty and passes
        ' through.
        If isEmpty(sVal) And areEqual(psType, csNumeric) Then sVal = "0"
        If bDecimalTranslationNeeded And bCallerIsAddin Then sVal = sVal.Replace(",", sSystemDecimalSeperator)
        Return sVal

    End Function

    ''' <summary>
    ''' Opens its own document on each call and creates the Apprentice component on first use.
    ''' </summary>
    Function SetProp(ByVal psFile As String, ByVal psPropertity As String, ByVal psPropValue As String) As Boolean
        If bCallerIsAddin Then Return False
        SetProp = False
        Dim bWriten As Boolean
        Dim oDoc As ApprenticeServerDocument
        Try
            If myInventorInterfaceApp Is Nothing Then myInventorInterfaceApp = New Inventor.ApprenticeServerComponent()
            oDoc = myInventorInterfaceApp.Open(psFile)
        Catch ex As Exception
            Return False
        End Try

        ' A read-only document is closed at once and the write is refused.
        If Not oDoc.IsModifiable Then
            CAD44MessageBox("File is not modifiable", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            oDoc.Close()
            Return False
        End If
        Dim oPropertySets As PropertySets = oDoc.PropertySets
        ' These attributes cannot be written, so the call returns False.
        Select Case psPropertity
            Case csDisplayName
                Return False
            Case csInternalName
                Return False
            Case csRevisionID
                Return False
            Case csFullFileName
                Return False
            Case csModifiable
                Return False
        End Select
        Dim oPropSet As PropertySet
        ' The ALTEREL property set is ensured first, so the item lookup finds it.
        If Array.IndexOf(asCAD44PropertySetItems, psPropertity) > -1 Then
            AddCAD44PropertySet(oDoc.PropertySets)
            oPropSet = oPropertySets.Item(sCAD44PropertySet)
            oPropSet.Item(psPropertity).Value = psPropValue.ToString
            bWriten = True
        Else
            For Each oPropSet In oPropertySets
                For Each oProperty As [Property] In oPropSet
                    Select Case psPropertity
                        Case csHiddenID
                            ' Hidden IDs are written with the sHiddenIDSpaces prefix, so that
                            ' GetProp's length check returns them without parentheses.
                            If oProperty.Name = csHiddenIDHost Then oProperty.Value = sHiddenIDSpaces & psPropValue : bWriten = True
                        Case csVisibleID
                            If oProperty.Name = csVisibleIDHost Then oProperty.Value = psPropValue : bWriten = True
                        Case csHiddenVendorID
                            If oProperty.Name = csHiddenVendorIDHost Then oProperty.Value = sHiddenIDSpaces & psPropValue : bWriten = True
                        Case csVisibleVendorID
                            If oProperty.Name = "Vendor" Then  ' "VendorId" does not work
                                ' The default code is stored as an empty Vendor value.
                                If areEqual(psPropValue, csDefaultCode) Then
                                    oProperty.Value = "" : bWriten = True
                                Else
                                    oProperty.Value = psPropValue : bWriten = True
                                End If
                            End If
                        Case Else
                            If oProperty.Name = psPropertity Then oProperty.Value = psPropValue : bWriten = True
                    End Select
                Next
            Next
        End If
        ' An unknown property is added to the user property set, with csVisibleID stored under its
        ' host name; the function still returns False after this add, because bWriten stays False.
        If Not bWriten Then
            If psPropertity = csVisibleID Then psPropertity = csVisibleIDHost
            With oDoc.PropertySets.Item(csUserPropertySet)
                .Add(psPropValue, psPropertity)
            End With
        End If
        ' Changes are written to disk before the document is closed.
        oPropertySets.FlushToFile()
        oDoc.Close()
        Return bWriten

    End Function

    ''' <summary>
    ''' Adds a property to the named set of the held document; a failing Add returns False, and
    ''' add-in callers get Nothing, which reads as False.
    ''' </summary>
    Function SetNewProp(ByVal psFile As String, ByVal psPropertity As String, ByVal psPropValue As String, Optional ByVal psPropertySetName As String = "Inventor User Defined Properties") As Boolean
        SetNewProp = Nothing
        If bCallerIsAddin Then Exit Function
        If Not OpenApprenticeFile(psFile, False) Then
            Return False
        End If
        Dim oPropertySets As PropertySets = oApprDoc.PropertySets
        Dim oPropSet As PropertySet
        oPropSet = oPropertySets.Item(psPropertySetName)
        Try
            oPropSet.Add(psPropValue, psPropertity)
        Catch ex As Exception
            Return False
        End Try
        ' The document is not closed here; it stays held until CloseActualPropFile.
        oPropertySets.FlushToFile()
        Return True

    End Function

End Class
