Option Strict Off
Option Explicit On

Imports System.Net.Mail
Imports System.Windows.Forms.ToolStrip
Imports Inventor
Imports Microsoft.Win32
Imports System.IO

Namespace bralano
Partial Public Class _
    StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    ''' <summary>
    ''' Both inputs are ";"-separated lists in the order name;type;grounding;flexible;adaptive. A
    ''' differing actual value turns colStop, and the expected label appears in colGo only on a
    ''' mismatch.
    ''' </summary>
    Sub NewComponentTab(ByRef MatchingDialog As MatchingComponentsDialog, psAdditionalComponent As String, psMissingComponent As String, piScore As Integer, Optional psMessage As String = "")
        sDebugProcedure = "NewComponentTab"
        sDebugPlace = "Start NewComponentTab"
        DebugMsgBox(sDebugPlace, 3)
        'Controls
        sDebugPlace = "Initialize Controls"
        DebugMsgBox(sDebugPlace, 3)
        Dim ComponentTab As New TabPage()
        Dim ComponentControl As New ComponentUserControl()
        'Init variable
        sDebugPlace = "Initialize variables"
        DebugMsgBox(sDebugPlace, 3)
        Dim asValueComponent As String() = psAdditionalComponent.Split(New Char() {";"c})
        Dim asExpectedComponent As String() = psMissingComponent.Split(New Char() {";"c})
        ' Number of positions present in both field lists. For example, actual "a;b;c" (upper
        ' bound 2) and expected "a;b" (upper bound 1) give 2.
        Dim iPropertiesCounter As Integer = Math.Min(asValueComponent.GetUpperBound(0), asExpectedComponent.GetUpperBound(0)) + 1
        ' True when the expected list is no longer than the actual one. Positions past the shared
        ' count then exist only on the actual side; otherwise they exist only on the expected
        ' side.
        Dim bSameExpectingPropertiesCounter As Boolean = iPropertiesCounter = (asExpectedComponent.GetUpperBound(0) + 1)

        Dim iIndexComponentProperty As Integer
        Dim sActualValue As String
        Dim sExpectedValue As String
        sDebugPlace = "Start Loop"
        DebugMsgBox(sDebugPlace, 3)
        ' Always five properties, in this order: name, type, grounding, flexible, adaptive.
        ' Positions beyond both lists get empty strings, so a missing field shows as "No" or as an
        ' unchecked box.
        For iIndexComponentProperty = 0 To 4
            sDebugPlace = "Set loop variables"
            DebugMsgBox(sDebugPlace & " - " & CStr(iIndexComponentProperty), 3)
            If iIndexComponentProperty < iPropertiesCounter Then
                sExpectedValue = asExpectedComponent(iIndexComponentProperty)
                sActualValue = asValueComponent(iIndexComponentProperty)
            ElseIf iIndexComponentProperty < (Math.Max(asValueComponent.GetUpperBound(0), asExpectedComponent.GetUpperBound(0)) + 1) Then
                If bSameExpectingPropertiesCounter Then
                    sExpectedValue = ""
                    sActualValue = asValueComponent(iIndexComponentProperty)
                Else
                    sExpectedValue = asExpectedComponent(iIndexComponentProperty)
                    sActualValue = ""
                End If
            Else
                sExpectedValue = ""
                sActualValue = ""
            End If

            sDebugPlace = "Select"
            DebugMsgBox(sDebugPlace & " - " & CStr(iIndexComponentProperty), 3)
            Select Case iIndexComponentProperty
                Case 0
                    If Not areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueNameLabel.ForeColor = colStop
                        ComponentControl.ExpectedNameLabel.ForeColor = colGo
                        ComponentControl.ExpectedNameLabel.Visible = True
                        ComponentControl.ExpectedNameLabel.Text = PrettifyComponent(sExpectedValue, True, "", False)
                    End If
                    ComponentControl.ValueNameLabel.Text = PrettifyComponent(sActualValue, True, "", True)
                Case 1
                    If Not areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueTypeLabel.ForeColor = colStop
                        ComponentControl.ExpectedTypeLabel.ForeColor = colGo
                        ComponentControl.ExpectedTypeLabel.Visible = True
                        ComponentControl.ExpectedTypeLabel.Text = GetText(sExpectedValue, sExpectedValue, "", "", "")
                    End If
                    ComponentControl.ValueTypeLabel.Text = GetText(sActualValue, sActualValue, "", "", "")
                Case 2
                    If Not areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueFixedLabel.ForeColor = colStop
                        ComponentControl.ExpectedFixedLabel.ForeColor = colGo
                        ComponentControl.ExpectedFixedLabel.Visible = True
                        If isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedFixedLabel.Text = GetText("No", "Nein", "", "", "")
                        Else
                            ' Expected grounding may list several ":"-separated targets in the
                            ' form "x@target". Only the part after "@" is shown.
                            Dim asExpectedGrounding As String() = sExpectedValue.Split(":"c)
                            ComponentControl.ExpectedFixedLabel.Text = ""
                            For i = 0 To asExpectedGrounding.GetUpperBound(0)
                                If isNotEmpty(asExpectedGrounding(i)) Then
                                    Dim asExpectedGroundingTo As String() = asExpectedGrounding(i).Split("@"c)
                                    If asExpectedGroundingTo.GetUpperBound(0) > 0 Then
                                        If (i > 0) Then
                                            ComponentControl.ExpectedFixedLabel.Text &= ", "
                                        End If
                                        ComponentControl.ExpectedFixedLabel.Text &= "an " & asExpectedGroundingTo.GetValue(1)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If isEmpty(sActualValue) Then
                        ComponentControl.ValueFixedLabel.Text = GetText("No", "Nein", "", "", "")
                    Else
                        Dim asActualGrounding As String() = sActualValue.Split("@"c)
                        If asActualGrounding.GetUpperBound(0) > 0 Then
                            ComponentControl.ValueFixedLabel.Text = GetText("Grounded_TO", "an " & asActualGrounding.GetValue(1), asActualGrounding.GetValue(1), "", "")
                        End If
                    End If
                Case 3
                    ' "SomeTimesFlexible" accepts either state, so no mismatch is marked and the
                    ' expected box stays hidden.
                    If Not areEqual(sActualValue, sExpectedValue) And Not areEqual(sExpectedValue, "SomeTimesFlexible") Then
                        ComponentControl.ValueFlexibleCheckBox.ForeColor = colStop
                        ComponentControl.ValueFlexibleCheckBox.BackColor = colStop
                        ComponentControl.ExpectedFlexibleCheckBox.ForeColor = colGo
                        ComponentControl.ExpectedFlexibleCheckBox.Visible = True
                        ' Any non-empty value counts as checked.
                        If isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedFlexibleCheckBox.Checked = False
                        Else
                            ComponentControl.ExpectedFlexibleCheckBox.Checked = True
                        End If
                    End If
                    If isEmpty(sActualValue) Then
                        ComponentControl.ValueFlexibleCheckBox.Checked = False
                    Else
                        ComponentControl.ValueFlexibleCheckBox.Checked = True
                    End If
                Case 4
                    If Not areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueAdaptiveCheckBox.ForeColor = colStop
                        ComponentControl.ValueAdaptiveCheckBox.BackColor = colStop
                        ComponentControl.ExpectedAdaptiveCheckBox.ForeColor = colGo
                        ComponentControl.ExpectedAdaptiveCheckBox.Visible = True
                        ComponentControl.ExpectedAdaptiveCheckBox.Visible = True
                        If isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedAdaptiveCheckBox.Checked = False
                        Else
                            ComponentControl.ExpectedAdaptiveCheckBox.Checked = True
                        End If
                    End If
                    If isEmpty(sActualValue) Then
                        ComponentControl.ValueAdaptiveCheckBox.Checked = False
                    Else
                        ComponentControl.ValueAdaptiveCheckBox.Checked = True
                    End If
            End Select
        Next

        ' Score -1 marks a plain property view. Otherwise tabs are numbered from the current
        ' count, e.g. with two tabs present the new one reads "Alternative 3".
        If piScore = -1 Then
            ComponentTab.Text = GetText("Component_Properties", "Komponenteneigenschaften", "", "", "")
        Else
            ComponentTab.Text = GetText("Alternative", "Alternative ", "", "", "") & (MatchingDialog.ComponentTabControl.TabPages.Count + 1)
        End If

        If Not isEmpty(psMessage) Then
            ComponentControl.ComponentErrorLabel.Visible = True
            ComponentControl.ComponentErrorLabel.Text = psMessage
        End If

        ' The tab is added only after every label is set.
        ComponentTab.Controls.Add(ComponentControl)
        MatchingDialog.ComponentTabControl.TabPages.Add(ComponentTab)
    End Sub

    Function ItemsNotice(
        pasItems As String(),
        piUptoIndex As Integer,
        psType As String,
        psKind As String
    ) As String
        Dim sNotice As String = ""
        ' The header key is built from type and kind, e.g. "Additional_Component".
        sNotice = GetText(psType & "_" & psKind, psType & "_" & psKind, "", "", "") & vbNewLine & vbNewLine
        ' Additional and double items come from the student's file and are written with user
        ' casing.
        Dim bUserInput As Boolean = areEqual(psType, "Additional") Or areEqual(psType, "Double")
        ' piUptoIndex is a count and must not exceed the array length. An unknown kind skips every
        ' item but keeps the header.
        For i = 0 To piUptoIndex - 1
            If Not isEmpty(pasItems(i)) Then    'addedd to avoid empty strings
                Select Case psKind
                    Case "Constraint"
                        sNotice &= WriteConstraint(pasItems(i), , bUserInput)
                    Case "Component"
                        ' The uncertain-geometry marker is removed before writing.
                        sNotice &= WriteComponent(ReplaceUncertainGeometryMarker(pasItems(i), ""), bUserInput)
                    Case "ConstElem"
                        sNotice &= WriteConstElem(pasItems(i), bUserInput)
                    Case Else
                        Continue For
                End Select
            End If
        Next
        sNotice &= vbNewLine
        Return sNotice
    End Function

    Function WriteComponent(psComponent As String, Optional pbUserInput As Boolean = False) As String
        If isEmpty(psComponent) Then
            Return ""
        Else
            Dim asComponent As String() = psComponent.Split(";")
            ' Non-empty input needs at least name;type, otherwise the second field does not exist.
            Return PrettifyComponent(asComponent(0), True, "", pbUserInput) & " (" & GetText(asComponent(1), asComponent(1), "", "", "") & ")" & vbNewLine
        End If
    End Function

    Function WriteConstraint(
        psConstraint As String,
        Optional psUncertainGeometryMarker As String = "",
        Optional pbUserInput As Boolean = False
    ) As String
        'Surrounding code takes care of empty input
        'called by ItemsNotice
        Dim asAtoms() As String = psConstraint.Split(";"c)


        Dim sPrettyConstraint As String
        If pbUserInput Then
            sPrettyConstraint = CapitalizeString(LowerToUser(asAtoms(0))) & vbNewLine
        Else
            ' Compared case-insensitively and used unchanged, because ProperCase would turn "BKS
            ' zu BKS" into "Bks Zu Bks".
            If areEqual(asAtoms(0).ToLower, GetText("BKS2BKS", "BKS zu BKS", "", "", "").ToLower) Then
                sPrettyConstraint = GetText("BKS2BKS", "BKS zu BKS", "", "", "") & vbNewLine
            Else
                sPrettyConstraint = StrConv(asAtoms(0), VbStrConv.ProperCase) & vbNewLine
            End If
        End If

        Dim sFirstComponent As String = ""
        Dim sSecondComponent As String = ""
        sFirstComponent = GetText("First_Component", "1. Komponente", "", "", "") & ": " & PrettifyComponent(asAtoms(1), True, psUncertainGeometryMarker, pbUserInput) & vbNewLine
        sSecondComponent = GetText("Second_Component", "2. Komponente", "", "", "") & ": " & PrettifyComponent(asAtoms(2), True, psUncertainGeometryMarker, pbUserInput) & vbNewLine
        sPrettyConstraint &= "   " & sFirstComponent & "   " & sSecondComponent & vbNewLine
        Return sPrettyConstraint
    End Function

    Function WriteConstElem(psConstElem As String, Optional pbUserInput As Boolean = False) As String
        sDebugProcedure = "WriteConstElem"

        If isEmpty(psConstElem) Then
            Return ""
        End If

        Dim asConstElem As String() = psConstElem.Split(";")
        Dim sPrettyConstElem As String = PrettifyComponent(asConstElem(0), True, "", pbUserInput)

        If pbUserInput Then sPrettyConstElem = LowerToUser(sPrettyConstElem) Else sPrettyConstElem = ComponentToUpper(sPrettyConstElem, "?")

        ' The field count selects the format. Two fields give a name only, three give name plus
        ' type, and otherwise the element is a coordinate system.
        If asConstElem.GetUpperBound(0) = 1 Then
            Dim asConstElemAtom As String() = sPrettyConstElem.Split(" ")
            If pbUserInput Then asConstElemAtom(0) = LowerToUser(asConstElemAtom(0)) Else asConstElemAtom(0) = ComponentToUpper(asConstElemAtom(0), "?")
            sPrettyConstElem = Join(asConstElemAtom, " ") & vbNewLine
        ElseIf asConstElem.GetUpperBound(0) = 2 Then
            If asConstElem(1).StartsWith("arbeits") Then
                ' The fallback text capitalizes the first letter, e.g. "arbeitsebene" becomes
                ' "Arbeitsebene".
                sPrettyConstElem &= " [" & GetText(asConstElem(1), Strings.Left(asConstElem(1), 1).ToUpper & Mid(asConstElem(1), 2), "", "", "") & "]" & vbNewLine
            Else
                ' For user input, the prettified form is discarded and the raw name is recased
                ' instead.
                If pbUserInput Then sPrettyConstElem = LowerToUser(asConstElem(0))

                If areEqual(asConstElem(1), "ReferenceFeature") Then
                    ' All three separators are mapped to ":" so that one Split yields the parts.
                    ' At least one separator must be present, or index 1 does not exist.
                    sPrettyConstElem = sPrettyConstElem.Replace("::", ":")
                    sPrettyConstElem = sPrettyConstElem.Replace(">>", ":")
                    sPrettyConstElem = sPrettyConstElem.Replace("##", ":")
                    Dim asRefFeat() As String = sPrettyConstElem.Split(":")
                    If pbUserInput Then asRefFeat(1) = " " & LowerToUser(asRefFeat(1)) Else asRefFeat(1) = " " & ComponentToUpper(asRefFeat(1), "?")
                    sPrettyConstElem = Join(asRefFeat, ":")
                End If
                Dim sFeatureWithElem As String = ""
                ' Builds the enum member name from the type field, e.g. "BendFeature" gives
                ' "kBendFeatureObject". Bend and thread features use the key without a name; both
                ' keys share the same German fallback.
                Select Case "k" & asConstElem(1) & "Object"
                    Case ObjectTypeEnum.kBendFeatureObject.ToString, ObjectTypeEnum.kThreadFeatureObject.ToString
                        sFeatureWithElem = "Feature_With"
                    Case Else
                        sFeatureWithElem = "Feature_With_Name"
                End Select
                sPrettyConstElem = GetText(sFeatureWithElem, GetText(asConstElem(1), asConstElem(1), "", "", "") & " mit ", GetText(asConstElem(1), asConstElem(1), "", "", ""), "", "") & sPrettyConstElem & vbNewLine
            End If
        Else
            ' This branch reads fields 1 to 6, so it expects seven fields: name, origin x|y|z and
            ' three rotation angles.
            sPrettyConstElem &= vbNewLine & "    " & GetText("BKS_Origin", "Ursprung", "", "", "") & ": "
            sPrettyConstElem &= "(" & asConstElem(1) & "|"
            sPrettyConstElem &= asConstElem(2) & "|"
            sPrettyConstElem &= asConstElem(3) & ")" & vbNewLine
            sPrettyConstElem &= "    " & GetText("Rotation_Angle_Set", "Drehwinkel-Satz", "", "", "") & ": "
            sPrettyConstElem &= "[" & asConstElem(4) & "|"
            sPrettyConstElem &= asConstElem(5) & "|"
            sPrettyConstElem &= asConstElem(6) & "]" & vbNewLine
        End If
        Return sPrettyConstElem
    End Function

    Sub MatchConstElem(
        psAdditionalConstEleme As String,
        piMissingConstEleme As Integer,
        pasMissingConstEleme As String(),
        paiScoringConstEleme As Integer(),
        paiScoringIndices As Integer(),
        pbLastMatchingDialog As Boolean
    )
        sDebugProcedure = "MatchConstElem"
        Dim frmConstElem As New MatchingConstElemsDialog
        Dim iCheckingIndex As Integer
        For iCheckingIndex = 0 To piMissingConstEleme - 1
            ' Keeps candidates with at most iMatchingThreshold differences. Scores and indices are
            ' parallel arrays; each index points into pasMissingConstEleme.
            If paiScoringConstEleme(iCheckingIndex) < (iMatchingThreshold + 1) Then
                NewConstElemTab(frmConstElem, psAdditionalConstEleme, pasMissingConstEleme(paiScoringIndices(iCheckingIndex)), paiScoringConstEleme(iCheckingIndex), "")
            End If
        Next
        ' No candidate qualified, so a single tab is built with the element on both sides, score
        ' -1 and an explanatory message.
        If frmConstElem.ConstElemsTabControl.TabPages.Count = 0 Then
            NewConstElemTab(frmConstElem, psAdditionalConstEleme, psAdditionalConstEleme, -1, GetText("No_Near_ConstElem", "Es wurde keine matchendes Konstruktionselement mit weniger als " & (iMatchingThreshold + 1) & " Unterschieden gefunden.", (iMatchingThreshold + 1), "", ""))
        End If
        frmConstElem.Icon = iconCConstElemsmall
        frmConstElem.Text = GetText("Title_ConstElem_Matching", "Hinweise zur Fehlerbehebung bei Konstruktionselementen", "", "", "")

        ' In the last dialog of a run there is nothing to cancel, so only the exit button remains.
        If pbLastMatchingDialog Then
            frmConstElem.ExitButton.Text = GetText("CloseLabel", "Beenden", "", "", "")
            frmConstElem.CancelCheckButton.Visible = False
        End If


        frmConstElem.ShowDialog()
        ' Read after the modal dialog closes; the class field carries the user's choice back to
        ' the caller.
        bContinue = frmConstElem.bContinue
    End Sub
    Public Function GetExpectedData(
                ByVal psActualFile As String,
                ByVal psKind As String,
                ByRef pasCompareData As String(),
        poDocumentType As DocumentTypeEnum,
        Optional pbUserCheck As Boolean = True
    ) As Boolean
        'Returns false if the Expected data could not be determined for example if current file not belongs to course data
        sDebugProcedure = "GetExpectedData"


        Dim sActualShortFileName As String
        Dim sCategory As String
        Dim sNormalizedFileName As String
        Dim sDesignParameterKey As String
        Dim sWorkSpacePath As String


        sDebugPlace = "Start GetExpectedData"
        DebugMsgBox(sDebugPlace, 3)
        ' An unsaved document has no file name, so nothing can be looked up.
        If isEmpty(psActualFile) Then
            If pbUserCheck Then
                CAD44MessageBox(GetText("Please_Save_First_Then_Check", "Vor der Überprüfung bitte die Datei speichern", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
            Return False
        End If

        sDebugPlace = "First Checks"
        DebugMsgBox(sDebugPlace, 3)
        Select Case psKind
            Case "Constraint"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    If pbUserCheck Then
                        CAD44MessageBox(GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
            Case "Component"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    If pbUserCheck Then
                        CAD44MessageBox(GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
            Case "ConstElem"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject And poDocumentType <> DocumentTypeEnum.kPartDocumentObject Then
                    If pbUserCheck Then
                        CAD44MessageBox(GetText("Only_Assemblies_Or_Parts_Are_Handled", "Es werden nur Bauteile und -gruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
        End Select
        'Hier wird aus dem übergebenen filename der Projektpfad ausgesucht
        'und der Dateiname entsprechend richtig zerteilt
        sWorkSpacePath = GetWorkSpacePath()
        ' Removing the workspace prefix makes the name project-relative. A file outside the
        ' workspace keeps its full path.
        sActualShortFileName = psActualFile.Replace(GetWorkSpacePath(), "")
        psActualFile = GetNormalizedFileName(sActualShortFileName)
        'ALTEREL file
        ReDim pasCompareData(-1)
        Select Case psKind
            Case "Constraint"
                sCategory = "Beziehungen:"
            Case "Component"
                sCategory = "Komponenten:"
            Case "ConstElem"
                sCategory = "Konstruktionselemente:"
            Case Else
                MsgBox("Wrong kind of object")
                Return False
        End Select
        sDebugPlace = "FillArray"
        DebugMsgBox(sDebugPlace, 3)
        sNormalizedFileName = psActualFile.ToLower
        ' Lookup cascade: each later step runs only while nothing has been found, so the first
        ' matching key wins. Reordering the steps changes which INI entry a file gets.
        GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
        'one additional possibilitie is that there is a combination with a FirstName
        sDebugPlace = "Check combination with replace string for firstname"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            sNormalizedFileName = psActualFile.ToLower
            sNormalizedFileName = ReplaceFirstname(sNormalizedFileName, "_" & sReplaceStringFirstName)
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
        End If
        sDebugPlace = "Check combination with firstname"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            sNormalizedFileName = psActualFile.ToLower
            sNormalizedFileName = ReplaceFirstname(sNormalizedFileName, "")
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
        End If
        'another possibilities that Security backups comes into play
        sDebugPlace = "Check if file is security backup"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            If isNotPreviousVersion(psActualFile) Then
                sNormalizedFileName = DeDerivateFile(psActualFile, "_", "")
                GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
            End If
        End If


        sDebugPlace = "Check if double name in different projects"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            sNormalizedFileName = GetProjectType(GetActualProject()) & ":" & psActualFile.ToLower
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
        End If
        'another possibilities that Security backups comes into play
        sDebugPlace = "Check if file is security backup and double name in different projects"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            If isNotPreviousVersion(psActualFile) Then
                sNormalizedFileName = GetProjectType(GetActualProject()) & ":" & DeDerivateFile(psActualFile, "_", "")
                GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
            End If
        End If
        'additional possibility if a tutor is using the addin
        sDebugPlace = "Check if tutor Is using the addin"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 And bTutorMode Then
            sNormalizedFileName = psActualFile.ToLower
            ' Mid is 1-based, so this drops the first nine characters of the name.
            If sNormalizedFileName.StartsWith("partner") Then sNormalizedFileName = Mid(sNormalizedFileName, 10)
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, sGeneralIniFile)
        End If
        sDebugPlace = "Existence test"
        DebugMsgBox(sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            'Datei nicht in der ALTEREL-Richtlinie zu finden
            If belongsToCAD44Universe(psActualFile, True) Then
                WriteItemCheck(pbUserCheck, sActualShortFileName, GetProjectName, psKind, "OK", "")
                ' The file is a course file but has no expected entries. Returning a single empty
                ' entry keeps the array non-empty and reports success.
                pasCompareData = {""}
                Return True
            Else
                WriteItemCheck(pbUserCheck, sActualShortFileName, GetProjectName, psKind, "NotOK", "")
                If pbUserCheck Then
                    Dim sNoCAD44message As String = GetText("No_ALTEREL_File", "Die Datei mit dem Namen " & vbNewLine & sActualShortFileName & vbNewLine & "gehört nicht zum ALTEREL-Kurs." & vbNewLine, sActualShortFileName, "", "")
                    Dim bPresumablyOK As Boolean = True
                    ' A drive letter such as "C:\..." puts ":" at position 2, which means the
                    ' workspace prefix was not removed, so the file lies outside the project path.
                    If areEqual(Mid(psActualFile, 2, 1), ":") Then  'for many reasons other errors are possible if psActualFile is not passed without path
                        sNoCAD44message &= vbNewLine & vbNewLine & GetText("File_Not_In_Project", "Die Datei " & psActualFile & " liegt nicht im Projektpfad", psActualFile, "", "")
                        bPresumablyOK = False
                    End If
                    'Other explanation why is it not part of ALTEREL: it is simply in the wrong directory
                    If bPresumablyOK Then
                        Dim sPathOverFilename As String = DeDerivateFile(Path.GetFileName(psActualFile).ToLower, "?", "")
                        sPathOverFilename = GetNormalizedFileName(sPathOverFilename)
                        ' The leading backslash makes EndsWith match a whole file name. For
                        ' example, "\plate.ipt" does not match "...\baseplate.ipt".
                        sPathOverFilename = "\" & sPathOverFilename
                        For Each xCAD44File In asCAD44Files
                            If xCAD44File.EndsWith(sPathOverFilename) Then
                                Dim sCorrectPath As String = Path.GetDirectoryName(xCAD44File)
                                sCorrectPath = ComponentToUpper(sCorrectPath, "_")
                                sNoCAD44message &= vbNewLine & vbNewLine & GetText("File_In_Wrong_Directory", "Die Datei " & psActualFile & " soll im Verzeichnis " & sCorrectPath & " liegen.", psActualFile, sCorrectPath, "")
                                bPresumablyOK = False
                                Exit For
                            End If
                        Next
                        'check if file is an outside course file and should be moved to the root or begin of the project
                        If bPresumablyOK Then
                            sPathOverFilename = DeDerivateFile(Path.GetFileName(psActualFile).ToLower, "_", "")
                            sPathOverFilename = GetNormalizedFileName(sPathOverFilename)
                            ' Array.IndexOf needs an exact match, so only list entries with no
                            ' directory part qualify.
                            If Array.IndexOf(asCAD44Files, sPathOverFilename) > -1 Then
                                sNoCAD44message &= vbNewLine & vbNewLine & GetText("File_In_Belongs_To_Root", "Die Datei " & psActualFile & " soll auf der Ebene des Projektpfads liegen.", psActualFile, "", "")
                                bPresumablyOK = False
                            End If
                        End If
                    End If
                    'And finally look if it is a mistake, doing it last because it needs a lot of processing
                    If bPresumablyOK Then
                        Dim sNearestCADFile As String = NearestMatchCAD44File(psActualFile)
                        If Not isEmpty(sNoCAD44message) Then
                            sNoCAD44message &= vbNewLine & vbNewLine & GetText("Levenshtein_Message", vbNewLine & "Geringster Abweichung zu " & psActualFile & ": " & sNearestCADFile, psActualFile, sNearestCADFile, "")
                        End If
                    End If
                    CAD44MessageBox(sNoCAD44message, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End If
                Return False
            End If
        End If
        'If caddir and correct data found expand data
        sDesignParameterKey = GetDesignParameterINIKey(sCategory & sNormalizedFileName, GetValueDesignParameter, GetActualProject)
        If areNotEqual(sCategory & sNormalizedFileName, sDesignParameterKey) Then
            GetExpectedDataFromIni(psKind, sDesignParameterKey, pasCompareData, sGeneralIniFile)
        End If
        sDebugPlace = "End GetExpectedData"
        Return True
    End Function
    ''' <summary>
    ''' Identical strings lower the score by piEqualSubstractor. Strings closer than
    ''' iLevenshteinThreshold lower it by piUnequalSubstractor, minus their distance. Any other pair
    ''' leaves it unchanged.
    ''' </summary>
    Function LevenshteinThresholdScoring(
        ByVal psString1 As String,
        ByVal psString2 As String,
        ByVal piTempScore As Integer,
        piEqualSubstractor As Integer,
        piUnequalSubstractor As Integer
    ) As Integer
        ' Example with score 10, equal 5, unequal 3, threshold 4: distance 0 gives 5, distance 2
        ' gives 10-3+2=9, and distance 4 gives 10.
        Dim iTermDistance As Integer = LevenshteinDistance(psString1, psString2)
        If iTermDistance = 0 Then
            piTempScore -= piEqualSubstractor
        ElseIf iTermDistance < iLevenshteinThreshold Then
            piTempScore = piTempScore - piUnequalSubstractor + iTermDistance
        End If
        Return piTempScore
    End Function

    Function PathesAndChecksOK(
        psKind As String,
        poDocument As Document,
        pbUserCheck As Boolean,
        pbCheckComponentChecked As Boolean,
        Optional pbForceComponentChecked As Boolean = False
    ) As Boolean

        ' Nothing to check when both checks are off.
        If pbCheckComponentChecked = False And bCheckComponentReferences = False Then Return True

        If poDocument.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject _
            And poDocument.DocumentType <> DocumentTypeEnum.kPartDocumentObject Then Return True

        If Not areEqual(psKind, "Component") And Not areEqual(psKind, "ConstElem") Then Return True
        ' Construction-element checks look at referenced files of parts only.
        If areEqual(psKind, "ConstElem") And poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then Return True
        Dim sWorkSpacePath As String = GetWorkSpacePath
        Dim sActualShortFileName As String = poDocument.FullFileName.Replace(sWorkSpacePath, "") 'Project homeless
        Dim sNoProjectPathedComponents As String = ""   'Project homeless
        Dim sNoCheckedComponents As String = ""
        Dim sMessage As String = ""
        Dim bPresumablyOK As Boolean = True

        ' ReferencedDocuments is 1-based.
        For iDocumentIndex As Integer = 1 To poDocument.ReferencedDocuments.Count
            Dim sComponentPath As String = poDocument.ReferencedDocuments(iDocumentIndex).FullFileName
            ' Files under the workspace are checked for completed checks. Any other file is
            ' reported as outside the project.
            If sComponentPath.StartsWith(sWorkSpacePath) Then
                If pbCheckComponentChecked Then
                    sComponentPath = sComponentPath.Replace(sWorkSpacePath, "")
                    If Not CompleteItemCheckOK(GetCheckFileName(sComponentPath), GetProjectName, poDocument.ReferencedDocuments(iDocumentIndex)) Then
                        sNoCheckedComponents &= sComponentPath & vbNewLine
                    End If
                End If
            Else
                If bCheckComponentReferences Then
                    sNoProjectPathedComponents &= sComponentPath & vbNewLine    'Project homeless
                End If
            End If
        Next

        If Not isEmpty(sNoProjectPathedComponents) Then 'Project homeless
            sMessage = GetText("Files_Which_Dont_Belong_To_Project", "Folgende Dateien sind nicht im Projektpfad zu finden: " & vbNewLine & vbNewLine & sNoProjectPathedComponents, sNoProjectPathedComponents, "", "")
            ' Records an error code such as "Component3;". Codes are kept even when no message is
            ' shown.
            sGeometryErrors &= psKind & "3" & ";"
            ' Once False, bPresumablyOK stays False, because each later result is combined with
            ' And.
            bPresumablyOK = bPresumablyOK And ignoreCheck(bForceComponentReferences, sActualShortFileName, "012")
        End If
        If Not isEmpty(sNoCheckedComponents) Then
            If isNotEmpty(sMessage) Then sMessage &= vbNewLine & vbNewLine
            sMessage &= GetText("Assemblies_With_Missing_Checks", "Folgende Baugruppen haben nicht alle Überprüfungen: " & vbNewLine & vbNewLine & sNoCheckedComponents, sNoCheckedComponents, "", "")
            sGeometryErrors &= psKind & "4" & ";"
            ' Forcing the completed-check rule applies only to user-started checks.
            bPresumablyOK = bPresumablyOK And ignoreCheck(pbForceComponentChecked And pbUserCheck, sActualShortFileName, "013")
        End If
        If Not isEmpty(sMessage) And pbUserCheck Then
            CAD44MessageBox(sMessage, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If
        Return bPresumablyOK
    End Function

End Class
End Namespace
