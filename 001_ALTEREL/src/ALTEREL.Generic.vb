Option Compare Text
Option Strict Off
Option Explicit On
Imports Inventor

Partial Public Class ALTEREL
    '##############Globals####################################################################

    '#### Secuence for the check, wether somewhere is Admin Drive ###############



    Private Sub Assembly(ByVal Occurrences As ComponentOccurrences, ByVal Level As Integer)
        ' Lists only the direct occurrences of the collection it is given, one message box per
        ' occurrence, showing its name, the internal name, revision ID, full file name and model
        ' geometry version of the document behind it.
        Dim Occurrence As ComponentOccurrence

        For Each Occurrence In Occurrences
            MsgBox(Occurrence.Name & vbCrLf & "InternalName: " & Occurrence.Definition.Document.InternalName & vbCrLf & csRevisionID & ": " & Occurrence.Definition.Document.RevisionId & vbCrLf & csFullFileName & ": " & Occurrence.Definition.Document.file.FullFileName & vbCrLf & "ModelGeometry: " & Occurrence.Definition.ModelGeometryVersion)
        Next
    End Sub

    ''' <summary>
    ''' Attaches to a running Inventor session and runs the occurrence listing on its active
    ''' document. GetActiveObject fails when no Inventor instance is registered. Assigning
    ''' ActiveDocument to an AssemblyDocument variable requires that the active document is an
    ''' assembly.
    ''' </summary>
    Public Sub AssemblySample()
        '####<summary>Each NativePart loops through all parts in an assembly</summary>
        'Get a reference to the running Inventor application and the active document.
        Dim invApp As Inventor.Application
        invApp = System.Runtime.InteropServices.Marshal.GetActiveObject("Inventor.Application")
        Dim oDoc As AssemblyDocument
        oDoc = invApp.ActiveDocument
        'this is only for assemblies
        Debug.Print(oDoc.DisplayName)
        Assembly(oDoc.ComponentDefinition.Occurrences, 1)
    End Sub

    ''' <summary>
    ''' Decides by the last three characters only, so a name such as "x.ipt" matches when
    ''' csInventorPartExtension holds those three characters. Under Option Compare Text, the Select
    ''' Case comparison ignores case.
    ''' </summary>
    Public Function isInventorFile(ByVal sFile As String) As Boolean
        Dim sExtension As String

        sExtension = Right(sFile, 3)
        Select Case sExtension
            Case csInventorPartExtension, csInventorAssemblyExtension, csInventorDrawingExtension
                isInventorFile = True
            Case Else
                isInventorFile = False
        End Select
    End Function
    ''' <summary>
    ''' Same three-character test as isInventorFile, restricted to the part extension.
    ''' </summary>
    Function isInventorPartFile(ByVal sFile As String) As Boolean
        Dim sExtension As String

        sExtension = Right(sFile, 3)
        Select Case sExtension
            Case csInventorPartExtension
                isInventorPartFile = True
            Case Else
                isInventorPartFile = False
        End Select
    End Function
    ''' <summary>
    ''' Same three-character test, restricted to the assembly extension.
    ''' </summary>
    Function isInventorAssemblyFile(ByVal sFile As String) As Boolean
        Dim sExtension As String

        sExtension = Right(sFile, 3)
        Select Case sExtension
            Case csInventorAssemblyExtension
                isInventorAssemblyFile = True
            Case Else
                isInventorAssemblyFile = False
        End Select
    End Function
    ''' <summary>
    ''' Counts parts and assemblies as construction files. Drawings are excluded, unlike in
    ''' isInventorFile.
    ''' </summary>
    Function isInventorConstructionFile(ByVal sFile As String) As Boolean
        Dim sExtension As String

        sExtension = Right(sFile, 3)
        Select Case sExtension
            Case csInventorPartExtension, csInventorAssemblyExtension
                isInventorConstructionFile = True
            Case Else
                isInventorConstructionFile = False
        End Select
    End Function
    Public Function isExcelFile(ByVal psFile As String) As Boolean
        ' The name is lowercased before the EndsWith checks, so the extension constants must be
        ' lowercase to match. EndsWith itself is case-sensitive.
        psFile = psFile.ToLower
        'is called for ANY file!!!
        If psFile.EndsWith(csExcel2007Extension) Then Return True                 'Excel 2003
        If psFile.EndsWith(csExcelExtension) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Decides whether the files of an INI section belong to the requested type. The section's
    ''' "Type" key defaults to "C". The result is true when the types are equal, when the pair is
    ''' S/E or E/S, or when the section type is C. For example, psType "S" with section type "E"
    ''' gives True, while psType "S" with section type "X" gives False.
    ''' </summary>
    Public Function SameDirectory(ByVal psSection As String, ByVal psType As String) As Boolean
        Dim bLocalFiles As Boolean = False
        Dim sSectionType As String = INI_ReadValue(psSection, "Type", "C", sGeneralIniFile)

        bLocalFiles = bLocalFiles Or areEqual(psType, sSectionType)
        bLocalFiles = bLocalFiles Or areEqual(psType, "S") And areEqual("E", sSectionType)
        bLocalFiles = bLocalFiles Or areEqual(psType, "E") And areEqual("S", sSectionType)
        bLocalFiles = bLocalFiles Or areEqual("C", sSectionType)

        Return bLocalFiles

    End Function

    ''' <summary>
    ''' Appends file names to asFileList, continuing at iFileListCount, which is never reset here.
    ''' The array must therefore already have room for every entry added. Nothing is added unless
    ''' SameDirectory accepts the section for sType.
    ''' </summary>
    Public Sub GetIniSectionFiles(ByVal sSection As String, ByVal sPath As String, ByVal sType As String)
        Dim sRead As String

        If SameDirectory(sSection, sType) Then
            ' The shared counter iIniKeyCount is reset before the loop, which calls
            ' GetNewFileIniValue with the same arguments until it returns csNone.
            iIniKeyCount = 0
            sRead = GetNewFileIniValue(sSection, "")

            While sRead <> csNone
                Dim sInventoryFiles As String()
                Dim iMaxUB As Integer

                ' Each value may hold two names separated by ":". Both are stored, each prefixed
                ' with sPath, lowercased, and with the first-name placeholder replaced by
                ' sFirstName. Parts after the second are ignored.
                sInventoryFiles = sRead.Split(":")
                iMaxUB = sInventoryFiles.GetUpperBound(0)
                If iMaxUB > -1 Then
                    asFileList(iFileListCount) = LCase(sPath & Replace(sInventoryFiles(0), sReplaceStringFirstName, sFirstName))
                    ' accept some mistakes in xxx.iam.ipt files
                    iFileListCount += 1
                End If
                If iMaxUB > 0 Then
                    asFileList(iFileListCount) = LCase(sPath & Replace(sInventoryFiles(1), sReplaceStringFirstName, sFirstName))
                    iFileListCount += 1
                End If
                sRead = GetNewFileIniValue(sSection, "")
            End While
        End If
    End Sub

    ''' <summary>
    ''' A stored magic number that is missing or 0 always fails. A nonzero value that differs from
    ''' the recalculated one fails only when bCheckMagicNumber is set. Otherwise the check passes.
    ''' </summary>
    Public Function CheckMagicNumber(Optional ByVal psCourseID As String = "") As Boolean
        Dim iMagicNumber As Integer
        iMagicNumber = INI_ReadValue("Intern", "Magic_Number", 0, sUserIniFile)
        If iMagicNumber = 0 Then Return False
        If Not iMagicNumber = CalcMagicNumber(psCourseID) Then
            If bCheckMagicNumber Then Return False      'only if implemented (= True)
            ' if student changes files in CrTr file (= Erteilte) then rebuilt false Magic_Number, but the
            ' file is not found by ALTEREL and additions in CrTr are not detected. So this is a protection
            ' mechanism. But this protection mechanism is not perfect until iMagicNumber is checked 
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the [Intern] MasterIni switch from the general INI, with "N" as the default.
    ''' </summary>
    Public Function UseMasterIni() As Boolean
        Return INI_ReadBoolValue("Intern", "MasterIni", "N", sGeneralIniFile)
    End Function

    ''' <summary>
    ''' Appending a comma guarantees that IndexOf finds one, so the result is the text before the
    ''' first comma. For example, "Part1,folder" gives "Part1", "Part1" gives "Part1", and an empty
    ''' property gives "".
    ''' </summary>
    Public Function TruncateProp(ByVal sFile As String, ByVal sProp As String, Optional ByVal sType As String = "") As String
        Dim s As String

        s = GetProp(sFile, sProp, sType, True) & ","   'for trim accidently included folder
        Return Left(s, s.IndexOf(","))          'in old wrong strings
    End Function

    ''' <summary>
    ''' Same first-comma cut as TruncateProp, but the value comes from GetPropReadOnly.
    ''' </summary>
    Public Function TruncatePropReadOnly(ByVal sFile As String, ByVal sProp As String, Optional ByVal sType As String = "") As String
        Dim s As String

        s = GetPropReadOnly(sFile, sProp, sType) & ","   'for trim accidently included folder
        Return Left(s, s.IndexOf(","))          'in old wrong strings
    End Function

    ''' <summary>
    ''' Replaces the three project tokens with String.Replace, which is case-sensitive, and then
    ''' applies the user placeholders.
    ''' </summary>
    Public Function ReplaceProjectArg(ByVal psProjectArg As String, ByVal psPath As String, ByVal psCycle As String, ByVal psProject As String) As String
        Dim s As String

        s = psProjectArg.Replace("%ProjectPath%", psPath)
        s = s.Replace("%Project%", psProject)
        s = s.Replace("%ProjectCycle%", psCycle)
        s = ReplaceUserPlaceholders(s)
        Return s

    End Function
#Region "Text handling and code-decode modul"        '#################################################################################
    ''' <summary>
    ''' The sentinel default "None_None" separates a missing [Texte] key from an empty one. A
    ''' missing key logs an entry and falls back to psDefaultText before the replacements run.
    ''' </summary>
    Public Function GetText(ByVal psKey As String, ByVal psDefaultText As String, Optional ByVal psReplace1 As String = "", Optional ByVal psReplace2 As String = "", Optional ByVal psReplace3 As String = "") As String
        Dim s As String = INI_ReadValue("Texte", psKey, "None_None", sGeneralIniFile)
        If areEqual(s, "None_None") Then
            s = psDefaultText
            WriteErrorLogEntry("TextTemplate " & psKey & " not found.", "", "")
        End If
        Return GetTextReplace(s, psReplace1, psReplace2, psReplace3)
    End Function
    ''' <summary>
    ''' Reads the text from the participant INI and passes psDefaultText straight through as the INI
    ''' default, so a missing key is not logged here.
    ''' </summary>
    Public Function GetTextUser(ByVal psKey As String, ByVal psDefaultText As String, Optional ByVal psReplace1 As String = "", Optional ByVal psReplace2 As String = "", Optional ByVal psReplace3 As String = "") As String
        Return GetTextReplace(INI_ReadValue("Texte", psKey, psDefaultText, sUserIniFile), psReplace1, psReplace2, psReplace3)
    End Function
    ''' <summary>
    ''' Order matters here. "%File%%ReplaceN%" is first widened to
    ''' "%TT%%Display%%ReplaceN%%TT%%End%". Then every "%Display%%ReplaceN%" becomes the value
    ''' framed by blank lines, and leftover "%Display%" tokens are dropped. For example, "Datei
    ''' %File%%Replace1%" with "a.ipt" becomes "Datei %TT%", a blank line, "a.ipt", a blank line,
    ''' then "%TT%%End%". %TT% and %End% stay in the result. All replacements ignore case.
    ''' </summary>
    Public Function GetTextReplace(ByVal psIniValue As String, ByVal psReplace1 As String, ByVal psReplace2 As String, ByVal psReplace3 As String) As String
        Dim s As String = psIniValue
        s = Replace(s, "%File%" & "%Replace1%", "%TT%" & "%Display%" & "%Replace1%" & "%TT%" & "%End%", , , CompareMethod.Text)   'true if file is included in file name
        s = Replace(s, "%File%" & "%Replace2%", "%TT%" & "%Display%" & "%Replace2%" & "%TT%" & "%End%", , , CompareMethod.Text)   'true if file is included in file name
        s = Replace(s, "%File%" & "%Replace3%", "%TT%" & "%Display%" & "%Replace3%" & "%TT%" & "%End%", , , CompareMethod.Text)   'true if file is included in file name

        s = Replace(s, "%Display%" & "%Replace1%", vbCrLf & vbCrLf & psReplace1 & vbCrLf & vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%Display%" & "%Replace2%", vbCrLf & vbCrLf & psReplace2 & vbCrLf & vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%Display%" & "%Replace3%", vbCrLf & vbCrLf & psReplace3 & vbCrLf & vbCrLf, , , CompareMethod.Text)
        ' The replacement arguments are evaluated before Replace runs, so CourseID and
        ' ShortCourseID are called on every call, whether or not the tokens occur.
        s = Replace(s, "%Display%" & "%ALTEREL-ID%", vbCrLf & vbCrLf & CourseID("", "", "", "", "") & vbCrLf & vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%Display%" & "%KursID%", vbCrLf & vbCrLf & ShortCourseID("", "", "", "") & vbCrLf & vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%Display%", "", , , CompareMethod.Text)

        s = Replace(s, "%Replace1%", psReplace1, , , CompareMethod.Text)
        s = Replace(s, "%Replace2%", psReplace2, , , CompareMethod.Text)
        s = Replace(s, "%Replace3%", psReplace3, , , CompareMethod.Text)
        s = Replace(s, "%LineFeed%", vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%Paragraph%", vbCrLf & vbCrLf, , , CompareMethod.Text)
        s = Replace(s, "%ALTEREL-ID%", CourseID("", "", "", "", ""), , , CompareMethod.Text)
        s = Replace(s, "%KursID%", ShortCourseID("", "", "", ""), , , CompareMethod.Text)
        s = Replace(s, "%Blank%", " ", , , CompareMethod.Text)
        s = Replace(s, "%Empty%", "", , , CompareMethod.Text)
        ' User placeholders are replaced last, after all fixed tokens have been resolved.
        s = ReplaceUserPlaceholders(s)

        Return s
    End Function

    'deprecated
    Public Function AppendText(ByVal sAppend As String, ByVal sKey As String, ByVal sDefault As String, Optional ByVal sReplace1 As String = "", Optional ByVal sReplace2 As String = "")
        ' An empty sAppend, or one starting with "*", is discarded and only the looked-up text is
        ' returned. Otherwise the text is added on a new line.
        If isEmpty(sAppend) Or sAppend.StartsWith("*") Then
            AppendText = GetText(sKey, sDefault, sReplace1, sReplace2)
        Else
            AppendText = sAppend & vbCrLf & GetText(sKey, sDefault, sReplace1, sReplace2)
        End If

    End Function

#End Region
    'deprecated in CAD44V40.55
    Public Sub PreambleGroupUserSection(Optional pbTransfer As Boolean = False, Optional psMessage As String = "")
        ' Writes the participant's user name, first name, level and both data-consent flags to the
        ' reporting file. It signs the file with a transfer only when pbTransfer is set, using a
        ' default message when none is given.
        If isEmpty(psMessage) Then psMessage = "Teilnehmerdaten geändert"
        DebugMsgBox("PreambleGroupUserSection: sReportimgFile: " & sReportingFile, 3)
        REPORTING_WriteValue(csUserName, sUserName, False, "", "", "")
        REPORTING_WriteValue("Vorname", sFirstName, False, "", "", "")
        REPORTING_WriteValue("Level", iLevel, False, "", "", "")
        REPORTING_WriteValue("DatenProtokollieren", bUserRecordingData, False, "", "", "")
        REPORTING_WriteValue("DatenTeilen", bUserSharingData, False, "", "", "")
        If pbTransfer Then SignReportingFileWithTransfer("", psMessage)
    End Sub
    ''' <summary>
    ''' Returns a value from 0 to ciLevenshteinThreshold - 1. A hit on iExcept is shifted by 5
    ''' modulo the threshold. The default iExcept equals the threshold itself, which the formula
    ''' never produces, so by default no value is excluded.
    ''' </summary>
    Private Function RandomDigit(Optional ByVal iExcept As Integer = ciLevenshteinThreshold) As Integer
        Dim iDigit As Integer
        iDigit = Math.Floor(ciLevenshteinThreshold * Rnd())
        If iDigit = iExcept Then iDigit = (iDigit + 5) Mod ciLevenshteinThreshold
        Return iDigit
    End Function
    ''' <summary>
    ''' Builds a digit string in three steps: iCode - 2 random digits, then a marker digit, then a
    ''' check digit. The marker digit is iCode when bCodeYes is set, and otherwise a random digit
    ''' other than iCode. iNumber accumulates the same digits in base ciLevenshteinThreshold, and
    ''' the check digit is that number modulo iModul.
    ''' </summary>
    Private Function BoolCodedNumber(iDigits As Integer, iCode As Integer, Optional bCodeYes As Boolean = False, Optional iModul As Integer = 5) As String
        'code is 0 O.K., 1 Boolean false
        Dim iRandDigit As Integer
        Dim sReturn As String = ""

        ' Seeds the generator with the seconds since tStartUnix, which SetDefaults sets to the
        ' Unix epoch in UTC.
        Randomize((DateTime.UtcNow - tStartUnix).TotalSeconds)
        Dim iNumber As Integer
        ' random sequence 

        For i = 1 To iCode - 2                  'first generate random sequence with code != 0
            iRandDigit = RandomDigit()
            iNumber = iNumber * ciLevenshteinThreshold + iRandDigit
            sReturn = sReturn & iRandDigit.ToString
        Next
        If bCodeYes Then                        'last digit of digit sequence
            iNumber = iNumber * ciLevenshteinThreshold + iCode
            sReturn = sReturn & iCode.ToString
        Else
            iRandDigit = RandomDigit(iCode)
            iNumber = iNumber * ciLevenshteinThreshold + iRandDigit
            sReturn = sReturn & iRandDigit.ToString
        End If
        iNumber = iNumber Mod iModul
        sReturn = sReturn & iNumber.ToString
        Return sReturn
    End Function
    ''' <summary>
    ''' Splits the number into a quotient and a last place by ciLevenshteinThreshold. The last place
    ''' must equal quotient Mod iModul, otherwise the result is -1. The result is then 0 when the
    ''' quotient's own last place equals iCode, and 1 when it does not.
    ''' </summary>
    Private Function BoolDecodedValue(strCodeNumber As String, iCode As Integer, Optional iModul As Integer = 5) As Integer
        ' returns 0 O.K. Code is O.K.
        ' 1 O.K. Code is removed
        ' -1 Code NOT O.K.
        Dim iNumber As Integer
        Dim iCodeTimesTen As Integer
        Dim iCodedNumber As Integer

        iNumber = CInt(strCodeNumber)
        iCodeTimesTen = iNumber \ ciLevenshteinThreshold
        iCodedNumber = iNumber - iCodeTimesTen * ciLevenshteinThreshold

        If iCodedNumber = iCodeTimesTen Mod iModul Then '####check=0 ok calculation
            If iCode = iCodeTimesTen Mod ciLevenshteinThreshold Then
                Return 0
            Else
                Return 1
            End If
        Else
            Return -1
        End If

    End Function
#Region "Magic Numbers - CAD44ID - CAD44Code- Admin etc."    '###########################################################################
    ''' <summary>
    ''' Magic number over the keys of the participant INI's [Erteilte] section.
    ''' </summary>
    Public Function CalcMagicNumber(Optional ByVal psCourseID As String = "") As Integer
        Return CalcMagicNumberSection("Erteilte", sUserIniFile, psCourseID)
        'GTX Tutor needs in Crtr of Group file Courseanalyse this function too!!!! Different file, but same algorithm
    End Function

    ''' <summary>
    ''' Starts at csMagicNumber. For every key it adds (character code + 2) * 5 per character, and
    ''' it adds the course ID again with each character weighted by its position. For example, a
    ''' single key "A" with course ID "K" gives csMagicNumber + 67*5 + 78*1 = csMagicNumber + 413. A
    ''' section without keys returns csMagicNumber unchanged.
    ''' </summary>
    Public Function CalcMagicNumberSection(ByVal psSection As String, ByVal psFile As String, Optional ByVal psCourseID As String = "") As Integer
        If isEmpty(psCourseID) Then psCourseID = CourseID("", "", "", "", "")
        Dim iMagicNumber As Integer = csMagicNumber
        Dim sKeys() As String
        sKeys = INI_ReadSectionKeys(psSection, psFile)
        Dim i As Integer
        Dim ikey As Integer
        For i = 0 To sKeys.GetUpperBound(0)
            For ikey = 1 To Len(sKeys(i))
                iMagicNumber = iMagicNumber + (Asc(Mid(sKeys(i), ikey, 1)) + 2) * 5
            Next
            For ikey = 1 To Len(psCourseID)
                iMagicNumber = iMagicNumber + (Asc(Mid(psCourseID, ikey, 1)) + 3) * ikey
            Next
        Next
        Return iMagicNumber

    End Function
    ''' <summary>
    ''' Wraps the password in fixed words and sums (character code + 2) * 5 over the whole phrase.
    ''' The result therefore depends on the characters, not on their order.
    ''' </summary>
    Public Function CalcPasswordHash(ByVal psPassword As String) As Integer
        Dim iMagicNumber As Integer = csMagicNumber
        Dim sPasswordPhrase As String
        ' add a password hash = big number
        sPasswordPhrase = "SatzdesPythagoras" & psPassword & "FermatsLetzterSatz"
        Dim ikey As Integer
        For ikey = 1 To Len(sPasswordPhrase)
            iMagicNumber = iMagicNumber + (Asc(Mid(sPasswordPhrase, ikey, 1)) + 2) * 5
        Next
        Return iMagicNumber
    End Function
    ' generate ALTEREL FingerPrint
    Public Function CalcFingerPrint(ByVal psFileInternalName As String, ByVal psUserID As String) As String
        ' sDebugProcedure and sDebugPlace record the current step, so that ExecptionMesageBox can
        ' report where a failure happened.
        sDebugProcedure = "CalcFingerPrint"
        sDebugPlace = "Start"
        psUserID = psUserID.ToLower
        CalcFingerPrint = ""

        Dim intMagicNumber As Long
        Try
            intMagicNumber = csMagicNumber
            intMagicNumber = intMagicNumber + 5

            sDebugPlace = "strTmp"
            ' The user ID is lowercased first. It replaces every "-" in the internal name and is
            ' also appended. For example, "{ab-c}" with user "u" becomes "{abuc}u".
            Dim strTmp As String = psFileInternalName.Replace("-", psUserID) & psUserID
            sDebugPlace = "loop"
            Dim i As Integer
            For i = 1 To Len(strTmp)
                ' Position-weighted sum, starting at csMagicNumber + 5 and held in a Long: each
                ' character adds (code + 3) * its 1-based index.
                intMagicNumber = intMagicNumber + (Asc(Mid(strTmp, i, 1)) + 3) * i
            Next
            sDebugPlace = "strTmp = intTmp"
            strTmp = intMagicNumber

            sDebugPlace = "Return"
            ' The sum is inserted before each "}" of the unchanged internal name, so "{ab-c}"
            ' becomes "{ab-c-N}", where N is the sum. Any exception produces "".
            Return psFileInternalName.Replace("}", "-" & strTmp & "}")
        Catch ex As Exception
            ExecptionMesageBox(ex.ToString, "1")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Recalculates the fingerprint for the given internal name and user, and compares it with the
    ''' one supplied.
    ''' </summary>
    Public Function isCalcFingerPrintOK(ByVal psFileInternalName As String, ByVal psUserID As String, ByVal psFingerprint As String) As Boolean
        sDebugProcedure = "isCalcFingerPrintOK"
        sDebugPlace = "Start"

        Return areEqual(CalcFingerPrint(psFileInternalName, psUserID), psFingerprint)
    End Function
    Public Function isCalcFingerPrintFromFileOK(ByVal psFileName As String, ByVal psUserID As String, ByVal psFingerprint As String) As Boolean
        sDebugProcedure = "isCalcFingerPrintFromFileOK"
        sDebugPlace = "Start"

        ' Reads the internal name from the file and then compares as isCalcFingerPrintOK does.
        Dim sInternalName As String = GetProp(psFileName, csInternalName, "", True)
        psUserID = psUserID.ToLower
        Return areEqual(CalcFingerPrint(sInternalName, psUserID), psFingerprint)
    End Function
    ''' <summary>
    ''' Everything comes from the file's own properties: internal name, ID and stored fingerprint. A
    ''' file is valid when the stored fingerprint matches the one recalculated from its own ID.
    ''' </summary>
    Public Function isFileFingerPrintValid(ByVal psFileName As String) As Boolean
        sDebugProcedure = "isFileFingerPrintValid"
        sDebugPlace = "Start"
        Dim sInternalName As String = GetProp(psFileName, csInternalName, "", True)
        Dim sUserID As String = GetProp(psFileName, csCAD44ID, "", True)
        Dim sFingerPrint As String = CalcFingerPrint(sInternalName, sUserID)
        Dim sProperty As String = GetProp(psFileName, csFingerPrintFile, "", True)

        Return areEqual(sFingerPrint, sProperty)
    End Function
    ''' <summary>
    ''' Without psUserID, the file's own ID property is used. WriteAdminFile passes TutorAdminID
    ''' instead, which is the value isAdminMode checks against.
    ''' </summary>
    Public Sub WriteFingerPrint(ByVal psFileName As String, Optional psUserID As String = "")
        If isEmpty(psUserID) Then psUserID = GetProp(psFileName, csCAD44ID, "", True)
        Dim sInternalName As String = GetProp(psFileName, csInternalName, "", True)
        Dim sFingerPrint As String = CalcFingerPrint(sInternalName, psUserID)
        SetProp(psFileName, csFingerPrintFile, sFingerPrint)

    End Sub

#End Region
#Region "Administrator Functions"

    ''' <summary>
    ''' The constructor calls this once with pbPathsSet True. An add-in caller is always treated as
    ''' mode 0. Modes 0 and 1 look for the admin check file on drive letters. Modes 2 to 5 rely on a
    ''' time-limited admin INI. Any other mode gives False.
    ''' </summary>
    Public Function isAdminMode(Optional pbPathsSet As Boolean = True) As Boolean
        Dim iMode As Integer = iAdminMode
        If bCallerIsAddin Then iMode = 0
        Select Case iMode
            Case 0, 1
                If Not pbPathsSet Then
                    ' Without set paths, fixed fallbacks are used so that the drive comparison
                    ' below has letters to compare against.
                    sCompleteGroupPath = "T:\alterel\"        'for first initialisation as a fallback
                    sCompleteHomePath = csCompleteHomePath
                End If
                ' Tries each character code from 64 to 90 as a drive letter in csAdminCheckFile.
                ' Drives that carry the home or group path are skipped.
                For ClassNameChar As Integer = 64 To 90
                    Dim sAdminCheckPath As String = csAdminCheckFile.Replace("%Drive%", ChrW(ClassNameChar) & ":")
                    If My.Computer.FileSystem.FileExists(sAdminCheckPath) Then
                        'testt duplicates Drive
                        If Not (areEqual(ChrW(ClassNameChar), Left(sCompleteHomePath.ToUpper, 1)) Or areEqual(ChrW(ClassNameChar), Left(sCompleteGroupPath.ToUpper, 1))) Then
                            ' In mode 0, or in mode 1 before the paths are set, the presence of
                            ' the file is enough. Mode 1 also requires a listed tutor and a valid
                            ' fingerprint.
                            If iMode = 1 And pbPathsSet Then
                                Dim sTutor As String
                                Try
                                    sTutor = GetProp(sAdminCheckPath, csCAD44ID, "", True)
                                Catch
                                    Return False
                                End Try
                                ' asTutors column 1 holds the tutor ID and column 2 its status.
                                ' The first matching tutor whose status is not OK ends the search
                                ' with False. A fingerprint mismatch moves on to the next drive.
                                For i = 0 To asTutors.GetUpperBound(0)
                                    If areEqual(asTutors(i, 1), sTutor) Then
                                        If areEqual(asTutors(i, 2), csOK) Then
                                            If isCalcFingerPrintFromFileOK(sAdminCheckPath, TutorAdminID(sTutor, sKurs), GetProp(sAdminCheckPath, csFingerPrintFile, "", True)) Then Return True
                                        Else
                                            Return False            'this tutor not active
                                        End If
                                    End If
                                Next
                            Else
                                Return True
                            End If
                        End If

                    End If
                Next
                Return False
            Case 2 To 5
                ' The admin INI stores "Till" as Unix seconds and "HASH" as CalcPasswordHash of
                ' that number. Admin mode holds only while the hash matches and the current UTC
                ' seconds are below Till.
                If My.Computer.FileSystem.FileExists(sAdminDataPath & csAdminModeINIFileName) Then
                    Dim iTime As Integer = INI_ReadValue("AdminMode", "Till", "0", sAdminDataPath & csAdminModeINIFileName)
                    Dim sHash As String = INI_ReadValue("AdminMode", "HASH", "0", sAdminDataPath & csAdminModeINIFileName)
                    If areEqual(sHash, CalcPasswordHash(iTime)) Then
                        If iTime > (DateTime.UtcNow - tStartUnix).TotalSeconds Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select

    End Function
    ''' <summary>
    ''' Stamps an existing check file with the tutor ID and its fingerprint, in the form isAdminMode
    ''' expects for mode 1. A missing file shows a message and returns False.
    ''' </summary>
    Public Function WriteAdminFile(ByVal psTutor As String, ByVal psDrive As String) As Boolean
        Dim sAdminCheckPath As String = csAdminCheckFile.Replace("%Drive%", psDrive)
        If My.Computer.FileSystem.FileExists(sAdminCheckPath) Then
            SetProp(sAdminCheckPath, csCAD44ID, psTutor)
            WriteFingerPrint(sAdminCheckPath, TutorAdminID(psTutor, sKurs))
        Else
            CAD44MessageBox("Die Datei " & vbCrLf & vbCrLf & sAdminCheckPath & vbCrLf & vbCrLf & "existiert nicht", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Tutor ID and course are concatenated and lowercased. For example, "Tut" and "K1" give
    ''' "tutk1".
    ''' </summary>
    Public Function TutorAdminID(ByVal psTutor As String, ByVal psCourse As String) As String
        Dim s As String
        s = psTutor & psCourse
        Return s.ToLower
    End Function
#End Region
    ''' <summary>
    ''' Uses the instance lists asPossibleCertificates and asCertificates, and passes sParticipant
    ''' through.
    ''' </summary>
    Public Function ParticipantLevel(ByVal sPartner As String, ByVal iParticipantLevel As Integer, ByVal iScoringValue As Integer, ByRef iParticipantScore As Integer, ByVal psResultsIniFile As String, Optional ByVal sParticipant As String = "") As String
        Return ParticipantLevel(sPartner, iParticipantLevel, iScoringValue, iParticipantScore, psResultsIniFile, asPossibleCertificates, asCertificates, sParticipant)
    End Function
    ''' <summary>
    ''' Builds a line of symbols, one per possible certificate, and sets iParticipantScore from how
    ''' many required certificates were earned. Without sParticipant, the status comes from
    ''' [Erteilte] in the participant INI. With it, the status comes from that participant's section
    ''' in psResultsIniFile. A missing status counts as "KO".
    ''' </summary>
    Public Function ParticipantLevel(ByVal sPartner As String, ByVal iParticipantLevel As Integer, ByVal iScoringValue As Integer, ByRef iParticipantScore As Integer, ByVal psResultsIniFile As String, ByVal pasPossibleCertificates() As String, ByVal pasCertificates() As String, ByVal sParticipant As String) As String
        'Return string "Partner:    ■○□○○○" for Participant level check under sPartner
        Dim sCertificate As String
        Dim sCertificateStatus As String
        Dim sPreviousCertifcate As String = "."
        Dim sResult As String
        Dim iCertificateEarned As Integer = 0

        sResult = sPartner & ":    "

        For iCert = 0 To pasPossibleCertificates.GetUpperBound(0)
            sCertificate = pasPossibleCertificates(iCert).Replace("%Partner%", sPartner)
            If isEmpty(sParticipant) Then
                sCertificateStatus = INI_ReadValue("Erteilte", sCertificate, "KO", sUserIniFile)
            Else
                sCertificateStatus = INI_ReadValue(sParticipant, sCertificate, "KO", psResultsIniFile)
            End If
            sCertificateStatus = Left(sCertificateStatus, 2)
            ' Inserts " | " whenever the part up to and including the first dot changes. For
            ' example, after "A.1", "A.2" stays in the group and "B.1" opens a new one. The
            ' starting value "." puts a separator before the first entry unless that name starts
            ' with a dot.
            If Not sCertificate.StartsWith(Left(sPreviousCertifcate, sPreviousCertifcate.IndexOf(".") + 1)) Then
                sResult = sResult & " | "
            End If
            Dim i As Integer
            i = Array.IndexOf(pasCertificates, sCertificate)
            ' abCertificateLevels decides whether a certificate is required at the participant's
            ' level. Required ones show filled or empty squares and are counted. Optional ones
            ' appear as diamonds only when bShowOptionalCertificates is set, and are never
            ' counted.
            If abCertificateLevels(Array.IndexOf(pasCertificates, sCertificate), iParticipantLevel - 1) Then
                If areEqual(sCertificateStatus, csOK) Then
                    sResult = sResult & "■"
                    iCertificateEarned = iCertificateEarned + 1
                Else
                    sResult = sResult & "○"
                End If
            Else
                If bShowOptionalCertificates Then
                    If areEqual(sCertificateStatus, csOK) Then
                        sResult = sResult & "◆"       'black diamond
                    Else
                        sResult = sResult & "◇"       'white diamond
                    End If
                End If
            End If
            sPreviousCertifcate = sCertificate
        Next

        ' Scores by how far the earned count falls short of iScoringValue. With iScoringValue 5:
        ' earning 5 gives 2, 7 gives 1, 9 gives 0, 2 gives 3, and 0 gives 4.
        Select Case iScoringValue - iCertificateEarned
            Case -1, 0, 1
                iParticipantScore = 2
            Case -2, -3
                iParticipantScore = 1
            Case 2, 3
                iParticipantScore = 3
            Case < 0
                iParticipantScore = 0
            Case Else
                iParticipantScore = 4
        End Select

        ParticipantLevel = sResult
    End Function
    ''' <summary>
    ''' Returns the trimmed, lowercased property through sResult. For the hidden ID, it is correct
    ''' when it equals the user name or csDefaultCode. For any other kind, it must equal
    ''' csCAD44CodeLCase.
    ''' </summary>
    Public Function CorrectHiddenValue(ByVal sFile As String, ByRef sResult As String, ByVal sKind As String) As Boolean
        'sKind is 'CAD44ID' or 'versteckte-ID'
        sResult = LCase(GetProp(sFile, sKind, "", True))
        sResult = sResult.Trim
        If areEqual(sKind, csHiddenID) Then
            Return areEqual(sUserName, sResult) Or areEqual(csDefaultCode, sResult)
        Else
            Return areEqual(csCAD44CodeLCase, sResult)
        End If
    End Function


    ''' <summary>
    ''' An empty environment marks the instance inactive and returns "". Otherwise the first
    ''' parameter of the environment's [Kursumgebungen] entry is the directory pattern. An empty
    ''' pattern returns psGroupPath unchanged. Otherwise the root token is replaced by psGroupPath
    ''' and the user placeholders are applied, which is why the constructor reads the placeholders
    ''' first.
    ''' </summary>
    Public Function GetGroupDirectory(ByVal psGroupPath As String, ByVal psEnvironment As String) As String      'Group is maybe = Root D
        DebugMsgBox("GetGroupDirectory starts: " & psGroupPath & " : " & psEnvironment, 9)
        If isEmpty(psEnvironment) Then
            MsgBox("Error in ini file: Environment empty")
            bBralaNoIsInactive = True
            Return ""
        End If

        Dim sGroupDirectory As String
        sGroupDirectory = INI_ReadValueParameter("Kursumgebungen", psEnvironment, 1, "", sGeneralIniFile)
        If isEmpty(sGroupDirectory) Then
            DebugMsgBox("GetGroupDirectory returns: " & psGroupPath, 9)
            Return psGroupPath
        Else
            Dim sResult As String = sGroupDirectory
            sResult = sResult.Replace(csGroupPathRootReplace, psGroupPath)
            sResult = ReplaceUserPlaceholders(sResult)

            DebugMsgBox("GetGroupDirectory returns: " & sResult, 9)
            Return sResult
        End If

    End Function
#Region "Message, Input box Modules"        '#########################################################################################################

    ''' <summary>
    ''' Plain InputBox, which returns an empty string when the user cancels.
    ''' </summary>
    Public Function BoxInputA(ByVal sPrompt As String, ByVal sTitle As String, Optional ByVal sDefault As String = "") As String
        Return InputBox(sPrompt, sTitle, sDefault)
    End Function
    Public Function isPPSMode() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Always True. SetDefaults uses it as the system's permission to record data.
    ''' </summary>
    Public Function doDataCollect() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Debug level 0 suppresses both the log entry and the message. Any other level writes the log
    ''' entry. The message box appears only for levels above 0, and levels above 1 add the request
    ''' to call a tutor.
    ''' </summary>
    Public Sub ExecptionMesageBox(ByVal psError As String, Optional ByVal psAdditionalInformation As String = "NIA")
        If iDebugLevel = 0 Then Exit Sub

        Dim strTmp As String

        strTmp = "Procedure: " & sDebugProcedure & "%LineFeed%" & "%LineFeed%"
        strTmp = strTmp & "Place: " & sDebugPlace & "%LineFeed%" & "%LineFeed%"
        If areNotEqual(psAdditionalInformation, "NIA") Then strTmp = strTmp & "Information: " & psAdditionalInformation & "%LineFeed%" & "%LineFeed%"

        ' Breaks the exception text after each "bei". Line breaks are kept as %LineFeed% tokens
        ' for the log, then turned back into real breaks for the message box.
        strTmp = strTmp & "Fehlertext: " & "%LineFeed%" & psError.Replace("bei", "bei%LineFeed%")
        strTmp = strTmp.Replace(vbCrLf, "%LineFeed%")
        WriteErrorLogEntry(strTmp, "", "") 'this will be default text.
        strTmp = ""
        If iDebugLevel > 0 Then
            If iDebugLevel > 1 Then
                strTmp = "Sollte Inventor nicht weiterarbeiten, rufen Sie bitte einen Betreuer mit dem roten Marker. (" & psAdditionalInformation & ")" & vbCrLf & vbCrLf & strTmp
            End If
            strTmp = "Sie können jedoch weiterarbeiten." & vbCrLf & vbCrLf & strTmp
            strTmp = "Interner BralaNo-Fehler:" & vbCrLf & vbCrLf & strTmp
            strTmp = strTmp.Replace("%LineFeed%", vbCrLf)
            CAD44MessageBox(strTmp, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Local time as 16 digits, down to hundredths of a second.
    ''' </summary>
    Public Function Timestamp() As String
        Return Now.ToString("yyyyMMddHHmmssff")
    End Function
    ''' <summary>
    ''' Looks up the property by name on the object's runtime type through reflection. Only public
    ''' members are found, and the name is case-sensitive.
    ''' </summary>
    Function checkProperty(ByVal objectt As Object, ByVal sTest As String) As Boolean
        Dim myType As Type = objectt.GetType()

        'Get the required property info.
        Dim tstP As System.Reflection.PropertyInfo = myType.GetProperty(sTest)

        If tstP Is Nothing Then Return False Else Return True
    End Function
    ''' <summary>
    ''' Same reflection lookup as checkProperty, but for a public field.
    ''' </summary>
    Function checkField(ByVal objectt As Object, ByVal sTest As String) As Boolean
        Dim myType As Type = objectt.GetType()

        Dim tstP As System.Reflection.FieldInfo = myType.GetField(sTest)

        If tstP Is Nothing Then Return False Else Return True
    End Function
    ''' <summary>
    ''' True when any public member of the runtime type has this name, whether property, field,
    ''' method or event.
    ''' </summary>
    Function checkMember(ByVal objectt As Object, ByVal sTest As String) As Boolean
        Dim myType As Type = objectt.GetType()
        Dim myMemberInfo() As System.Reflection.MemberInfo

        myMemberInfo = myType.GetMember(sTest)

        If myMemberInfo.Length > 0 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Same reflection lookup as checkProperty, but for a public method.
    ''' </summary>
    Function checkMethod(ByVal objectt As Object, ByVal sTest As String) As Boolean
        Dim myType As Type = objectt.GetType()

        'Get the required method info.
        Dim tstP As System.Reflection.MethodInfo = myType.GetMethod(sTest)

        If tstP Is Nothing Then Return False Else Return True
    End Function
#Region "ini-File arrays"
    ''' <summary>
    ''' Sizes the array to the section's keys. With piParameter -1 each entry is the whole value;
    ''' otherwise it is that parameter of the value. Because the keys are sorted the same way on
    ''' every call, the constructor's two "Schreibweisen" reads, with parameters 0 and 1, line up
    ''' index by index.
    ''' </summary>
    Public Sub FillArray(ByVal psSection As String, ByRef pasArray() As String, Optional ByVal psFile As String = "", Optional ByVal piParameter As Integer = 0, Optional ByVal pbSortEntries As Boolean = True)
        Dim i As Integer
        Dim s() As String
        If isEmpty(psFile) Then psFile = sGeneralIniFile
        s = INI_ReadSectionKeys(psSection, psFile)
        If pbSortEntries Then Array.Sort(s)
        ReDim pasArray(s.GetUpperBound(0))
        For i = 0 To s.GetUpperBound(0)
            If piParameter = -1 Then
                pasArray(i) = INI_ReadValue(psSection, s(i), "", psFile)
            Else
                pasArray(i) = INI_ReadValueParameter(psSection, s(i), piParameter, "", psFile)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorts the caller's array in place and rewrites the section from scratch. Keys are psKeyType
    ''' followed by LeadingZeroes(i + 1). Empty entries are skipped, but their index still advances,
    ''' so the numbering can have gaps. Each written entry is replaced in the array by
    ''' INI_WriteValue's return value.
    ''' </summary>
    Public Sub INI_WriteArray(ByVal psSection As String, ByVal psKeyType As String, ByVal pasArray() As String, Optional ByVal psFile As String = "", Optional pbSortEntries As Boolean = True)
        Dim i As Integer
        If isEmpty(psFile) Then psFile = sGeneralIniFile
        If pbSortEntries Then Array.Sort(pasArray)
        INI_DeleteSection(psSection, psFile)
        For i = 0 To pasArray.GetUpperBound(0)
            If Not isEmpty(pasArray(i)) Then pasArray(i) = INI_WriteValue(psSection, psKeyType & LeadingZeroes(i + 1), pasArray(i), psFile)
        Next
    End Sub
#End Region

End Class
