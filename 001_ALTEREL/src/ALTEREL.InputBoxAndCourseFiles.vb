' Gathers helpers of the ALTEREL partial class: a validating input dialog built on CAD44MsgBox,
' string helpers for names and expressions, drive-letter and UNC path translation through
' asNetworkMapping, lookups in the shared asProjects table, and INI-file upkeep. The INI helpers
' share one convention: a sum-based fingerprint is stored under Intern/FingerPrint, and it is
' always computed after a fixed placeholder has been written there. The fingerprint decides when
' the local copy of the general INI must be refreshed from the master file. Protected user-INI
' writes also rewrite Intern/Magic_Number. Course files are checked for a matching course name,
' and participant entries are parsed into a room/letter/number table. UpdateCAD44INI downloads a
' newer general INI, carries local keys over and swaps it in, keeping the old file as a versioned
' backup.
Option Compare Text

Imports System.Management
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Inventor
Imports System.Runtime.InteropServices

Partial Public Class ALTEREL


 ''' <summary>
 ''' Shortcut overload that forwards to the full CAD44InputBox with an empty default and title and a
 ''' focus of -1. The overloads declared As Object return the Integer result boxed.
 ''' </summary>
 Public Function CAD44InputBox(ByRef psInput As String, _
                               ByVal psPrompt As String, _
                               ByVal pbEmptyInputAllowed As Boolean) As Object
   Return CAD44InputBox(psInput, psPrompt, "", "", pbEmptyInputAllowed, , , , , , , , , , , , , -1)
 End Function

 Public Function CAD44InputBox(ByRef psInput As String, _
                               ByVal psPrompt As String, _
                               ByVal pbEmptyInputAllowed As Boolean, _
                               ByVal piButtons As Integer) As Object
   Return CAD44InputBox(psInput, psPrompt, "", "", pbEmptyInputAllowed, , , , , , , , , piButtons, , , , -1)
 End Function

 Public Function CAD44InputBox(ByRef psInput As String, _
                               ByVal psPrompt As String, _
                               ByVal piButtons As Integer) As Object
   Return CAD44InputBox(psInput, psPrompt, , , , , , , , , , , , piButtons, , , , -1)
 End Function

 ''' <summary>
 ''' Unlike the shortcuts above, this overload passes the caller's focus value through and returns
 ''' Integer.
 ''' </summary>
 Public Function CAD44InputBox(ByRef psInput As String, _
                               ByVal psPrompt As String, _
                               ByVal piButtons As Integer, _
                               ByVal piButtonFocus As Integer) As Integer
   Return CAD44InputBox(psInput, psPrompt, , , , , , , , , , , , piButtons, , , , piButtonFocus)
 End Function

 ''' <summary>
 ''' Differs from the CAD44InputBox shortcuts only by passing a default text, so the box opens
 ''' prefilled, and by fixing the focus at 4. That is the same focus the full overload uses by
 ''' default.
 ''' </summary>
 Public Function CAD4InputBox(ByRef psInput As String, _
                              ByVal psPrompt As String, _
                              ByVal psDefault As String, _
                              ByVal piButtons As Integer) As Integer
   Return CAD44InputBox(psInput, psPrompt, psDefault, "", False, "", 0, 0, "center", "center", 0, 0, "center", piButtons, "", "", "", 4)
 End Function

 ''' <summary>
 ''' Shows a modal text-input box and writes the trimmed text to psInput. It returns the dialog's
 ''' iResult, or ciCAD44InputCancel when the user gives up after an empty-input warning. It returns
 ''' 0 when the button set is neither OK nor OK/Cancel.
 ''' </summary>
 Public Function CAD44InputBox(ByRef psInput As String, _
                               ByVal psPrompt As String, _
                               Optional ByVal psDefault As String = "", _
                               Optional ByVal psTitle As String = "", _
                               Optional ByVal pbEmptyInputAllowed As Boolean = False, _
                               Optional ByVal psPasswordChar As String = "", _
                               Optional ByVal piHeight As Integer = 0, _
                               Optional ByVal piWidth As Integer = 0, _
                               Optional ByVal psBoxVerticalPlacement As String = "center", _
                               Optional ByVal psBoxHorizontalPlacement As String = "center", _
                               Optional ByVal piXPosition As Integer = 0, _
                               Optional ByVal piYPosition As Integer = 0, _
                               Optional ByVal psButtonPlacement As String = "center", _
                               Optional ByVal piButtons As Integer = 1, _
                               Optional ByVal psButton1 As String = "", _
                               Optional ByVal psButton2 As String = "", _
                               Optional ByVal psButton3 As String = "", _
                               Optional ByVal piButtonFocus As Integer = 4) As Integer
   Dim oInputBox As CAD44MsgBox
   Dim sWaitMessage As String
   Dim bHotLink As Boolean

   sWaitMessage = ""
   ' A prompt beginning with the csNoUrl marker turns off hot-link handling in the dialog. Without
   ' the marker, bHotLink is True.
   bHotLink = Not psPrompt.StartsWith(csNoUrl)
   ' The marker is removed wherever it occurs, but only a leading marker changes bHotLink.
   psPrompt = psPrompt.Replace(csNoUrl, "")
   oInputBox = New CAD44MsgBox(psPrompt, piHeight, piWidth, psBoxVerticalPlacement, psBoxHorizontalPlacement, piXPosition, piYPosition, psButtonPlacement, piButtons, psButton1, psButton2, psButton3, piButtonFocus, sWaitMessage, psDefault, psPasswordChar, bHotLink)
   ' Each button caption is looked up through GetText. The caption CAD44MsgBox already set is
   ' passed as the fallback, so a missing translation keeps the built-in text.
   oInputBox.sButtonTextOK = GetText(csOK, oInputBox.sButtonTextOK, "", "", "")
   oInputBox.sButtonTextCancel = GetText("Cancel", oInputBox.sButtonTextCancel, "", "", "")
   oInputBox.sButtonTextRetry = GetText("Retry", oInputBox.sButtonTextRetry, "", "", "")
   oInputBox.sButtonTextIgnore = GetText("Ignore", oInputBox.sButtonTextIgnore, "", "", "")
   oInputBox.sButtonTextYes = GetText("Yes", oInputBox.sButtonTextYes, "", "", "")
   oInputBox.sButtonTextNo = GetText("No", oInputBox.sButtonTextNo, "", "", "")
   oInputBox.TopMost = True                                                        'Nachricht immer vor allen Fenstern
   ' An empty title falls back to the program name in sCAD44Program.
   oInputBox.sTitle = If(isEmpty(psTitle), sCAD44Program, psTitle)
   Dim bExit As Boolean
   bExit = False


   CAD44InputBox = 0
   ' Only OK and OK/Cancel make sense for text entry. Any other piButtons value shows an error and
   ' leaves the function with the 0 set just above, before the dialog is ever shown.
   If piButtons <> ciCAD44MessagButtonOK And piButtons <> ciCAD44MessagButtonOKCancel Then
     CAD44MessageBox("Wrong button combination for CAD44InputBox", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Exit Function
   End If

   ' The same dialog object is shown again until the input is acceptable, so the text the user
   ' typed stays in the box between rounds.
   Do While Not bExit
     oInputBox.ShowDialog()
     ' psInput is ByRef, so the caller sees the trimmed text even when Cancel was pressed. Input
     ' consisting only of blanks counts as empty.
     psInput = oInputBox.InputTextBox.Text.Trim
     ' Empty input is rejected only when it is not allowed and the user confirmed with OK. Cancel
     ' with an empty box ends the loop normally.
     If areEqual(psInput, "") And Not pbEmptyInputAllowed And oInputBox.iResult = ciCAD44InputOK Then
       ' A result of 2 from the OK/Cancel warning means the user declined to type something, so
       ' Cancel is returned at once. Any other answer shows the input box again.
       If CAD44MessageBox(GetText("No_Empty_Input", "Eine Eingabe ist erforderlich", "", "", ""), ciCAD44MessagButtonOKCancel) = 2 Then Return ciCAD44InputCancel
     Else
       bExit = True
     End If
   Loop
   ' The button result of the last dialog round is returned. It may be Cancel with whatever text
   ' was typed.
   Return oInputBox.iResult
 End Function

 ''' <summary>
 ''' Tells whether psFileType belongs to the viewable types. On first use it builds the
 ''' sViewedFileTypes cache from column 0 of every asFileTypes row whose column 3 is "v". If no row
 ''' is flagged, the cache stays empty and is rebuilt on every call.
 ''' </summary>
 Public Function showFileType(ByVal psFileType) As Boolean
   Dim iUpperBound, i As Integer
   If isEmpty(sViewedFileTypes) Then
     iUpperBound = asFileTypes.GetUpperBound(0)
     For i = 0 To iUpperBound
       If areEqual(asFileTypes(i, 3), "v") Then sViewedFileTypes = sViewedFileTypes & asFileTypes(i, 0)
     Next i
   End If
   ' The cache is a plain concatenation without separators and the test is a substring search. For
   ' example, types "ipt" and "iam" give "iptiam", which also contains "tia".
   Return sViewedFileTypes.IndexOf(psFileType) > -1
 End Function
 ''' <summary>
 ''' Maps a lower-case name to its original spelling, using the semicolon list in
 ''' sCollectedNamesDuringCheck. Several distinct spellings come back as "First  (Second, Third)".
 ''' An unknown name is returned unchanged. Colons in the result are turned back into "#".
 ''' </summary>
 Public Function LowerToUser(ByVal psName As String) As String
   Dim sLowerCase, sRightCase, sLowerCaseCollected, sSearchName, sActualName As String
   Dim asLowerCase(), asRightCase() As String
   Dim iNumber As Integer
   sLowerCase = psName.ToLower()
   ' Callers pass "#" where the collected names contain ":", so the search key is converted and
   ' the result is converted back at the end.
   sLowerCase = sLowerCase.Replace("#", ":")
   ' This rewrites the shared collected-names string itself, so the ": XZ-Ebene" suffix is gone
   ' for every later caller too.
   sCollectedNamesDuringCheck = sCollectedNamesDuringCheck.Replace(": XZ-Ebene", "")
   sLowerCaseCollected = sCollectedNamesDuringCheck.ToLower()
   ' Both arrays come from the same string and split at the same separators, so index i in
   ' asLowerCase and asRightCase always refers to the same entry.
   asLowerCase = sLowerCaseCollected.Split(";")
   asRightCase = sCollectedNamesDuringCheck.Split(";")
   sActualName = ""
   sRightCase = ""
   iNumber = 0
   ' The first pass treats "?" in the name as "_". The second pass below treats it as "+". If the
   ' name has no "?", both passes search the same key.
   sSearchName = sLowerCase.Replace("?", "_")
   If isNotEmpty(sSearchName) Then
     ' Each hit is blanked in both arrays before the next search, so the loop ends once every
     ' entry equal to the key has been consumed.
     Do Until Array.IndexOf(asLowerCase, sSearchName) = -1
       sActualName = asRightCase(Array.IndexOf(asLowerCase, sSearchName))
       asRightCase(Array.IndexOf(asLowerCase, sSearchName)) = ""
       asLowerCase(Array.IndexOf(asLowerCase, sSearchName)) = ""
       Select Case iNumber
         Case 0
           sRightCase = sActualName
         Case 1
           ' The second spelling opens the parenthesis and later ones are comma-separated. For
           ' example, "Hole", "HOLE", "hole" give "Hole  (HOLE, hole" before the closing bracket
           ' is added.
           sRightCase &= "  (" & sActualName
         Case Else
           sRightCase &= ", " & sActualName
       End Select
       iNumber += 1
                                                    'del doublettes
       Do Until Array.IndexOf(asRightCase, sActualName) = -1
         asLowerCase(Array.IndexOf(asRightCase, sActualName)) = ""
         asRightCase(Array.IndexOf(asRightCase, sActualName)) = ""
       Loop
     Loop
   End If

   ' Runs only on entries the first pass left. iNumber carries on, so spellings from both passes
   ' end up in one list.
   sSearchName = sLowerCase.Replace("?", "+")                                'for parameters of members in other file
   If isNotEmpty(sSearchName) Then
     Do Until Array.IndexOf(asLowerCase, sSearchName) = -1
       sActualName = asRightCase(Array.IndexOf(asLowerCase, sSearchName))
       asRightCase(Array.IndexOf(asLowerCase, sSearchName)) = ""
       asLowerCase(Array.IndexOf(asLowerCase, sSearchName)) = ""
       Select Case iNumber
         Case 0
           sRightCase = sActualName
         Case 1
           sRightCase &= "  (" & sActualName
         Case Else
           sRightCase &= ", " & sActualName
       End Select
       iNumber += 1
                                                    'del doublettes
       Do Until Array.IndexOf(asRightCase, sActualName) = -1
         asLowerCase(Array.IndexOf(asRightCase, sActualName)) = ""
         asRightCase(Array.IndexOf(asRightCase, sActualName)) = ""
       Loop
     Loop
   End If
   ' When neither pass found anything, the first entry whose GetNameFromDerivation result equals
   ' psName is used. This fallback takes a single spelling and adds no parenthesis.
   If isEmpty(sRightCase) Then                                       'Name not found in collected names
     For i As Integer = 0 To asLowerCase.GetUpperBound(0)
       If areEqual(GetNameFromDerivation(asLowerCase(i)), psName) Then
         sRightCase = asRightCase(i)
         Exit For
       End If
     Next i
   End If
   If isEmpty(sRightCase) Then
     Return psName
                                                                 'no name found
   Else
     ' The closing bracket is added only when the parenthesis was opened, which means at least two
     ' spellings were found.
     If iNumber > 1 Then sRightCase &= ")"
     sRightCase = sRightCase.Replace(":", "#")
   End If
   Return sRightCase
 End Function

 ''' <summary>
 ''' Upper-cases only the first character and leaves the rest as it is. Left and Mid return "" for
 ''' an empty string, so "" gives "".
 ''' </summary>
 Public Function CapitalizeString(ByVal psString As String) As String
   Return Left(psString, 1).ToUpper & Mid(psString, 2)
 End Function

 ''' <summary>
 ''' Replaces each operator, comma and bracket with one blank, so the length is kept and the
 ''' operands become blank-separated tokens. For example, "a+b*(c)" becomes "a b  c ". A minus sign
 ''' is removed as well, so "-5" becomes " 5".
 ''' </summary>
 Public Function RemoveMathChars(ByVal psMathExpression As String) As String
   psMathExpression = psMathExpression.Replace("+", " ")
   psMathExpression = psMathExpression.Replace("-", " ")
   psMathExpression = psMathExpression.Replace("*", " ")
   psMathExpression = psMathExpression.Replace("/", " ")
   psMathExpression = psMathExpression.Replace("^", " ")
   psMathExpression = psMathExpression.Replace(",", " ")
   psMathExpression = psMathExpression.Replace("(", " ")
   psMathExpression = psMathExpression.Replace(")", " ")
   Return psMathExpression
 End Function

 ''' <summary>
 ''' Deletes whole tokens listed in pasReplaceStrings from a blank-separated expression, such as the
 ''' output of RemoveMathChars. A token is removed only when it has a blank on both sides, so tokens
 ''' at the very start or end stay unless the caller pads the string.
 ''' </summary>
 Public Function ReplaceParams(ByVal psExpression As String, ByVal pasReplaceStrings() As String, Optional ByVal pbParams As Boolean = False) As String
   Dim sReplacedExpression As String
   Dim i As Integer
                                                                 'Operatoren um String herum werden durch abfangen mit Blanks ersetzt
   sReplacedExpression = psExpression
   For i = 0 To pasReplaceStrings.GetUpperBound(0)
     ' Replace does not match overlapping text. In " x x " the shared blank is used up by the
     ' first match, so the result is " x ", not " ".
     sReplacedExpression = sReplacedExpression.Replace(" " & pasReplaceStrings(i) & " ", " ")
   Next i
   If pbParams Then
     ' This removes "d" followed by digits anywhere, also inside longer names. For example,
     ' "alterel" becomes "ca".
     sReplacedExpression = Text.RegularExpressions.Regex.Replace(sReplacedExpression, "d[0-9][0-9]*", "")
   End If
   Return sReplacedExpression
 End Function

 ''' <summary>
 ''' Moves every empty entry behind the non-empty ones in place, by swapping an empty slot with the
 ''' last non-empty entry. The order of the entries is not kept. For example, {"", "a", "", "b"}
 ''' becomes {"b", "a", "", ""}.
 ''' </summary>
 Public Sub MoveEmptyEntriesToEnd(ByRef pasStrings() As String)
   Dim iLastNonEmptyIndex, i, j As Integer
   iLastNonEmptyIndex = pasStrings.GetUpperBound(0) + 1
   For i = 0 To pasStrings.GetUpperBound(0)
     If isEmpty(pasStrings(i)) Then
       ' Searches backwards from just below the previous swap target. Reaching i itself means no
       ' non-empty entry is left behind position i.
       For j = iLastNonEmptyIndex - 1 To i Step -1                               'letzten non-empty-Eintrag suchen
         If Not isEmpty(pasStrings(j)) Or i = j Then
           iLastNonEmptyIndex = j
           Exit For
         End If
       Next j
       ' When the search stopped at i, everything from i onward is empty and the loop can end.
       If i < iLastNonEmptyIndex Then
         pasStrings(i) = pasStrings(iLastNonEmptyIndex)
         pasStrings(iLastNonEmptyIndex) = ""
       Else
        Exit For                                'Es ist keiner mehr da
       End If
     End If
   Next i
 End Sub

 ''' <summary>
 ''' Replaces the drive letter of a path with the UNC prefix in column 1 of asNetworkMapping. A path
 ''' that is already UNC is returned as it is. A first character that is not a letter gives "".
 ''' </summary>
 Public Function Translate2UNC(ByVal psFilename As String) As String
   Dim sDrive As String
   Dim iAscii As Integer
   If psFilename.StartsWith(csUNCPathStart) Then Return psFilename
   sDrive = Left(psFilename, 1)
   ' The letter is turned into a row index, with A or a as 0 and Z as 25. For example, "K" gives
   ' 75 - 65 = 10.
   iAscii = AscW(sDrive.ToUpper) - 65
   If iAscii < 0 Or iAscii > 25 Then                                             'Laufwerksbuchstabe ungültig??
     Return ""
   Else
     If isNotEmpty(asNetworkMapping(iAscii, 1)) Then                             'UNC-Pfad a dresse gemäss INI. ersetzen
       ' Mid from position 3 drops the "X:" drive part and keeps the rest of the path with its
       ' leading backslash. An unmapped drive keeps the path unchanged.
       Return asNetworkMapping(iAscii, 1) & Mid(psFilename, 3)                   '2 : UNC-path in User-File
     Else
       Return psFilename                                                         'Ümwandlung nicht möglich
     End If
   End If
 End Function

 ''' <summary>
 ''' Does the same as Translate2UNC but uses column 2 of asNetworkMapping, the substituted drive.
 ''' There is no UNC check here, so a path starting with "\" gives 92 - 65 = 27 and returns "".
 ''' </summary>
 Public Function TranslateSubst(ByVal psFilename As String) As String
   Dim sDrive As String
   Dim iAscii As Integer

   sDrive = Left(psFilename, 1)
   iAscii = AscW(sDrive.ToUpper) - 65
   If iAscii < 0 Or iAscii > 25 Then                                             'Laufwerksbuchstabe ungültig??
     Return ""
   Else
     If isNotEmpty(asNetworkMapping(iAscii, 2)) Then                             'UNC-Pfad wieder durch substituierten Laufwerksbuchstabe ersetzen
       Return asNetworkMapping(iAscii, 2) & Mid(psFilename, 3)             '1 : Searchpath vom Server, substituiert
     Else
       Return psFilename
     End If
   End If
 End Function

 Public Function GetProjectWorkGroupPaths(ByVal psActualProject As String) As String
   Dim i As Integer
   ' The first project whose column 1 matches wins, and column 5 is returned. An unknown project
   ' gives "".
   For i = 0 To asProjects.GetUpperBound(0)
     If areEqual(asProjects(i, 1), psActualProject) Then Return asProjects(i, 5)
   Next i
   Return ""
 End Function

 'Returns complete path to standard part directory
 Public Function GetProjectTemplatePath(ByVal psActualProject As String) As String
   Dim sTemplatePath As String
   sTemplatePath = ""
   ' There is no Exit here, so when several rows match, the last one decides. A trailing backslash
   ' is added to column 6 before the path is resolved.
   For i As Integer = 0 To asProjects.GetUpperBound(0)
     If areEqual(asProjects(i, 1), psActualProject) Then
       If asProjects(i, 6).EndsWith("\") Then
         sTemplatePath = asProjects(i, 6)
       Else
         sTemplatePath = asProjects(i, 6) & "\"
       End If
     End If
   Next i
   ' An unknown project returns "" before GetDirectoryInfo runs, so only non-empty paths are
   ' turned into an absolute full path.
   If isEmpty(sTemplatePath) Then Return ""
   'Pfad standardisieren
   sTemplatePath = My.Computer.FileSystem.GetDirectoryInfo(sTemplatePath).FullName
   Return sTemplatePath
 End Function

 Public Function GetProjectStyleLib(ByVal psActualProject As String) As String
   Dim sStyleLib As String
   sStyleLib = ""
   For i As Integer = 0 To asProjects.GetUpperBound(0)
     ' Project names are compared with areEqualLC here, not areEqual as in the other project
     ' lookups. The first match returns column 4.
     If areEqualLC(asProjects(i, 1), psActualProject) Then
       Return asProjects(i, 4)
     End If
   Next i
   Return ""
 End Function

 Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
   Dim cnt As Integer = 0
   For Each c As Char In value
     If c = ch Then cnt += 1
   Next
   Return cnt
 End Function

 ''' <summary>
 ''' Looks up the fault status of a project file in section "Erteilte" of the user INI, under the
 ''' key "project:file". Only the first value is read.
 ''' </summary>
 Public Function isFaultPermitted(ByVal psFile As String, ByVal psProject As String, ByRef psFaultLabel As String)
   Dim sFaultStatus As String
   sFaultStatus = INI_ReadValueParameter("Erteilte", psProject & ":" & psFile, 0, "", sUserIniFile)
   ' An exact match with the caller's label permits the fault and leaves psFaultLabel unchanged.
   If areEqual(psFaultLabel, sFaultStatus) Then
     Return True
   End If
   ' A status meaning "all permitted" allows any label and reports that status back through the
   ' ByRef psFaultLabel.
   If areEqual(sFaultStatus, csFaultAllPermitted) Then
     psFaultLabel = csFaultAllPermitted
     Return True
   End If
   ' A status meaning "none permitted" is reported back through psFaultLabel but still returns
   ' False. Any other status leaves the label untouched.
   If areEqual(sFaultStatus, csFaultNonePermitted) Then
     psFaultLabel = csFaultNonePermitted
   End If
   Return False
 End Function


 ''' <summary>
 ''' Every write through this wrapper is followed by rewriting Intern/Magic_Number from
 ''' CalcMagicNumber, so that value is always produced after the change it belongs to.
 ''' </summary>
 Public Sub INI_WriteValue_Protected(ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
   INI_WriteValue(psSection, psKey, psValue, sUserIniFile)                                           'OK if psKey "" (Section removal): first line in ini-file is always key Section
   INI_WriteValue("Intern", "Magic_Number", CalcMagicNumber(""), sUserIniFile)
 End Sub

 ''' <summary>
 ''' Deletes in the same way as the protected write and likewise refreshes Intern/Magic_Number
 ''' afterwards.
 ''' </summary>
 Public Sub INI_DeleteValue_Protected(ByVal psSection As String, ByVal psKey As String)
   INI_DeleteValue(psSection, psKey, sUserIniFile)
   INI_WriteValue("Intern", "Magic_Number", CalcMagicNumber(""), sUserIniFile)
 End Sub

 Public Sub WriteCourseID2GroupINI()


 End Sub

 ''' <summary>
 ''' Sums, over the lower-cased file text, each character code plus its 1-based position divided by
 ''' 73 (integer division). The sum is stored under Intern/FingerPrint and returned as the
 ''' fingerprint.
 ''' </summary>
 Public Function CalcINIFingerPrint(ByVal psINIFile As String) As Integer
   Const clFPFactor As Long = 1L
   Const clFPDivisor As Long = 73L
   Dim sFileContent As String
   ' A fixed placeholder is written first, so the text being summed never contains the previous
   ' fingerprint. This makes a recomputation on an unchanged file reproduce the same sum.
   INI_WriteValue("Intern", "FingerPrint", "19640228", psINIFile)
   sFileContent = My.Computer.FileSystem.ReadAllText(psINIFile)    'read INI
   sFileContent = sFileContent.ToLower()
   Dim lFingerPrint As Long = 0L
   Dim iContentLen As Integer = sFileContent.Length
   ' Worked example: the text "ab" gives (97 + 1\73) + (98 + 2\73) = 97 + 98 = 195. From position
   ' 73 on, each character adds one more per full 73 positions.
   For i As Integer = 1 To iContentLen
     lFingerPrint += Asc(Mid(sFileContent, i, 1)) * clFPFactor + i \ clFPDivisor
   Next i

   INI_WriteValue("Intern", "FingerPrint", CStr(lFingerPrint), psINIFile)
   ' CInt raises an overflow exception if the Long sum does not fit in an Integer.
   Return CInt(lFingerPrint)
 End Function

 Public Function isINIFingerPrintUpToDate(ByVal psINIFile As String) As Boolean
   Dim iFingerint1, iFingerPrint2 As Integer
   ' The stored value must be read before CalcINIFingerPrint runs, because that call overwrites
   ' the key with the fresh sum.
   iFingerPrint2 = CInt(INI_ReadValue("Intern", "FingerPrint", "0", psINIFile))
   iFingerint1 = CalcINIFingerPrint(psINIFile)
   Return iFingerint1 = iFingerPrint2
 End Function

 ''' <summary>
 ''' A missing Kurs/Aktiv key counts as "Y", so the course is on halt only when the flag is set to
 ''' false.
 ''' </summary>
 Public Function isCourseOnHalt() As Boolean
   Return Not INI_ReadBoolValue("Kurs", "Aktiv", "Y", sGeneralIniFile)
 End Function

 ''' <summary>
 ''' Outside master-INI mode this returns the given file, or sGeneralIniFile when none is given. In
 ''' master mode it returns a local copy, refreshing that copy from the master first if needed.
 ''' </summary>
 Public Function GeneralIniFileToUse(Optional ByVal psGeneralIniFile As String = "") As String
   Dim sLocalGeneralIniFile As String
   If Not UseMasterIni() Then
     If isEmpty(psGeneralIniFile) Then
       Return sGeneralIniFile
     Else
       Return psGeneralIniFile
     End If
   End If
   'Kurskonfiguration ist im AdminModus
   If isEmpty(psGeneralIniFile) Then psGeneralIniFile = sGeneralIniFile
   ' The local path comes from Intern/MasterIniFile of the master file itself and defaults to the
   ' master path. Environment variables in it are expanded.
   sLocalGeneralIniFile = INI_ReadValue("Intern", "MasterIniFile", psGeneralIniFile, psGeneralIniFile)    'Lokale Kopie der globalen INI-Datei
   sLocalGeneralIniFile = System.Environment.ExpandEnvironmentVariables(sLocalGeneralIniFile)
   ' The overwrite-copy happens only when isGeneralIniFiletoCopy says the local copy is missing or
   ' out of date.
   If isGeneralIniFiletoCopy(psGeneralIniFile, sLocalGeneralIniFile) Then
     Try
       My.Computer.FileSystem.CopyFile(psGeneralIniFile, sLocalGeneralIniFile, True)
     Catch ex As Exception
       ' If the copy fails, the master file is used directly instead of a possibly stale local
       ' copy.
       Return psGeneralIniFile
     End Try
   End If
   Return sLocalGeneralIniFile
 End Function

 ''' <summary>
 ''' Decides whether the master general INI must be copied over its local copy. It does so when the
 ''' copy is missing, when Kurs/ForceReload is set, or when the stored fingerprints differ.
 ''' Otherwise it rewrites two keys in the local file and compares fingerprints again.
 ''' </summary>
 Public Function isGeneralIniFiletoCopy(ByVal psGeneralIniFile As String, ByVal psLocalGeneralIniFile As String) As Boolean
 'Kurskonfiguration ist im AdminModus
   Dim sCourseActive As String
   Dim iFingerprintMaster, iFingerprintSlave As Integer
   ' A missing local copy always needs copying, so no further keys are read.
   If Not My.Computer.FileSystem.FileExists(psLocalGeneralIniFile) Then Return True
 'General INI is used in both cases the timestamp check when
 'INI-file should be newly loaded
   If INI_ReadBoolValue("Kurs", "ForceReload", "N", psGeneralIniFile) Then Return True
 'Check timestamp if general ini file should be newly loaded
   iFingerprintMaster = CInt(INI_ReadValue("Intern", "FingerPrint", "0", psGeneralIniFile))
   iFingerprintSlave = CInt(INI_ReadValue("Intern", "FingerPrint", "0", psLocalGeneralIniFile))
   ' Stored fingerprints are compared as they are, without recomputing. Both default to 0 when the
   ' key is absent.
   If Not iFingerprintMaster = iFingerprintSlave Then Return True
   ' In admin mode the local Aktiv flag is taken from the master. Otherwise it is forced to "Y".
   ' The local file is written here even when no copy follows.
   If isAdminMode(False) Then
     sCourseActive = INI_ReadValue("Kurs", "Aktiv", "Y", psGeneralIniFile)
     INI_WriteValue("Kurs", "Aktiv", sCourseActive, psLocalGeneralIniFile)        'Munging des INIs mit ADMIN-interface!!!
   Else
   'In production-mode the course must always be active
     INI_WriteValue("Kurs", "Aktiv", "Y", psLocalGeneralIniFile)
   End If
   ' The same variable is reused to carry AktuellesTestat from the master into the local copy.
   sCourseActive = INI_ReadValue("Kurs", "AktuellesTestat", "Y", psGeneralIniFile)
   INI_WriteValue("Kurs", "AktuellesTestat", sCourseActive, psLocalGeneralIniFile)   'Kursteilnehmer wieder einschreiben!!!
   ' Recomputing after these writes shows whether the local copy, with the overwritten keys, still
   ' sums to the master's stored fingerprint. Any other difference in content triggers a fresh
   ' copy.
   iFingerprintSlave = CalcINIFingerPrint(psLocalGeneralIniFile)
   Return Not iFingerprintMaster = iFingerprintSlave
 End Function

 ''' <summary>
 ''' Recomputes the fingerprint only for its side effect of storing it in Intern/FingerPrint. The
 ''' returned value is not used.
 ''' </summary>
 Public Sub SetINIFingerPrint(ByVal pdIniFile As String)
   Dim iFingerint1 As Integer
   iFingerint1 = CalcINIFingerPrint(pdIniFile)
 End Sub

 Public Sub InitNotOKStopMessage()
   ' Shows the fixed English error text with only an OK button and then returns. It does not stop
   ' anything itself.
   CAD44MessageBox("Initialisation Error" & vbCrLf & vbCrLf & "Application will terminate" & vbCrLf & vbCrLf & "Inform ALTEREL-administrator immediately!!!", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
 End Sub

 ''' <summary>
 ''' Fills the combo box with the names of all properties in every property set of the document
 ''' opened by OpenApprenticeFile, which is reached through oApprDoc.
 ''' </summary>
 Public Sub FilliPropertiesComboBox(ByRef poCombobox As ComboBox, ByVal psFile As String)
   Dim oPropSet As PropertySet
   Dim oProp As [Property]
   Dim bExists As Boolean
   Dim bOpen As Boolean = True
   Dim iNumber As Integer = 0
   bExists = True                                                                    'file exists
   ' The combo box is cleared before the file is opened, so a file that cannot be opened leaves it
   ' empty.
   poCombobox.Items.Clear()                                                          'Combo clear
   If Not OpenApprenticeFile(psFile, False) Then Exit Sub
   ' A property name that appears in several property sets is added once per set.
   For Each oPropSet In oApprDoc.PropertySets
     For Each oProp In oPropSet
       Try
         poCombobox.Items.Add(oProp.Name)
       Catch
       End Try
     Next oProp
   Next oPropSet
 End Sub

 ''' <summary>
 ''' Returns True at the first problem found, after showing a message. It checks that the INI, data
 ''' and participants files exist, that each carries its own course key, and that all three name the
 ''' same course.
 ''' </summary>
 Public Function FilesInconsistent(ByVal psDataFile As String, ByVal psIniFile As String, ByVal psParticipantsFile As String) As Boolean
   If Not My.Computer.FileSystem.FileExists(psIniFile) Then
     MsgBox("INI file " & psIniFile & " does not exist")
     Return True
   End If
   Dim sCourseFromIniFile As String
   Dim sCourseFromDataFile As String
   Dim sCourseFromParticipantsFile As String
   Dim sKind_of_Course As String                                                           '"C" ALTEREL, "CA" Inventor Competence1
   ' csNone is the default for every read, so a missing key is told apart from a real course name.
   sCourseFromIniFile = GetCourse(psIniFile)
   sKind_of_Course = INI_ReadValue("Kurs", "Kurstyp", csNone, psIniFile)
   If areEqual(sCourseFromIniFile, csNone) Or areEqual(sKind_of_Course, csNone) Then
     CAD44MessageBox(psIniFile & " ist keine ALTEREL-INI-Datei", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   If Not My.Computer.FileSystem.FileExists(psDataFile) Then
     CAD44MessageBox("Data file " & psDataFile & " does not exist", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   sCourseFromDataFile = INI_ReadValue("Kursresultate", "Kurs", csNone, psDataFile)
   If areEqual(sCourseFromDataFile, csNone) Then
     CAD44MessageBox(psDataFile & " ist keine Kursdatendatei", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   If Not My.Computer.FileSystem.FileExists(psParticipantsFile) Then
     CAD44MessageBox("Participants file " & psParticipantsFile & " does not exist", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   sCourseFromParticipantsFile = INI_ReadValue("Kursteilnehmer", "Kurs", csNone, psParticipantsFile)
   If areEqual(sCourseFromParticipantsFile, csNone) Then
     CAD44MessageBox(psParticipantsFile & " ist keine Teilnehmerdatei", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   ' The data file's course is the reference and is compared with the INI course and then with the
   ' participants course.
   If Not areEqual(sCourseFromDataFile, sCourseFromIniFile) Then
     CAD44MessageBox("INI and data file are inconsistent", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   If Not areEqual(sCourseFromDataFile, sCourseFromParticipantsFile) Then
     CAD44MessageBox("Participiants and data file are inconsistent", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     Return True
   End If
   Return False
 End Function

 ''' <summary>
 ''' Turns the class-wide bUseClass flag into the csTrue or csFalse string that the full overload
 ''' expects.
 ''' </summary>
 Public Function FilterEmptyAndSortParticipants(ByRef pasParticipantsList() As String, ByRef pabParticipantsTable(,,) As Boolean, ByVal pasRoomList() As String)
   If bUseClass Then
     Return FilterEmptyAndSortParticipants(pasParticipantsList, pabParticipantsTable, pasRoomList, csTrue)
   Else
     Return FilterEmptyAndSortParticipants(pasParticipantsList, pabParticipantsTable, pasRoomList, csFalse)
   End If
 End Function

 ''' <summary>
 ''' Blanks invalid participant entries of the form room:letter:number:..., marks the valid ones in
 ''' pabParticipantsTable, and shrinks the list to the valid entries sorted ascending. It returns
 ''' False when no entry is left.
 ''' </summary>
 Public Function FilterEmptyAndSortParticipants(ByRef pasParticipantsList() As String, ByRef pabParticipantsTable(,,) As Boolean, ByVal pasRoomList() As String, ByVal psUseClass As String) As Boolean
   Dim iLastNonEmptyIndex, k, l As Integer
   Dim iCourseNameIni As Integer
                                                                                   'Entfernen von Mehrfachnennungen und Leereinträgen
   Dim iLengthDiff As Integer
   ' The local bUseClass hides the class field of the same name. iLengthDiff stays 0 in both
   ' branches, so every entry needs at least four colon-separated fields.
   Dim bUseClass As Boolean = areEqual(psUseClass, csTrue)
   If bUseClass Then
     iLengthDiff = 0
   Else
     bUseClass = False
   End If

                                                                                   'Belegen der Tabellenelemente mit false
   pasParticipantsList(0) = ""
   ' Entries 0 and 1 are always discarded, so the list is first grown to at least two elements.
   If pasParticipantsList.GetUpperBound(0) = 0 Then ReDim Preserve pasParticipantsList(1)
   pasParticipantsList(1) = ""                                  'Matrix teilnehmer[0,0] löschen

   ' Each room has a 26 by 5 block that is reset. Room 0 is cleared separately because the room
   ' loop below starts at 1.
   For k = 0 To 25
     For l = 0 To 4
       pabParticipantsTable(0, k, l) = False
     Next l
   Next k

   For j As Integer = 1 To pasRoomList.GetUpperBound(0)
     For k = 0 To 25
       For l = 0 To 4
         pabParticipantsTable(j, k, l) = False
       Next l
     Next k
   Next j

   For i As Integer = 0 To pasParticipantsList.GetUpperBound(0)
     Dim asParticipantsListItem() As String
     ' An entry without colons yields a single field and fails the field-count check, so it is
     ' blanked.
     asParticipantsListItem = pasParticipantsList(i).Split(":")                          '(: nicht leer)
     If asParticipantsListItem.GetUpperBound(0) < 3 - iLengthDiff Then                      'Eintrag mit : aber leer
       pasParticipantsList(i) = ""
       Continue For
     End If
                                                        'Nur gültige Teilnehemr in Teilnehmereliste
     Dim iRoom As Integer
     If bUseClass Then
       iRoom = 0
     Else
       ' The room name is lower-cased and looked up exactly in pasRoomList. In class mode every
       ' participant goes to room 0.
       iRoom = Array.IndexOf(pasRoomList, asParticipantsListItem(0).ToLower())               'Falls  kein Kurslokal, unbrauchbaren Teilnehmer liöschen
       If iRoom < 0 Then
         pasParticipantsList(i) = ""
         Continue For
       End If
     End If
     Dim iCharCode As Integer
     ' Asc uses the first character of the letter field, with a to z mapped to 0 to 25.
     iCharCode = Asc(asParticipantsListItem(1 - iLengthDiff).ToLower()) - 97
     If iCharCode < 0 Or iCharCode > 25 Then
       pasParticipantsList(i) = ""
       Continue For
     End If
     Dim iNmbr As Integer
     ' The number field is converted implicitly, so only 1 to 26 are accepted. A non-numeric field
     ' raises a conversion exception.
     iNmbr = asParticipantsListItem(2 - iLengthDiff) - 1
     If iNmbr < 0 Or iNmbr > 25 Then
       pasParticipantsList(i) = ""
       Continue For
     End If
     ' Worked example: "r12:B:3:x", with "r12" at index 2 of the room list, sets the entry at (2,
     ' 1, 2) to True.
     pabParticipantsTable(iRoom, iCharCode, iNmbr) = True
   Next i
                                                      'Alphabetisch sortieren und leere Einträge verwerfen
   Array.Sort(pasParticipantsList)
   ' Sorting puts empty strings first. Reversing moves them to the end, so the list is in
   ' descending order with its blanks behind.
   Array.Reverse(pasParticipantsList)

   ' When even the first entry after the reverse is empty, all entries are empty. The list is then
   ' left unshrunk and False is returned.
   If isEmpty(pasParticipantsList(0)) Then
     Return False
   End If
   iLastNonEmptyIndex = pasParticipantsList.GetUpperBound(0)
   ' This loop always stops, because entry 0 is known to be non-empty.
   Do While isEmpty(pasParticipantsList(iLastNonEmptyIndex))
     iLastNonEmptyIndex -= 1
   Loop
   ReDim Preserve pasParticipantsList(iLastNonEmptyIndex)
   ' The second reverse restores ascending order. For example, {"", "", "a", "b"} ends as {"a",
   ' "b"}.
   Array.Reverse(pasParticipantsList)
   Return True
 End Function

 ''' <summary>
 ''' Returns True when the file is absent or was deleted after the user agreed. It returns False
 ''' when the user declines or the deletion fails.
 ''' </summary>
 Public Function DeleteFileToOverwrite(ByVal psFile As String) As Boolean
   Dim iResponse As Integer
   If Not My.Computer.FileSystem.FileExists(psFile) Then Return True
   iResponse = CAD44MessageBox(GetText("Delete_File_To_Overwrite", "Die Datei" & vbCrLf & vbCrLf & psFile & vbCrLf & vbCrLf & "existiert bereits, soll sie überschrieben werden?", psFile, "", ""), ciCAD44MessagButtonOKYesNo)
   ' Only an answer of 1 from the OK/Yes/No box deletes the file. Any other answer keeps it and
   ' returns False.
   If iResponse = 1 Then
     Try
       My.Computer.FileSystem.DeleteFile(psFile)
     Catch
       CAD44MessageBox(GetText("Delete_Not_Succsessfull", "Fehler beim Löschen der Datei" & psFile, "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
       Return False
     End Try
     Return True
   Else
     Return False
   End If
 End Function

 ''' <summary>
 ''' Returns whole seconds from tStartUnix to the current UTC time shifted by piTimeSpan minutes.
 ''' The TotalSeconds value is converted to Integer on return.
 ''' </summary>
 Public Function DetermineTimeInSeconds(Optional ByVal piTimeSpan As Integer = 0) As Integer
   Dim xStartUnix As TimeSpan                                             'Timestamp after elapsed time
   ' DateAdd with "n" adds minutes. For example, piTimeSpan 60 gives the current offset plus 3600
   ' seconds.
   xStartUnix = DateAdd("n", piTimeSpan, DateTime.UtcNow()) - tStartUnix  'Differenz zwischen UTC-Startzeitptk und jetzt
   Return xStartUnix.TotalSeconds                                         'Unix-timestamp nach iTimeSpan Miniuten
 End Function

 ''' <summary>
 ''' Writes AdminMode/Till, an expiry expressed in seconds from tStartUnix, together with a hash of
 ''' that number. A span of 0 is treated as 100000 minutes.
 ''' </summary>
 Public Function WriteAdminModeINI(ByVal psFileName As String, ByVal piTimeSpan As Integer)
   Dim iTimeout As Integer
   If piTimeSpan = 0 Then piTimeSpan = 100000
   iTimeout = DetermineTimeInSeconds(piTimeSpan)
   If Not INI_WriteValue("AdminMode", "Till", iTimeout, psFileName) Then Return False
   ' The hash is built from the same string that Till holds, so the two values are tied to each
   ' other. The function stops at the first write that fails.
   If Not INI_WriteValue("AdminMode", "HASH", CalcPasswordHash(CStr(iTimeout)), psFileName) Then Return False
   Return True
 End Function

 ''' <summary>
 ''' Returns True only when a newer general INI was downloaded, filled with the local values and put
 ''' in place. bUpdateCAD44INIError is set only when a download fails.
 ''' </summary>
 Public Function UpdateCAD44INI() As Boolean
   bUpdateCAD44INIError = False
   ' The error flag is reset before the early exits, so a skipped update never reports an error.
   If Not bUpdateCAD44INI Then Return False                                                                 'Wen nicht vorgesehen, wieder raus.
   Dim sNoUpdateQuestion As String = INI_ReadValue("Installation", "AllUserInstallation", "", sGeneralIniFile)
   ' The update runs only when Installation/AllUserInstallation is exactly "N".
   If areNotEqual(sNoUpdateQuestion, "N") Then Return False
   Dim sLoadStatusKeyword, sLoadCourseEnv, sRegisteredEnv As String
   Dim sCAD44FileVersion As String                                                       'The version of the update file must be the same
   Dim iCAD44FileVersion As Integer
   Dim sGeneralINIshort, sLoadLocalGeneralIni, sServerGeneralINI As String
   Dim sServerIniVersionFile As String
   sGeneralINIshort = My.Computer.FileSystem.GetFileInfo(sGeneralIniFile).DirectoryName & "\"
   sServerIniVersionFile = sGeneralINIshort & "CAD44version.ini"
   ' The installed INI-Version is kept in iINIVersion for the comparison and for the name of the
   ' backup file.
   iINIVersion = CInt(INI_ReadValue("Intern", "INI-Version", CStr(0), sGeneralIniFile))                 'Version der installierten INI-Datei

  '1) Kopie der Versionsinformation der bestehenden INI-Datei auf Server abholen,
   If Not FileDownload("CAD44version-" & sKurs & csINIExtension, sServerIniVersionFile, csCommCAD44INIUpdate, "", "") Then     'retrieve file from update directory of server
     CAD44MessageBox("Error while loading version file ", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
     bUpdateCAD44INIError = True
     Return False
   End If
   iCAD44FileVersion = CInt(INI_ReadValue("Intern", "INI-Version", CStr(0), sServerIniVersionFile))
   ' Matching versions mean there is nothing to do. An older server version is refused with a
   ' message.
   If iCAD44FileVersion = iINIVersion Then
    'No update if local and update ini file is equal
     Return False
   ElseIf iCAD44FileVersion < iINIVersion Then
     CAD44MessageBox("File from server is older than actual ini file.", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")          'older ini-file on server, no update
     Return False
   Else                                                                                                                              'download actual ini file
     ' The full INI is downloaded under a temporary name next to the installed file, so the
     ' installed file stays untouched until the final renames.
     sLoadLocalGeneralIni = sGeneralINIshort & "CAD44current.ini"
     sServerGeneralINI = "CAD44current-" & sKurs & csINIExtension
     If Not FileDownload(sServerGeneralINI, sLoadLocalGeneralIni, csCommCAD44INIUpdate, "", "") Then
       CAD44MessageBox("Error while loading server ini file", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
       bUpdateCAD44INIError = True
       Return False
     End If
     '2) Komapariere Versionsinfo auf Server mit Versionsinfo der lokalen INI-Datei.
     sCAD44FileVersion = INI_ReadValue("Intern", "INI-Version", CStr(0), sLoadLocalGeneralIni)
     ' The downloaded INI must carry the same version as the separate version file. A mismatch
     ' aborts without renaming anything.
     If Not iCAD44FileVersion = CDbl(sCAD44FileVersion) Then
       CAD44MessageBox("New and current version of ini file do not match", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
       Return False
     End If
     '3) Hole die koursbezogenen Schlüsselwörter ('Update') für den laufenden Kursarbeitsplatz
     sRegisteredEnv = INI_ReadValue("Arbeitsplatz", "Environment", sCourseEnvironment, sLoadLocalGeneralIni)
     ' EnvironmentKeys is a "$"-separated list of keys. Each is read from Umgebung-<current
     ' environment> of the installed file and written to Umgebung-<environment registered in the
     ' new file>.
     sLoadCourseEnv = INI_ReadValue("Update", "EnvironmentKeys", "", sLoadLocalGeneralIni)
     If Not isEmpty(sLoadCourseEnv) Then
       Dim asCourseEnvKeyWords() As String
       asCourseEnvKeyWords = sLoadCourseEnv.Split("$")
       For i As Integer = 0 To asCourseEnvKeyWords.GetUpperBound(0)
         ' A key with an empty local value is not copied, so the new file keeps its own value for
         ' it.
         sLoadStatusKeyword = INI_ReadValue("Umgebung-" & sCourseEnvironment, asCourseEnvKeyWords(i), "", sGeneralIniFile)    : If Not isEmpty(sLoadStatusKeyword) Then INI_WriteValue("Umgebung-" & sRegisteredEnv, asCourseEnvKeyWords(i), sLoadStatusKeyword, sLoadLocalGeneralIni)
       Next i
     End If
     sLoadCourseEnv = INI_ReadValue("Update", "GeneralKeys", "", sLoadLocalGeneralIni)
     If Not isEmpty(sLoadCourseEnv) Then
       Dim asCourseKeyWords() As String
       asCourseKeyWords = sLoadCourseEnv.Split("$")
       For i As Integer = 0 To asCourseKeyWords.GetUpperBound(0)
         Dim asSectionKeyPair() As String
         ' Each GeneralKeys entry is read as "section;key", and the value is carried over only
         ' when it is non-empty locally.
         asSectionKeyPair = asCourseKeyWords(i).Split(";")
         sLoadStatusKeyword = INI_ReadValue(asSectionKeyPair(0), asSectionKeyPair(1), "", sGeneralIniFile)
         If Not isEmpty(sLoadStatusKeyword) Then INI_WriteValue(asSectionKeyPair(0), asSectionKeyPair(1), sLoadStatusKeyword, sLoadLocalGeneralIni)
       Next i
     End If
     'Installationsschlüsselworte mit Werten aus aktuell installierter INI-Datei füllen.
     INI_CopySection("Installation", sGeneralIniFile, sLoadLocalGeneralIni)
     '4) Umbenennen des aktuellen generellen INI-Files in ALTEREL.xxx file und kopieren der aktualiserten INI-Datei nach ALTEREL.ini
     If My.Computer.FileSystem.FileExists(sGeneralINIshort & "ALTEREL." & CStr(iINIVersion)) Then My.Computer.FileSystem.DeleteFile(sGeneralINIshort & "ALTEREL." & CStr(iINIVersion))
     ' The old file becomes ALTEREL.<old version>. An earlier backup with that name is deleted
     ' first so the rename can succeed.
     Microsoft.VisualBasic.Rename(sGeneralIniFile, sGeneralINIshort & "ALTEREL." & CStr(iINIVersion))
     Microsoft.VisualBasic.Rename(sLoadLocalGeneralIni, sGeneralIniFile)
     ' The new version is recorded only after both renames have gone through.
     iActualCAD44INIversion = iCAD44FileVersion
     Return True
   End If
 End Function

 ''' <summary>
 ''' A given file name is fetched directly over the csCommDownloadLink channel and saved as
 ''' psLocalFileName.
 ''' </summary>
 Public Function DownloadFileFromHomelink(ByVal psFileName As String, ByVal psLocalFileName As String) As Boolean
   If isEmpty(psFileName) Then Return DownloadChosenFile(psLocalFileName)                     'ohne Dateinamen: Auswahl im DownloadScreen, psLocalFileName ist der Zielordner
   Return FileDownload(psFileName, psLocalFileName, csCommDownloadLink, "", "")
 End Function

 ''' <summary>
 ''' Delegates to IniFileFound with the constants for the user INI file name and its registry entry.
 ''' </summary>
 Public Function UserIniFileFound(ByRef psUserIniFile As String) As Boolean
   Return IniFileFound(psUserIniFile, csCAD44UIni, csCAD44RegUserIniFile)
 End Function

End Class
