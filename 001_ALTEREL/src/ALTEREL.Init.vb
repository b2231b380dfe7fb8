' Loads the tool's configuration from a given INI file into fields of this partial class, derives
' the working folder and INI file paths from those values, and maps communication keys to modes
' for testing and choosing transfer channels. ReadEnvironment, ReadChecks and ReadWorkPlace each
' read one INI section into shared instance fields. ReadEnvironment builds composite paths from
' values read earlier in the same call, so the order of its reads matters.
' TestCommunicationChannel uses getCommMode, translateMailer and the transfer helpers to run a
' single test transfer and report the outcome in a message box. Option Compare Text makes string
' comparison in this file case-insensitive, including the Select Case in getCommMode.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports Inventor

Partial Public Class ALTEREL
    ''' <summary>
    ''' Reads the "Umgebung" section and derives the home, group, service and INI file paths. It
    ''' also reads fields it does not set here (sDirByVideo, sDirService, sPostFixUser,
    ''' sPostFixGroup, sCourseEnvironment, sReplaceStringPartner), so these must already hold values
    ''' when it is called.
    ''' </summary>
    Sub ReadEnvironment(psUseINIFIle As String)

        sCompleteHomePath = INI_ReadValueEnvironment("Umgebung", "CompleteHomePath", csCompleteHomePath, psUseINIFIle)   '####"D:\ALTEREL_HD\"   "%USERPROFILE%\Eigene Dateien\ALTEREL\Kurs\"
        sAdminProjectPath = INI_ReadValueEnvironment("Umgebung", "AdminProjectPath", "", psUseINIFIle)
        ' The tutor subfolder gets a trailing backslash here. It is only used when the home path
        ' is extended for multi-tutor use below.
        Dim sTutorAuth As String = INI_ReadValueEnvironment("Umgebung", "TutorSubPath", csTutorSubDir, psUseINIFIle)
        sTutorAuth = sTutorAuth & "\"
        ' Each flag is read with a "Y" or "N" default string and converted with CBool. The default
        ' decides the flag when the key is missing.
        bBackupHome = CBool(INI_ReadBoolValueEnvironment("Umgebung", "BackupHome", "Y", psUseINIFIle))
        bBackupGroup = CBool(INI_ReadBoolValueEnvironment("Umgebung", "BackupGroup", "Y", psUseINIFIle))
        bUseClass = CBool(INI_ReadBoolValueEnvironment("Umgebung", "UseClass", "Y", psUseINIFIle))
        bCertificatesShortMail = CBool(INI_ReadBoolValueEnvironment("Umgebung", "CertificatesShortMail", "Y", psUseINIFIle))
        bLANInstallation = CBool(INI_ReadBoolValueEnvironment("Umgebung", "LANInstallation", "Y", psUseINIFIle))
        bUpdateCAD44INI = CBool(INI_ReadBoolValueEnvironment("Umgebung", "UpdateCAD44INI", "Y", psUseINIFIle))
        bInitCheck = CBool(INI_ReadBoolValueEnvironment("Umgebung", "InitCheck", "Y", psUseINIFIle))
        bCreateAddinDir = CBool(INI_ReadBoolValueEnvironment("Umgebung", "CreateAddinDir", "N", psUseINIFIle))
        bConsecutiveNumberCheck = CBool(INI_ReadBoolValueEnvironment("Umgebung", "ConsecutiveNumberCheck", "Y", psUseINIFIle))
        bHardWareCheck = CBool(INI_ReadBoolValueEnvironment("Umgebung", "HardWareCheck", "Y", psUseINIFIle))
        bSoftWareCheck = CBool(INI_ReadBoolValueEnvironment("Umgebung", "SoftWareCheck", "Y", psUseINIFIle))
        bIDClassGroupPartnerScheme = CBool(INI_ReadBoolValueEnvironment("Umgebung", "IDClassGroupPartnerScheme", "Y", psUseINIFIle))
        bUseMasterIni = CBool(INI_ReadBoolValueEnvironment("Umgebung", "UseMasterIni", "N", psUseINIFIle))
        ' CInt throws if the INI holds a non-numeric value, so numeric keys must contain plain
        ' integers.
        iUpdateInterval = CInt(INI_ReadValueEnvironment("Umgebung", "UpdateInterval", CStr(ciUpdateInterval), psUseINIFIle))

        ' In multi-tutor mode each tutor gets a separate home folder named after the tutor's first
        ' name, taken from an environment variable.
        If bMultiTutorUser Then
            Dim sTutorFirstName As String
            sTutorFirstName = System.Environment.GetEnvironmentVariable(csEnvFirstName)
            If (isEmpty(sTutorFirstName)) Then
                ' Inside the add-in a missing first name is fatal. The error is logged,
                ' bBralaNoIsInactive is set and the sub exits before any of the later paths are
                ' built, so they keep their earlier values. Outside the add-in sFirstName is used
                ' instead.
                If bCallerIsAddin Then
                    WriteErrorLogEntry("N", "TutorFirstName", "Start")
                    MsgBox("No first name for tutor found")
                    bBralaNoIsInactive = True
                    Exit Sub
                Else
                    sTutorFirstName = sFirstName
                End If
            End If
            ' If the name is still empty, only a message is shown and the home path stays without
            ' the tutor part; reading continues.
            If (isEmpty(sTutorFirstName)) Then
                MsgBox("No first name for tutor found")
            Else
                ' Example: home "D:\Home\", tutor subfolder "Tutors" and first name "Name" give
                ' "D:\Home\Tutors\Name\".
                sCompleteHomePath = Me.sCompleteHomePath & sTutorAuth & sTutorFirstName & "\" 'only valid for multi user
            End If
        End If

        WriteErrorLogEntry(sCompleteHomePath, "sCompleteHomePath", "Start")

        ' These subfolders are built after the multi-tutor adjustment, so they lie inside the
        ' tutor's own folder when one was added. Each one ends with a backslash, so file names can
        ' be appended directly.
        sCompleteHomePathByVideo = sCompleteHomePath & sDirByVideo & "\"
        sCompleteHomePathByStructuring = sCompleteHomePath & sDirByStructuring & "\"
        sCompleteHomePathByOther = sCompleteHomePath & sDirByOther & "\"
        sCompleteHomePathTemplates = sCompleteHomePath & sDirTemplates & "\"
        ' The service folder name carries the user postfix. For example, with sDirService "Svc"
        ' and sPostFixUser "_u" it becomes home & "Svc_u\".
        sCompleteHomePathService = sCompleteHomePath & sDirService & sPostFixUser & "\"


        sCompleteGroupPath = INI_ReadValueEnvironment("Umgebung", "CompleteGroupPath", "T:\alterel\", psUseINIFIle)
        sGroupPathRoot = INI_ReadValueEnvironment("Umgebung", "GroupPathRoot", "T:\alterel\", psUseINIFIle)
        sInventorBinPath = INI_ReadValueEnvironment("Umgebung", "InventorBinPath", csInventorBinPath, psUseINIFIle)       '####"C:\Programme (x86)\Inventor 2014\bin\"  "C:\Programme\Inventor 2019\Bin\"
        ' The viewer bin path defaults to the Inventor bin path just read, so that read must come
        ' first.
        sInventorViewBinPath = INI_ReadValueEnvironment("Umgebung", "InventorViewBinPath", sInventorBinPath, psUseINIFIle)
        sCAD44HomePath = INI_ReadValueEnvironment("Umgebung", "CAD44HomePath", csCAD44HomePath, psUseINIFIle)               '####"T:\ALTEREL\Standardordner\GruppenDokument\"
        sTutoringDataPath = INI_ReadValueEnvironment("Umgebung", "TutoringDataPath", csTutoringDataPath, psUseINIFIle)      '"Kursauswertung\"
        sAdminDataPath = INI_ReadValueEnvironment("Umgebung", "AdminDataPath", csAdminDataPath, psUseINIFIle)               'T:\Admin Dateien\
        sSourcePath = INI_ReadValueEnvironment("Umgebung", "SourcePath", csSourcePath, psUseINIFIle)
        sInventorUserAddinsDirectory = INI_ReadValueEnvironment("Umgebung", "InventorUserAddinsDirectory", csInventorUserAddinsDirectory, psUseINIFIle)
        sTipDrawing = INI_ReadValueEnvironment("Umgebung", "TipDrawing", csTipDrawing, psUseINIFIle)
        ' The tip drawing is relative to the ALTEREL home path. Nothing is inserted between the
        ' two, so the home path must end with a separator.
        sTipDrawing = Me.sCAD44HomePath & sTipDrawing

        sCAD44DataCollector = INI_ReadValueEnvironment("Umgebung", "CAD44DataCollector", csCAD44DataCollector, psUseINIFIle)

        bShortCourseIDIsUserName = CBool(INI_ReadBoolValueEnvironment("Umgebung", "ShortCourseIDIsUserName", "N", psUseINIFIle))

        ' These integer modes are what getCommMode returns for the matching communication keys,
        ' unless a test mode overrides them.
        iAdminMode = CInt(INI_ReadValueEnvironment("Umgebung", "AdminMode", "0", psUseINIFIle))
        iAdminModeDefaultDuration = CInt(INI_ReadValueEnvironment("Umgebung", "AdminModeDefaultDuration", CStr(5), psUseINIFIle))
        iTutorRequestMode = CInt(INI_ReadValueEnvironment("Umgebung", "TutorRequestMode", csTutorRequestMode, psUseINIFIle))
        iTutorConnectMode = CInt(INI_ReadValueEnvironment("Umgebung", "TutorConnectMode", csTutorConnectMode, psUseINIFIle))
        iReportTransferMode = CInt(INI_ReadValueEnvironment("Umgebung", "ReportTransferMode", csReportTransferMode, psUseINIFIle))
        iStartupCommunicationMode = CInt(INI_ReadValueEnvironment("Umgebung", "StartupCommunicationMode", csStartupCommunicationMode, psUseINIFIle))

        bOpenViewer = CBool(INI_ReadBoolValueEnvironment("Umgebung", "OpenViewer", "N", psUseINIFIle))

        ' The admin data path is joined with no separator in between, so it must end with a
        ' backslash.
        sFileMailMailPath = Me.sAdminDataPath & "E-Mails\"

        sInventor = Me.sInventorBinPath & csInventor
        sInventorView = Me.sInventorViewBinPath & csInventorView

        ' The user INI file is derived only when none has been set before this call, so an
        ' existing value is kept. Replace inserts the postfix before every dot. For example,
        ' "Local.ini" with postfix "_u" becomes "Local_u.ini", and a name with two dots would get
        ' the postfix twice.
        If isEmpty(Me.sUserIniFile) Then
            Me.sUserIniFileName = Replace(csLocalIniFileName, ".", Me.sPostFixUser & ".",,, CompareMethod.Text)
            Me.sUserIniFile = Me.sCompleteHomePathService & Me.sUserIniFileName
        End If
        ' Unlike the user INI name, the group INI name is always rebuilt, using the same insertion
        ' before each dot.
        Me.sGroupIniFileName = Replace(csLocalIniFileName, ".", Me.sPostFixGroup & ".",,, CompareMethod.Text)
        Me.sPartnerIniFileName = "Partner" & Me.sReplaceStringPartner & csINIExtension
        ' This replaces the CompleteGroupPath value read from the INI above. The group directory
        ' comes from GetGroupDirectory, based on the group root and the course environment.
        Me.sCompleteGroupPath = Me.GetGroupDirectory(sGroupPathRoot, sCourseEnvironment)
        WriteErrorLogEntry(Me.sCompleteGroupPath, "sCompleteGroupPath", "Start")
        ' The group INI, partner INI and transfer folder all hang off the final group path, so
        ' they must be built after it.
        Me.sCompleteGroupPathService = Me.sCompleteGroupPath & sDirService & Me.sPostFixGroup & "\"
        Me.sGroupIniFile = Me.sCompleteGroupPathService & Me.sGroupIniFileName
        Me.sPartnerIniFile = Me.sCompleteGroupPathService & Me.sPartnerIniFileName
        Me.sCompleteGroupPathTransfer = Me.sCompleteGroupPath & csDirTransfer
        DebugMsgBox("New GroupINIFile " & Me.sGroupIniFile, 9)

        ' The results and participant INI files are joined directly to the tutoring data path,
        ' which therefore needs a trailing separator.
        Me.sResultsIniFile = Me.sTutoringDataPath & csResultsIniFileName
        sParticipantIniFile = sTutoringDataPath & csParticipantIniFileName


    End Sub

    ''' <summary>
    ''' Reads the "Pruefungen" section into check and force flags. In this method every Check and
    ''' Strict key defaults to "Y" and every Force key defaults to "N".
    ''' </summary>
    Private Sub ReadChecks(psUseINIFile As String)

        bCheckAdditional = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckAdditional", "Y", psUseINIFile))
        ' The INI key is "StrictCheckAdditional", while the field is bCheckAdditionalStrict.
        bCheckAdditionalStrict = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "StrictCheckAdditional", "Y", psUseINIFile))		'type="bool" value="1" restrict="true"  Check for whether additional parts exit
        bCheckAuthor = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckAuthor", "Y", psUseINIFile))							'RE partnr = ^[mMnNoOsS][0-9][0-9][0-9]-[0-9][0-9]$  or just ^[0-9][0-9][0-9][0-9]$
        bCheckAuthorGroup = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckAuthorGroup", "Y", psUseINIFile))					'RE partnr = ^[mMnNoOsS][0-9][0-9][0-9]-[0-9][0-9]$  or just ^[0-9][0-9][0-9][0-9]$
        bCheckMagicNumber = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckMagicNumber", "Y", psUseINIFile))
        bCheckCopy = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckCopy", "Y", psUseINIFile))
        bCheckNoDerivedParts = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckNoDerivedParts", "Y", psUseINIFile))
        bCheckVendor = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckVendor", "Y", psUseINIFile))

        bCheckTemplatesPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckTemplatesPath", "Y", psUseINIFile))
        bForceTemplatesPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceTemplatesPath", "N", psUseINIFile))
        bCheckEmptyTemplates = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckEmptyTemplates", "Y", psUseINIFile))
        bForceEmptyTemplates = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceEmptyTemplates", "N", psUseINIFile))
        bCheckOldversions = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckOldversions", "Y", psUseINIFile))
        bForceOldversions = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceOldversions", "N", psUseINIFile))
        bCheckInventorUser = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckInventorUser", "Y", psUseINIFile))
        bForceInventorUser = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceInventorUser", "N", psUseINIFile))
        bCheckTemplates = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckTemplates", "Y", psUseINIFile))
        bForceTemplates = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceTemplates", "N", psUseINIFile))
        bCheckAuthorIDDefault = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckAuthorIDDefault", "Y", psUseINIFile))
        bForceAuthorIDDefault = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceAuthorIDDefault", "N", psUseINIFile))
        bCheckProjectCount = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckProjectCount", "Y", psUseINIFile))
        bCheckProjectStrict = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "StrictCheckProject", "Y", psUseINIFile))		'type="bool" value="1" restrict="true"  Check for whether additional parts exit
        bCheckGroup = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckGroup", "Y", psUseINIFile))
        bCheckProject = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckProject", "Y", psUseINIFile))
        bForceProject = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceProject", "N", psUseINIFile))
        bCheckProjectPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckProjectPath", "Y", psUseINIFile))
        bForceProjectPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceProjectPath", "N", psUseINIFile))
        bCheckWorkGroupPaths = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckWorkGroupPaths", "Y", psUseINIFile))
        bForceWorkGroupPaths = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceWorkGroupPaths", "N", psUseINIFile))
        bCheckStyles = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckStyles", "Y", psUseINIFile))
        bForceStyles = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceStyles", "N", psUseINIFile))
        bCheckContentCenterPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckContentCenterPath", "Y", psUseINIFile))
        bForceContentCenterPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceContentCenterPath", "N", psUseINIFile))
        bCheckFileInProjectPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckFileInProjectPath", "Y", psUseINIFile))
        bForceFileInProjectPath = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceFileInProjectPath", "N", psUseINIFile))

        bCheckItemTests = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckItemTests", "Y", psUseINIFile))
        bForceItemTests = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceItemTests", "N", psUseINIFile))
        bCheckGeometricErrors = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckGeometricErrors", "Y", psUseINIFile))
        bCheckComponentCheck = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckComponentCheck", "Y", psUseINIFile))
        bCheckComponent = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckComponent", "Y", psUseINIFile))
        bCheckConstraint = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckConstraint", "Y", psUseINIFile))
        bCheckConstruction = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckConstruction", "Y", psUseINIFile))
        bCheckPhysics = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckPhysics", "Y", psUseINIFile))
        bCheckColour = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckColour", "Y", psUseINIFile))
        bCheckGeometry = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckGeometry", "Y", psUseINIFile))
        bCheckParameter = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckParameter", "Y", psUseINIFile))

        bCheckPrevious = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckPrevious", "Y", psUseINIFile))

        bCheckCAD44Specific = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckCAD44Specific", "Y", psUseINIFile))
        ' The key is "CheckCAD44Origin". The flag is then ANDed with bCheckCAD44Specific, which is
        ' why that flag is read first. For example, CheckCAD44Origin=Y with CheckCAD44Specific=N
        ' gives False.
        bCheckOrigin = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckCAD44Origin", "Y", psUseINIFile))
        bCheckOrigin = bCheckOrigin And bCheckCAD44Specific
        bCheckLastProject = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckLastProject", "Y", psUseINIFile))
        ' Last-project checking is gated by the same specific-checks switch as the origin check.
        bCheckLastProject = bCheckLastProject And bCheckCAD44Specific

        bCheckDeterminedSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckDeterminedSketches", "Y", psUseINIFile))
        bForceDeterminedSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceDeterminedSketches", "N", psUseINIFile))
        bCheckDerivedParts = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckDerivedParts", "Y", psUseINIFile))
        bForceDerivedParts = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceDerivedParts", "N", psUseINIFile))
        bCheckConsumedSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckConsumedSketches", "Y", psUseINIFile))
        bForceConsumedSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceConsumedSketches", "N", psUseINIFile))
        bCheckUnknownStatusSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckUnknownStatusSketches", "Y", psUseINIFile))
        bForceUnknownStatusSketches = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceUnknownStatusSketches", "N", psUseINIFile))
        bCheckComponentReferences = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckComponentReferences", "Y", psUseINIFile))
        bForceComponentReferences = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceComponentReferences", "N", psUseINIFile))
        bCheckComponentChecked = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "CheckComponentChecked", "Y", psUseINIFile))
        bForceComponentChecked = CBool(INI_ReadBoolValueEnvironment("Pruefungen", "ForceComponentChecked", "N", psUseINIFile))

    End Sub


    ''' <summary>
    ''' Reads the "Arbeitsplatz" section. Unlike the other readers it uses INI_ReadBoolValue and
    ''' INI_ReadValue, and assigns the boolean results without CBool.
    ''' </summary>
    Sub ReadWorkPlace(psUseINIFile As String)

        bOpen2ExplorersCheck = INI_ReadBoolValue("Arbeitsplatz", "Open2ExplorersCheck", "N", psUseINIFile)			'Durch Funktion Check...(0) wird jews eingegebn Wert überprüft
        bUseTranslation = INI_ReadBoolValue("Arbeitsplatz", "UseTranslation", "Y", psUseINIFile)			'Durch Funktion Check...(0) wird jews eingegebn Wert überprüft
        iDebugLevel = CInt(INI_ReadValue("Arbeitsplatz", "DebugLevel", CStr(ciDebuglevel), psUseINIFile))
        bErrorLog = INI_ReadBoolValue("Arbeitsplatz", "ErrorLog", "Y", psUseINIFile)			'Durch Funktion Check...(0) wird jews eingegebn Wert überprüft
        iWaitForView = CInt(INI_ReadValue("Arbeitsplatz", "WaitForView", CStr(ciWaitForView), psUseINIFile))
        iWaitForExplorers = CInt(INI_ReadValue("Arbeitsplatz", "WaitForExplorers", CStr(ciWaitForExplorers), psUseINIFile))

    End Sub

    ''' <summary>
    ''' Returns whatever the environment variable named by csEnvUser holds; GetEnvironmentVariable
    ''' yields Nothing when the variable is not set.
    ''' </summary>
    Public Function GetComputerUser() As String

        GetComputerUser = System.Environment.GetEnvironmentVariable(csEnvUser)

    End Function

    ''' <summary>
    ''' Runs one test transfer for a communication key. It first asks isTransferDataRequired, using
    ''' the key's current mode. It then sends a mail if pbMail is set, otherwise an HTTP request if
    ''' pbRequest is set (pbMail wins if both are set), and otherwise an upload or download
    ''' depending on the key. The result is shown only in message boxes; the function returns True
    ''' on every path.
    ''' </summary>
    Function TestCommunicationChannel(psINIKey As String, psSubject As String, Optional pbMail As Boolean = False, Optional pbRequest As Boolean = False, Optional psEnvironment As String = "", Optional psINIFile As String = "") As Boolean
        Dim bMailResult, bUploadResult, bDownloadResult As Boolean

        ' When no transfer is needed for this key and mode, the test counts as passed without
        ' contacting anything.
        If isTransferDataRequired(psINIKey, getCommMode(psINIKey), bUpdateCAD44INI) = False Then
            CAD44MessageBox(GetText("No_Transfer_Data_Required", "Test bestanden", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Return True
        End If

        If pbMail Then
            ' translateMailer turns the key and its mode into the integer SendMail expects.
            bMailResult = SendMail(psSubject, "", translateMailer(psINIKey), psINIKey, psEnvironment, psINIFile)
            If bMailResult Then
                CAD44MessageBox(GetText("Upload_Finished_Mail", "Versenden der Mail erfolgreich abgeschlossen.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
        ElseIf pbRequest Then
            Dim sResult As String
            sResult = HTTPRequestSend(csCommStartup, "", "", "")
            ' The request counts as successful if csHTTPTestRequestOK occurs anywhere in the
            ' response text.
            bUploadResult = (sResult.IndexOf(csHTTPTestRequestOK) > -1)
            If (bUploadResult) Then
                CAD44MessageBox(GetText("Request_OK", "Die Anfrage konnte erfolgreich durchgeführt werden.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Else
                CAD44MessageBox(GetText("Request_NOT_OK", "Die Anfrage konnte nicht erfolgreich durchgeführt werden.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
        Else
            ' These keys are tested by uploading the local test file. The uploaded name carries a
            ' timestamp, for example "Test-<timestamp>" plus the part extension, so repeated tests
            ' do not overwrite each other.
            If areEqual(psINIKey, csCommTutorRequest) Or areEqual(psINIKey, csCommTutorConnect) Or areEqual(psINIKey, csCommReportTransfer) Or areEqual(psINIKey, csCommStartup) Or areEqual(psINIKey, csCommUploadINI) Then
                Dim sUploadFile As String
                sUploadFile = "Test-" & Timestamp() & csPartExtension
                bUploadResult = FileUpload(sHTHCAD44AppDataPath & csCommTestFile, sUploadFile, psINIKey, psEnvironment, psINIFile)
                If bUploadResult Then
                    CAD44MessageBox(GetText("Upload_Finished", "Hochladen der Datei " & sUploadFile & " abgeschlossen." & vbCrLf & "Bitte das Vorhandensein auf der Gegenseite überprüfen", sUploadFile, "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End If
            End If
            ' This is a separate If, not an ElseIf: download keys are tested independently of the
            ' upload list, and a key in neither list shows no message.
            If areEqual(psINIKey, csCommDownloadLink) Or areEqual(psINIKey, csCommCAD44INIUpdate) Or areEqual(psINIKey, csCommAdminMode) Then
                Dim sDownloadFile As String
                ' The download goes to the desktop, with "-" and a timestamp inserted before each
                ' dot of the test file name. For example, "test.txt" becomes
                ' "test-<timestamp>.txt".
                sDownloadFile = My.Computer.FileSystem.SpecialDirectories.Desktop & "\" & csCAD44TestFile.Replace(".", "-" & Timestamp() & ".")
                bDownloadResult = FileDownload(csCAD44TestFile, sDownloadFile, psINIKey, psEnvironment, psINIFile)
                If bDownloadResult Then
                    ' The success flag from FileDownload and the actual presence of the file are
                    ' checked separately, and each case gets its own message.
                    If My.Computer.FileSystem.FileExists(sDownloadFile) Then
                        CAD44MessageBox(GetText("Download_Finished", "Herunterladen der Datei " & sDownloadFile & " erfolgreich abgeschlossen.", sDownloadFile, "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Else
                        CAD44MessageBox(GetText("Download_Finished_Without_File", "Herunterladen der Datei " & sDownloadFile & " abgeschlossen." & vbCrLf & "Datei wurde nicht erstellt.", sDownloadFile, "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                End If
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Shows the message and details, writes them to the error log and sets the caller's result
    ''' flag to False through ByRef.
    ''' </summary>
    Sub ErrorMessage(ByRef pbResultState As Boolean, psMessage As String, Optional psDetails As String = "")

        CAD44MessageBox(psMessage & vbCrLf & vbCrLf & psDetails, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        ' Line breaks are flattened for the log entry only; psMessage is ByVal, so the caller's
        ' string is unchanged.
        psMessage = psMessage.Replace(vbCrLf, " ")
        If isEmpty(psDetails) Then
            WriteErrorLogEntry(psMessage, "", "")
        Else
            ' With details present, message and details are joined with "|>>|" in a single log
            ' line.
            WriteErrorLogEntry(psMessage & "|>>|" & psDetails, "", "")
        End If
        pbResultState = False

    End Sub

	''' <summary>
	''' Maps a communication key and its current mode to the number passed to SendMail. For example,
	''' the tutor-request key in mode 3 gives 1 and in mode 1 gives 3. Every combination not listed
	''' gives 0.
	''' </summary>
	Function translateMailer(psINIKey As String) As Integer

		Dim iCommMode As Integer
		iCommMode = getCommMode(psINIKey)

		If areEqual(psINIKey, csCommTutorRequest) And iCommMode = 2 Then
			Return 0						'2 create User Login Data Request
		ElseIf areEqual(psINIKey, csCommTutorRequest) And iCommMode = 3 Then
			Return 1						'3 make a submit
		ElseIf areEqual(psINIKey, csCommTutorRequest) And iCommMode = 1 Then
			Return 3						'1 send custom mail
		ElseIf areEqual(psINIKey, csCommReportTransfer) And iCommMode = 3 Then
			Return 0
		ElseIf areEqual(psINIKey, csCommReportTransfer) And iCommMode = 4 Then
			Return 1
		ElseIf areEqual(psINIKey, csCommStartup) And iCommMode = 1 Then
			Return 1
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Reports whether a key and mode need the mail protocol. The combinations are the same ones
	''' translateMailer distinguishes: tutor request in modes 1 to 3, report transfer in modes 3 and
	''' 4, and startup in mode 1.
	''' </summary>
	Function requireMailProtocol(psINIKey As String, piMode As Integer) As Boolean
		If areEqual(psINIKey, csCommTutorRequest) And (piMode = 3 Or piMode = 2 Or piMode = 1) Then
			Return True
		ElseIf areEqual(psINIKey, csCommReportTransfer) And (piMode = 4 Or piMode = 3) Then
			Return True
		ElseIf areEqual(psINIKey, csCommStartup) And piMode = 1 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Only the startup key in mode 3 needs the request protocol; every other combination returns
	''' False.
	''' </summary>
	Function requireRequestProtocol(psINIKey As String, piMode As Integer) As Boolean
		If areEqual(psINIKey, csCommStartup) And piMode = 3 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Returns the mode for a communication key. A non-negative iCommTestMode overrides every key;
	''' for example, a test mode of 2 makes every key report 2.
	''' </summary>
	Function getCommMode(psINIKey As String) As Integer

		If iCommTestMode > -1 Then
			Return iCommTestMode
		End If

		' Because of Option Compare Text, the key is matched here without regard to case. The
		' INI-update, download-link and upload-INI keys always map to 0, as do unknown keys.
		Select Case psINIKey
			Case csCommAdminMode
				Return iAdminMode
			Case csCommCAD44INIUpdate
				Return 0
			Case csCommDownloadLink
				Return 0
			Case csCommReportTransfer
				Return iReportTransferMode
			Case csCommStartup
				Return iStartupCommunicationMode
			Case csCommTutorConnect
				Return iTutorConnectMode
			Case csCommTutorRequest
				Return iTutorRequestMode
			Case csCommUploadINI
				Return 0
			Case Else
				Return 0
		End Select

	End Function

End Class


'<<<<<<<<<<<<<<<<<<<<<<<<< end of module Init cls >>>>>>>>>>>>>>>>>>>>>>>>>
