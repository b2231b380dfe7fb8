' Builds the user-facing feedback that compares a CAD document's components, constraints and
' construction elements with expected data kept in an ini file. NewComponentTab and MatchConstElem
' fill tabbed comparison dialogs. ItemsNotice uses WriteComponent, WriteConstraint and
' WriteConstElem to turn semicolon-separated item records into readable text blocks.
' GetExpectedData finds the expected records for a file by trying a fixed sequence of ini keys,
' and PathesAndChecksOK checks the documents an assembly or part refers to. The methods share
' state through cad44instance (debug place, colours, thresholds, file lists) and through the class
' fields bContinue and sGeometryErrors, which later callers read.
Option Strict Off
Option Explicit On

Imports System.Net.Mail
Imports System.Windows.Forms.ToolStrip
Imports Inventor
Imports Microsoft.Win32
Imports System.IO

Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    ''' <summary>
    ''' Builds one tab that compares an actual component record with an expected one and appends it
    ''' to the dialog's tab control. Both records are semicolon-separated, and their first five
    ''' fields feed the name, type, fixed, flexible and adaptive controls in that order. A field
    ''' that differs is drawn in colStop and its expected value is revealed in colGo. Tabs are
    ''' numbered in the order they are added.
    ''' </summary>
    Sub NewComponentTab(ByRef MatchingDialog As MatchingComponentsDialog, psAdditionalComponent As String, psMissingComponent As String, piScore As Integer, Optional psMessage As String = "")
        ' sDebugProcedure and sDebugPlace are shared fields, so each step overwrites them and
        ' DebugMsgBox at level 3 reports the latest one.
        cad44instance.sDebugProcedure = "NewComponentTab"
        cad44instance.sDebugPlace = "Start NewComponentTab"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        'Controls
        cad44instance.sDebugPlace = "Initialize Controls"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        Dim ComponentTab As New TabPage()
        Dim ComponentControl As New ComponentUserControl()
        'Init variable
        cad44instance.sDebugPlace = "Initialize variables"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        Dim asValueComponent As String() = psAdditionalComponent.Split(New Char() {";"c})
        Dim asExpectedComponent As String() = psMissingComponent.Split(New Char() {";"c})
        ' Counts the fields present in both records. For example, actual "a;b;c" (upper bound 2)
        ' and expected "x;y" (upper bound 1) give Min(2,1)+1 = 2.
        Dim iPropertiesCounter As Integer = Math.Min(asValueComponent.GetUpperBound(0), asExpectedComponent.GetUpperBound(0)) + 1
        ' True when the expected record is the shorter one or both have the same length. For the
        ' 3-versus-2 example the count 2 equals the expected length 2, so the extra position 2
        ' takes "c" from the actual record and an empty expected value.
        Dim bSameExpectingPropertiesCounter As Boolean = iPropertiesCounter = (asExpectedComponent.GetUpperBound(0) + 1)

        Dim iIndexComponentProperty As Integer
        Dim sActualValue As String
        Dim sExpectedValue As String
        cad44instance.sDebugPlace = "Start Loop"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Always visits exactly five positions. Fields beyond the fifth are ignored, and positions
        ' past both records compare two empty strings, which never shows a mismatch.
        For iIndexComponentProperty = 0 To 4
            cad44instance.sDebugPlace = "Set loop variables"
            cad44instance.DebugMsgBox(cad44instance.sDebugPlace & " - " & CStr(iIndexComponentProperty), 3)
            ' Three cases: inside the common length both sides are read. Past it, only the longer
            ' record supplies a value and the other side stays empty. Past both records, both
            ' sides are empty.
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

            cad44instance.sDebugPlace = "Select"
            cad44instance.DebugMsgBox(cad44instance.sDebugPlace & " - " & CStr(iIndexComponentProperty), 3)
            ' Each position drives its own pair of value and expected controls.
            Select Case iIndexComponentProperty
                Case 0
                    ' Only a mismatch changes colours and reveals the expected label. When the
                    ' values match, the expected label keeps whatever state the user control gives
                    ' it.
                    If Not cad44instance.areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueNameLabel.ForeColor = cad44instance.colStop
                        ComponentControl.ExpectedNameLabel.ForeColor = cad44instance.colGo
                        ComponentControl.ExpectedNameLabel.Visible = True
                        ComponentControl.ExpectedNameLabel.Text = cad44instance.PrettifyComponent(sExpectedValue, True, "", False)
                    End If
                    ' The actual name is written in every case. Its last PrettifyComponent
                    ' argument is True, as for user input, while the expected name above passes
                    ' False.
                    ComponentControl.ValueNameLabel.Text = cad44instance.PrettifyComponent(sActualValue, True, "", True)
                Case 1
                    If Not cad44instance.areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueTypeLabel.ForeColor = cad44instance.colStop
                        ComponentControl.ExpectedTypeLabel.ForeColor = cad44instance.colGo
                        ComponentControl.ExpectedTypeLabel.Visible = True
                        ' The type string is passed to GetText as both key and default text.
                        ComponentControl.ExpectedTypeLabel.Text = cad44instance.GetText(sExpectedValue, sExpectedValue, "", "", "")
                    End If
                    ComponentControl.ValueTypeLabel.Text = cad44instance.GetText(sActualValue, sActualValue, "", "", "")
                Case 2
                    If Not cad44instance.areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueFixedLabel.ForeColor = cad44instance.colStop
                        ComponentControl.ExpectedFixedLabel.ForeColor = cad44instance.colGo
                        ComponentControl.ExpectedFixedLabel.Visible = True
                        ' An empty expected grounding is shown as the localized "No".
                        If cad44instance.isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedFixedLabel.Text = cad44instance.GetText("No", "Nein", "", "", "")
                        Else
                            ' An expected grounding may hold several ':'-separated entries of the
                            ' form "x@target". Only the target of each is shown, prefixed "an "
                            ' and joined by ", ". For example, "a@Base:b@Frame" becomes "an Base,
                            ' an Frame".
                            Dim asExpectedGrounding As String() = sExpectedValue.Split(":"c)
                            ComponentControl.ExpectedFixedLabel.Text = ""
                            For i = 0 To asExpectedGrounding.GetUpperBound(0)
                                If cad44instance.isNotEmpty(asExpectedGrounding(i)) Then
                                    Dim asExpectedGroundingTo As String() = asExpectedGrounding(i).Split("@"c)
                                    ' Entries without an '@' add no text.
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
                    If cad44instance.isEmpty(sActualValue) Then
                        ComponentControl.ValueFixedLabel.Text = cad44instance.GetText("No", "Nein", "", "", "")
                    Else
                        ' The actual grounding is read as a single "x@target" entry, and only the
                        ' part after the first '@' is used. Without an '@', the label text is left
                        ' unchanged.
                        Dim asActualGrounding As String() = sActualValue.Split("@"c)
                        If asActualGrounding.GetUpperBound(0) > 0 Then
                            ComponentControl.ValueFixedLabel.Text = cad44instance.GetText("Grounded_TO", "an " & asActualGrounding.GetValue(1), asActualGrounding.GetValue(1), "", "")
                        End If
                    End If
                Case 3
                    ' An expected value of "SomeTimesFlexible" accepts either state, so no
                    ' mismatch is highlighted for it.
                    If Not cad44instance.areEqual(sActualValue, sExpectedValue) And Not cad44instance.areEqual(sExpectedValue, "SomeTimesFlexible") Then
                        ComponentControl.ValueFlexibleCheckBox.ForeColor = cad44instance.colStop
                        ComponentControl.ValueFlexibleCheckBox.BackColor = cad44instance.colStop
                        ComponentControl.ExpectedFlexibleCheckBox.ForeColor = cad44instance.colGo
                        ComponentControl.ExpectedFlexibleCheckBox.Visible = True
                        ' Any non-empty value ticks the checkbox. Only an empty value counts as
                        ' not flexible.
                        If cad44instance.isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedFlexibleCheckBox.Checked = False
                        Else
                            ComponentControl.ExpectedFlexibleCheckBox.Checked = True
                        End If
                    End If
                    If cad44instance.isEmpty(sActualValue) Then
                        ComponentControl.ValueFlexibleCheckBox.Checked = False
                    Else
                        ComponentControl.ValueFlexibleCheckBox.Checked = True
                    End If
                Case 4
                    ' Same handling as the flexible field, but with no value that accepts both
                    ' states.
                    If Not cad44instance.areEqual(sActualValue, sExpectedValue) Then
                        ComponentControl.ValueAdaptiveCheckBox.ForeColor = cad44instance.colStop
                        ComponentControl.ValueAdaptiveCheckBox.BackColor = cad44instance.colStop
                        ComponentControl.ExpectedAdaptiveCheckBox.ForeColor = cad44instance.colGo
                        ComponentControl.ExpectedAdaptiveCheckBox.Visible = True
                        ComponentControl.ExpectedAdaptiveCheckBox.Visible = True
                        If cad44instance.isEmpty(sExpectedValue) Then
                            ComponentControl.ExpectedAdaptiveCheckBox.Checked = False
                        Else
                            ComponentControl.ExpectedAdaptiveCheckBox.Checked = True
                        End If
                    End If
                    If cad44instance.isEmpty(sActualValue) Then
                        ComponentControl.ValueAdaptiveCheckBox.Checked = False
                    Else
                        ComponentControl.ValueAdaptiveCheckBox.Checked = True
                    End If
            End Select
        Next

        ' A score of -1 gives the plain properties title. Any other score gives "Alternative" plus
        ' the current tab count plus one, so with two tabs already present the new one is numbered
        ' 3.
        If piScore = -1 Then
            ComponentTab.Text = cad44instance.GetText("Component_Properties", "Komponenteneigenschaften", "", "", "")
        Else
            ComponentTab.Text = cad44instance.GetText("Alternative", "Alternative ", "", "", "") & (MatchingDialog.ComponentTabControl.TabPages.Count + 1)
        End If

        ' The optional message is shown only when it is non-empty.
        If Not cad44instance.isEmpty(psMessage) Then
            ComponentControl.ComponentErrorLabel.Visible = True
            ComponentControl.ComponentErrorLabel.Text = psMessage
        End If

        ComponentTab.Controls.Add(ComponentControl)
        ' The tab is appended at the end, so the tab order follows the order of the calls.
        MatchingDialog.ComponentTabControl.TabPages.Add(ComponentTab)
    End Sub

    ''' <summary>
    ''' Builds a text block: a heading from GetText with the key psType &amp; "_" &amp; psKind (for
    ''' example "Missing_Component"), a blank line, then the first piUptoIndex items formatted by
    ''' kind, then a newline. piUptoIndex must not exceed the array length. An unknown psKind yields
    ''' only the heading and the trailing newline.
    ''' </summary>
    Function ItemsNotice(
        pasItems As String(),
        piUptoIndex As Integer,
        psType As String,
        psKind As String
    ) As String
        Dim sNotice As String = ""
        sNotice = cad44instance.GetText(psType & "_" & psKind, psType & "_" & psKind, "", "", "") & vbNewLine & vbNewLine
        ' Items of type "Additional" or "Double" come from the user's own file, so they are
        ' formatted as user input.
        Dim bUserInput As Boolean = cad44instance.areEqual(psType, "Additional") Or cad44instance.areEqual(psType, "Double")
        For i = 0 To piUptoIndex - 1
            If Not cad44instance.isEmpty(pasItems(i)) Then    'addedd to avoid empty strings
                Select Case psKind
                    Case "Constraint"
                        sNotice &= WriteConstraint(pasItems(i), , bUserInput)
                    Case "Component"
                        ' Component records go through ReplaceUncertainGeometryMarker with an
                        ' empty replacement before they are formatted.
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

    ''' <summary>
    ''' Turns "name;type" into the prettified name followed by the localized type in parentheses and
    ''' a newline. For example, "bolt;Part" becomes the prettified "bolt" plus " (" &amp;
    ''' GetText("Part") &amp; ")". A non-empty record must contain at least one ';'.
    ''' </summary>
    Function WriteComponent(psComponent As String, Optional pbUserInput As Boolean = False) As String
        If cad44instance.isEmpty(psComponent) Then
            Return ""
        Else
            Dim asComponent As String() = psComponent.Split(";")
            Return cad44instance.PrettifyComponent(asComponent(0), True, "", pbUserInput) & " (" & cad44instance.GetText(asComponent(1), asComponent(1), "", "", "") & ")" & vbNewLine
        End If
    End Function

    ''' <summary>
    ''' Expects at least three fields: the constraint name, the first component and the second
    ''' component. It returns the name line, two indented component lines and a blank line.
    ''' psUncertainGeometryMarker is passed on to PrettifyComponent for both components.
    ''' </summary>
    Function WriteConstraint(
        psConstraint As String,
        Optional psUncertainGeometryMarker As String = "",
        Optional pbUserInput As Boolean = False
    ) As String
        'Surrounding code takes care of empty input
        'called by ItemsNotice
        Dim asAtoms() As String = psConstraint.Split(";"c)


        Dim sPrettyConstraint As String
        ' User input is passed through LowerToUser and then capitalized. Otherwise the BKS-to-BKS
        ' name is compared, ignoring case, with its localized text and printed in that localized
        ' form, and any other name is put in proper case, so "flush" becomes "Flush".
        If pbUserInput Then
            sPrettyConstraint = cad44instance.CapitalizeString(cad44instance.LowerToUser(asAtoms(0))) & vbNewLine
        Else
            If cad44instance.areEqual(asAtoms(0).ToLower, cad44instance.GetText("BKS2BKS", "BKS zu BKS", "", "", "").ToLower) Then
                sPrettyConstraint = cad44instance.GetText("BKS2BKS", "BKS zu BKS", "", "", "") & vbNewLine
            Else
                sPrettyConstraint = StrConv(asAtoms(0), VbStrConv.ProperCase) & vbNewLine
            End If
        End If

        Dim sFirstComponent As String = ""
        Dim sSecondComponent As String = ""
        sFirstComponent = cad44instance.GetText("First_Component", "1. Komponente", "", "", "") & ": " & cad44instance.PrettifyComponent(asAtoms(1), True, psUncertainGeometryMarker, pbUserInput) & vbNewLine
        sSecondComponent = cad44instance.GetText("Second_Component", "2. Komponente", "", "", "") & ": " & cad44instance.PrettifyComponent(asAtoms(2), True, psUncertainGeometryMarker, pbUserInput) & vbNewLine
        sPrettyConstraint &= "   " & sFirstComponent & "   " & sSecondComponent & vbNewLine
        Return sPrettyConstraint
    End Function

    ''' <summary>
    ''' Formats one construction-element record, choosing the layout by field count: two fields,
    ''' three fields, or otherwise a coordinate system with an origin and rotation angles. The name
    ''' is first prettified and then recased: LowerToUser for user input, ComponentToUpper with "?"
    ''' otherwise.
    ''' </summary>
    Function WriteConstElem(psConstElem As String, Optional pbUserInput As Boolean = False) As String
        cad44instance.sDebugProcedure = "WriteConstElem"

        If cad44instance.isEmpty(psConstElem) Then
            Return ""
        End If

        Dim asConstElem As String() = psConstElem.Split(";")
        Dim sPrettyConstElem As String = cad44instance.PrettifyComponent(asConstElem(0), True, "", pbUserInput)

        If pbUserInput Then sPrettyConstElem = cad44instance.LowerToUser(sPrettyConstElem) Else sPrettyConstElem = cad44instance.ComponentToUpper(sPrettyConstElem, "?")

        ' With two fields, the first space-separated word of the prettified name is recased once
        ' more. The second field adds nothing to the output.
        If asConstElem.GetUpperBound(0) = 1 Then
            Dim asConstElemAtom As String() = sPrettyConstElem.Split(" ")
            If pbUserInput Then asConstElemAtom(0) = cad44instance.LowerToUser(asConstElemAtom(0)) Else asConstElemAtom(0) = cad44instance.ComponentToUpper(asConstElemAtom(0), "?")
            sPrettyConstElem = Join(asConstElemAtom, " ") & vbNewLine
        ElseIf asConstElem.GetUpperBound(0) = 2 Then
            ' Types starting with "arbeits" are appended in brackets. The default text capitalizes
            ' the first letter, so "arbeitsebene" defaults to "Arbeitsebene".
            If asConstElem(1).StartsWith("arbeits") Then
                sPrettyConstElem &= " [" & cad44instance.GetText(asConstElem(1), Strings.Left(asConstElem(1), 1).ToUpper & Mid(asConstElem(1), 2), "", "", "") & "]" & vbNewLine
            Else
                ' For user input the prettified text is replaced by the raw name after
                ' LowerToUser, so the PrettifyComponent result is dropped here.
                If pbUserInput Then sPrettyConstElem = cad44instance.LowerToUser(asConstElem(0))

                ' Reference features unify the separators "::", ">>" and "##" to ":" and recase
                ' the second segment with a leading space. For example, "Part1::face" becomes
                ' "Part1:" plus " " plus the recased "face". The name must contain one of these
                ' separators.
                If cad44instance.areEqual(asConstElem(1), "ReferenceFeature") Then
                    sPrettyConstElem = sPrettyConstElem.Replace("::", ":")
                    sPrettyConstElem = sPrettyConstElem.Replace(">>", ":")
                    sPrettyConstElem = sPrettyConstElem.Replace("##", ":")
                    Dim asRefFeat() As String = sPrettyConstElem.Split(":")
                    If pbUserInput Then asRefFeat(1) = " " & cad44instance.LowerToUser(asRefFeat(1)) Else asRefFeat(1) = " " & cad44instance.ComponentToUpper(asRefFeat(1), "?")
                    sPrettyConstElem = Join(asRefFeat, ":")
                End If
                Dim sFeatureWithElem As String = ""
                ' Builds an ObjectTypeEnum member name from the type: "BendFeature" becomes
                ' "kBendFeatureObject". Bend and thread features take the "Feature_With" text and
                ' every other type takes "Feature_With_Name".
                Select Case "k" & asConstElem(1) & "Object"
                    Case ObjectTypeEnum.kBendFeatureObject.ToString, ObjectTypeEnum.kThreadFeatureObject.ToString
                        sFeatureWithElem = "Feature_With"
                    Case Else
                        sFeatureWithElem = "Feature_With_Name"
                End Select
                ' The localized feature prefix, with " mit " in the default text, is put before
                ' the element name.
                sPrettyConstElem = cad44instance.GetText(sFeatureWithElem, cad44instance.GetText(asConstElem(1), asConstElem(1), "", "", "") & " mit ", cad44instance.GetText(asConstElem(1), asConstElem(1), "", "", ""), "", "") & sPrettyConstElem & vbNewLine
            End If
        Else
            ' Any other field count is treated as a coordinate system and needs at least seven
            ' fields. Fields 1 to 3 are shown as the origin "(x|y|z)" and fields 4 to 6 as the
            ' rotation angles "[a|b|c]".
            sPrettyConstElem &= vbNewLine & "    " & cad44instance.GetText("BKS_Origin", "Ursprung", "", "", "") & ": "
            sPrettyConstElem &= "(" & asConstElem(1) & "|"
            sPrettyConstElem &= asConstElem(2) & "|"
            sPrettyConstElem &= asConstElem(3) & ")" & vbNewLine
            sPrettyConstElem &= "    " & cad44instance.GetText("Rotation_Angle_Set", "Drehwinkel-Satz", "", "", "") & ": "
            sPrettyConstElem &= "[" & asConstElem(4) & "|"
            sPrettyConstElem &= asConstElem(5) & "|"
            sPrettyConstElem &= asConstElem(6) & "]" & vbNewLine
        End If
        Return sPrettyConstElem
    End Function

    ''' <summary>
    ''' Shows a dialog with one tab for each missing construction element whose score is within
    ''' iMatchingThreshold. paiScoringConstEleme(i) is the score of
    ''' pasMissingConstEleme(paiScoringIndices(i)), so the two arrays run in parallel and need at
    ''' least piMissingConstEleme entries. The user's choice is left in bContinue.
    ''' </summary>
    Sub MatchConstElem(
        psAdditionalConstEleme As String,
        piMissingConstEleme As Integer,
        pasMissingConstEleme As String(),
        paiScoringConstEleme As Integer(),
        paiScoringIndices As Integer(),
        pbLastMatchingDialog As Boolean
    )
        cad44instance.sDebugProcedure = "MatchConstElem"
        Dim frmConstElem As New MatchingConstElemsDialog
        Dim iCheckingIndex As Integer
        For iCheckingIndex = 0 To piMissingConstEleme - 1
            ' "< threshold + 1" means "at most threshold". With a threshold of 3, scores 0 to 3
            ' produce tabs.
            If paiScoringConstEleme(iCheckingIndex) < (cad44instance.iMatchingThreshold + 1) Then
                NewConstElemTab(frmConstElem, psAdditionalConstEleme, pasMissingConstEleme(paiScoringIndices(iCheckingIndex)), paiScoringConstEleme(iCheckingIndex), "")
            End If
        Next
        ' If no candidate qualifies, one tab compares the additional element with itself, with
        ' score -1 and a message naming the threshold.
        If frmConstElem.ConstElemsTabControl.TabPages.Count = 0 Then
            NewConstElemTab(frmConstElem, psAdditionalConstEleme, psAdditionalConstEleme, -1, cad44instance.GetText("No_Near_ConstElem", "Es wurde keine matchendes Konstruktionselement mit weniger als " & (cad44instance.iMatchingThreshold + 1) & " Unterschieden gefunden.", (cad44instance.iMatchingThreshold + 1), "", ""))
        End If
        frmConstElem.Icon = iconCConstElemsmall
        frmConstElem.Text = cad44instance.GetText("Title_ConstElem_Matching", "Hinweise zur Fehlerbehebung bei Konstruktionselementen", "", "", "")

        ' The last dialog in a sequence relabels its exit button and hides the cancel-check
        ' button.
        If pbLastMatchingDialog Then
            frmConstElem.ExitButton.Text = cad44instance.GetText("CloseLabel", "Beenden", "", "", "")
            frmConstElem.CancelCheckButton.Visible = False
        End If


        frmConstElem.ShowDialog()
        ' bContinue is read before Dispose, because the form is released afterwards.
        bContinue = frmConstElem.bContinue
        frmConstElem.Dispose()
    End Sub
    ''' <summary>
    ''' Fills pasCompareData with the expected records for a file and kind by trying ini keys
    ''' "category:name" in a fixed order. Each later attempt runs only while the array is still
    ''' empty. Returns False for an empty file name, a wrong document type, an unknown kind, or a
    ''' file that is neither found nor part of the course. A course file with no entry returns True
    ''' with a single empty record.
    ''' </summary>
    Public Function GetExpectedData(
                ByVal psActualFile As String,
                ByVal psKind As String,
                ByRef pasCompareData As String(),
        poDocumentType As DocumentTypeEnum,
        Optional pbUserCheck As Boolean = True
    ) As Boolean
        'Returns false if the Expected data could not be determined for example if current file not belongs to course data
        cad44instance.sDebugProcedure = "GetExpectedData"


        Dim sActualShortFileName As String
        Dim sCategory As String
        Dim sNormalizedFileName As String
        Dim sDesignParameterKey As String
        Dim sWorkSpacePath As String


        cad44instance.sDebugPlace = "Start GetExpectedData"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' An unsaved document has no file name, so nothing can be looked up.
        If cad44instance.isEmpty(psActualFile) Then
            If pbUserCheck Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Please_Save_First_Then_Check", "Vor der Überprüfung bitte die Datei speichern", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
            Return False
        End If

        cad44instance.sDebugPlace = "First Checks"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Constraints and components need an assembly, while construction elements accept parts or
        ' assemblies. An unknown kind passes this step and is rejected when the category is
        ' chosen.
        Select Case psKind
            Case "Constraint"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    If pbUserCheck Then
                        cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
            Case "Component"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                    If pbUserCheck Then
                        cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
            Case "ConstElem"
                If poDocumentType <> DocumentTypeEnum.kAssemblyDocumentObject And poDocumentType <> DocumentTypeEnum.kPartDocumentObject Then
                    If pbUserCheck Then
                        cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Or_Parts_Are_Handled", "Es werden nur Bauteile und -gruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    End If
                    Return False
                End If
        End Select
        'Hier wird aus dem übergebenen filename der Projektpfad ausgesucht
        'und der Dateiname entsprechend richtig zerteilt
        sWorkSpacePath = GetWorkSpacePath()
        ' Removes the workspace prefix. For example, "C:\ws\sub\a.iam" with workspace "C:\ws\"
        ' becomes "sub\a.iam", which is then normalized and reused as psActualFile.
        sActualShortFileName = psActualFile.Replace(GetWorkSpacePath(), "")
        psActualFile = cad44instance.GetNormalizedFileName(sActualShortFileName)
        'ALTEREL file
        ReDim pasCompareData(-1)
        ' The category prefix plus the lower-cased name forms the ini key, for example
        ' "Komponenten:" & "sub\a.iam".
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
        cad44instance.sDebugPlace = "FillArray"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        sNormalizedFileName = psActualFile.ToLower
        ' First attempt: the normalized name as it is. sNormalizedFileName keeps the key of the
        ' most recent attempt, so after a hit it names the key that matched, which the
        ' design-parameter step below relies on.
        GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
        'one additional possibilitie is that there is a combination with a FirstName
        cad44instance.sDebugPlace = "Check combination with replace string for firstname"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Second attempt: the first name in the file name replaced by "_" plus
        ' sReplaceStringFirstName.
        If pasCompareData.GetUpperBound(0) = -1 Then
            sNormalizedFileName = psActualFile.ToLower
            sNormalizedFileName = cad44instance.ReplaceFirstname(sNormalizedFileName, "_" & cad44instance.sReplaceStringFirstName)
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
        End If
        cad44instance.sDebugPlace = "Check combination with firstname"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Third attempt: the first name removed entirely.
        If pasCompareData.GetUpperBound(0) = -1 Then
            sNormalizedFileName = psActualFile.ToLower
            sNormalizedFileName = cad44instance.ReplaceFirstname(sNormalizedFileName, "")
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
        End If
        'another possibilities that Security backups comes into play
        cad44instance.sDebugPlace = "Check if file is security backup"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            ' Files that pass isNotPreviousVersion are tried again under the name returned by
            ' DeDerivateFile with "_".
            If isNotPreviousVersion(psActualFile) Then
                sNormalizedFileName = cad44instance.DeDerivateFile(psActualFile, "_", "")
                GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
            End If
        End If


        cad44instance.sDebugPlace = "Check if double name in different projects"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        If pasCompareData.GetUpperBound(0) = -1 Then
            ' Prefixes the project type and ':' so that the same file name can carry different
            ' data in different projects.
            sNormalizedFileName = cad44instance.GetProjectType(GetActualProject()) & ":" & psActualFile.ToLower
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
        End If
        'another possibilities that Security backups comes into play
        cad44instance.sDebugPlace = "Check if file is security backup and double name in different projects"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Combines the project-type prefix with the DeDerivateFile name.
        If pasCompareData.GetUpperBound(0) = -1 Then
            If isNotPreviousVersion(psActualFile) Then
                sNormalizedFileName = cad44instance.GetProjectType(GetActualProject()) & ":" & cad44instance.DeDerivateFile(psActualFile, "_", "")
                GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
            End If
        End If
        'additional possibility if a tutor is using the addin
        cad44instance.sDebugPlace = "Check if tutor Is using the addin"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' In tutor mode, a name starting with "partner" keeps only its text from the tenth
        ' character on before the lookup.
        If pasCompareData.GetUpperBound(0) = -1 And cad44instance.bTutorMode Then
            sNormalizedFileName = psActualFile.ToLower
            If sNormalizedFileName.StartsWith("partner") Then sNormalizedFileName = Mid(sNormalizedFileName, 10)
            GetExpectedDataFromIni(psKind, sCategory & sNormalizedFileName, pasCompareData, cad44instance.sGeneralIniFile)
        End If
        cad44instance.sDebugPlace = "Existence test"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' None of the keys produced data.
        If pasCompareData.GetUpperBound(0) = -1 Then
            'Datei nicht in der ALTEREL-Richtlinie zu finden
            If belongsToCAD44Universe(psActualFile, True) Then
                ' Course files without an entry are logged as OK and get one empty record, so
                ' callers see a non-empty array.
                WriteItemCheck(pbUserCheck, sActualShortFileName, GetProjectName, psKind, "OK", "")
                pasCompareData = {""}
                Return True
            Else
                ' Non-course files are logged as NotOK. For a user check, a message collects
                ' possible explanations, with the cheaper checks first.
                WriteItemCheck(pbUserCheck, sActualShortFileName, GetProjectName, psKind, "NotOK", "")
                If pbUserCheck Then
                    Dim sNoCAD44message As String = cad44instance.GetText("No_ALTEREL_File", "Die Datei mit dem Namen " & vbNewLine & sActualShortFileName & vbNewLine & "gehört nicht zum ALTEREL-Kurs." & vbNewLine, sActualShortFileName, "", "")
                    Dim bPresumablyOK As Boolean = True
                    ' A ':' in the second position means a drive letter is still present, so the
                    ' workspace prefix was not removed and the file lies outside the project path.
                    If cad44instance.areEqual(Mid(psActualFile, 2, 1), ":") Then  'for many reasons other errors are possible if psActualFile is not passed without path
                        sNoCAD44message &= vbNewLine & vbNewLine & cad44instance.GetText("File_Not_In_Project", "Die Datei " & psActualFile & " liegt nicht im Projektpfad", psActualFile, "", "")
                        bPresumablyOK = False
                    End If
                    'Other explanation why is it not part of ALTEREL: it is simply in the wrong directory
                    If bPresumablyOK Then
                        ' Looks for a course file whose path ends in "\" plus the normalized file
                        ' name, and reports that file's directory as the correct place. For
                        ' example, "x.ipt" known as "grp\x.ipt" suggests "grp". The first hit ends
                        ' the search.
                        Dim sPathOverFilename As String = cad44instance.DeDerivateFile(Path.GetFileName(psActualFile).ToLower, "?", "")
                        sPathOverFilename = cad44instance.GetNormalizedFileName(sPathOverFilename)
                        sPathOverFilename = "\" & sPathOverFilename
                        For Each xCAD44File In cad44instance.asCAD44Files
                            If xCAD44File.EndsWith(sPathOverFilename) Then
                                Dim sCorrectPath As String = Path.GetDirectoryName(xCAD44File)
                                sCorrectPath = cad44instance.ComponentToUpper(sCorrectPath, "_")
                                sNoCAD44message &= vbNewLine & vbNewLine & cad44instance.GetText("File_In_Wrong_Directory", "Die Datei " & psActualFile & " soll im Verzeichnis " & sCorrectPath & " liegen.", psActualFile, sCorrectPath, "")
                                bPresumablyOK = False
                                Exit For
                            End If
                        Next
                        'check if file is an outside course file and should be moved to the root or begin of the project
                        If bPresumablyOK Then
                            ' An exact match of the bare normalized name in asCAD44Files means the
                            ' file belongs at the level of the project path.
                            sPathOverFilename = cad44instance.DeDerivateFile(Path.GetFileName(psActualFile).ToLower, "_", "")
                            sPathOverFilename = cad44instance.GetNormalizedFileName(sPathOverFilename)
                            If Array.IndexOf(cad44instance.asCAD44Files, sPathOverFilename) > -1 Then
                                sNoCAD44message &= vbNewLine & vbNewLine & cad44instance.GetText("File_In_Belongs_To_Root", "Die Datei " & psActualFile & " soll auf der Ebene des Projektpfads liegen.", psActualFile, "", "")
                                bPresumablyOK = False
                            End If
                        End If
                    End If
                    'And finally look if it is a mistake, doing it last because it needs a lot of processing
                    If bPresumablyOK Then
                        ' The nearest course file by name is added as a suggestion only when no
                        ' earlier explanation applied.
                        Dim sNearestCADFile As String = NearestMatchCAD44File(psActualFile)
                        If Not cad44instance.isEmpty(sNoCAD44message) Then
                            sNoCAD44message &= vbNewLine & vbNewLine & cad44instance.GetText("Levenshtein_Message", vbNewLine & "Geringster Abweichung zu " & psActualFile & ": " & sNearestCADFile, psActualFile, sNearestCADFile, "")
                        End If
                    End If
                    cad44instance.CAD44MessageBox(sNoCAD44message, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End If
                Return False
            End If
        End If
        'If caddir and correct data found expand data
        sDesignParameterKey = GetDesignParameterINIKey(sCategory & sNormalizedFileName, GetValueDesignParameter, GetActualProject)
        ' When the design-parameter key differs from the key that matched, a second lookup is made
        ' with the design-parameter key.
        If cad44instance.areNotEqual(sCategory & sNormalizedFileName, sDesignParameterKey) Then
            GetExpectedDataFromIni(psKind, sDesignParameterKey, pasCompareData, cad44instance.sGeneralIniFile)
        End If
        cad44instance.sDebugPlace = "End GetExpectedData"
        Return True
    End Function
    ''' <summary>
    ''' Adjusts a score by how close two strings are. An exact match subtracts piEqualSubstractor. A
    ''' distance below iLevenshteinThreshold subtracts piUnequalSubstractor and adds back the
    ''' distance, and anything farther leaves the score unchanged. For example, with score 10, equal
    ''' 5, unequal 3 and threshold 4: distance 0 gives 5, distance 2 gives 9, and distance 4 gives
    ''' 10.
    ''' </summary>
    Function LevenshteinThresholdScoring(
        ByVal psString1 As String,
        ByVal psString2 As String,
        ByVal piTempScore As Integer,
        piEqualSubstractor As Integer,
        piUnequalSubstractor As Integer
    ) As Integer
        Dim iTermDistance As Integer = LevenshteinDistance(psString1, psString2)
        If iTermDistance = 0 Then
            piTempScore -= piEqualSubstractor
        ElseIf iTermDistance < cad44instance.iLevenshteinThreshold Then
            piTempScore = piTempScore - piUnequalSubstractor + iTermDistance
        End If
        Return piTempScore
    End Function

    ''' <summary>
    ''' Checks the documents a part or assembly refers to. Those outside the workspace are listed
    ''' when reference checking is on, and those inside it must pass CompleteItemCheckOK when
    ''' pbCheckComponentChecked is set. Each kind of problem appends a code to sGeometryErrors, for
    ''' example "Component3;", and the result comes from ignoreCheck.
    ''' </summary>
    Function PathesAndChecksOK(
        psKind As String,
        poDocument As Document,
        pbUserCheck As Boolean,
        pbCheckComponentChecked As Boolean,
        Optional pbForceComponentChecked As Boolean = False
    ) As Boolean

        ' With both checks switched off there is nothing to verify.
        If pbCheckComponentChecked = False And cad44instance.bCheckComponentReferences = False Then Return True

        If poDocument.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject _
            And poDocument.DocumentType <> DocumentTypeEnum.kPartDocumentObject Then Return True

        ' Only components and construction elements are checked, and construction elements only in
        ' parts, because assemblies return True on the next line.
        If Not cad44instance.areEqual(psKind, "Component") And Not cad44instance.areEqual(psKind, "ConstElem") Then Return True
        If cad44instance.areEqual(psKind, "ConstElem") And poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then Return True
        Dim sWorkSpacePath As String = GetWorkSpacePath
        Dim sActualShortFileName As String = poDocument.FullFileName.Replace(sWorkSpacePath, "") 'Project homeless
        Dim sNoProjectPathedComponents As String = ""   'Project homeless
        Dim sNoCheckedComponents As String = ""
        Dim sMessage As String = ""
        Dim bPresumablyOK As Boolean = True

        ' ReferencedDocuments is indexed from 1 to Count.
        For iDocumentIndex As Integer = 1 To poDocument.ReferencedDocuments.Count
            Dim sComponentPath As String = poDocument.ReferencedDocuments(iDocumentIndex).FullFileName
            ' Membership in the project is a plain prefix test against the workspace path.
            If sComponentPath.StartsWith(sWorkSpacePath) Then
                If pbCheckComponentChecked Then
                    sComponentPath = sComponentPath.Replace(sWorkSpacePath, "")
                    If Not CompleteItemCheckOK(GetCheckFileName(sComponentPath), GetProjectName, poDocument.ReferencedDocuments(iDocumentIndex)) Then
                        sNoCheckedComponents &= sComponentPath & vbNewLine
                    End If
                End If
            Else
                If cad44instance.bCheckComponentReferences Then
                    sNoProjectPathedComponents &= sComponentPath & vbNewLine    'Project homeless
                End If
            End If
        Next

        If Not cad44instance.isEmpty(sNoProjectPathedComponents) Then 'Project homeless
            sMessage = cad44instance.GetText("Files_Which_Dont_Belong_To_Project", "Folgende Dateien sind nicht im Projektpfad zu finden: " & vbNewLine & vbNewLine & sNoProjectPathedComponents, sNoProjectPathedComponents, "", "")
            sGeometryErrors &= psKind & "3" & ";"
            ' Files outside the project add code 3 and are decided by ignoreCheck with
            ' bForceComponentReferences and "012".
            bPresumablyOK = bPresumablyOK And ignoreCheck(cad44instance.bForceComponentReferences, sActualShortFileName, "012")
        End If
        If Not cad44instance.isEmpty(sNoCheckedComponents) Then
            If cad44instance.isNotEmpty(sMessage) Then sMessage &= vbNewLine & vbNewLine
            sMessage &= cad44instance.GetText("Assemblies_With_Missing_Checks", "Folgende Baugruppen haben nicht alle Überprüfungen: " & vbNewLine & vbNewLine & sNoCheckedComponents, sNoCheckedComponents, "", "")
            sGeometryErrors &= psKind & "4" & ";"
            ' Missing checks add code 4 and are forced only when pbForceComponentChecked and
            ' pbUserCheck are both set, with code "013".
            bPresumablyOK = bPresumablyOK And ignoreCheck(pbForceComponentChecked And pbUserCheck, sActualShortFileName, "013")
        End If
        ' The message appears only for user checks, but the codes in sGeometryErrors are appended
        ' either way.
        If Not cad44instance.isEmpty(sMessage) And pbUserCheck Then
            cad44instance.CAD44MessageBox(sMessage, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If
        Return bPresumablyOK
    End Function

End Class
End Namespace
