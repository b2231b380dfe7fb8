' Turns Inventor model elements (welds, part features, user coordinate systems, work points, axes
' and planes, and assembly components) into identifier strings whose fields each end with ';'.
' Numbers and points in them are normalised by WritePoint, ReduceExpression and CAD44Number, so
' values that differ only in trailing zeros or decimal separator give the same text. doMatch and
' doPointsMatch test a pattern against a value, with ':' or '$' separating alternatives and '±'
' giving a tolerance. Other helpers add or remove a derivation character in file names, look up
' project attributes in the shared asProjects table, and list a file's iProperties in a ListView.
' Option Compare Text makes Select Case and the VB Replace function ignore case here, while the
' String.Compare-based areEqual family stays case-sensitive.
Option Compare Text

Imports Inventor
Imports System.Globalization

Partial Public Class ALTEREL

    'Inventor PlotColors

    'settings from registry or user-editor
    'the number of floatingpoints for the formatting
    'the number of broken floatingpoints for the final comparing

    ' ########################################################################################################
    ' ########################################################################################################
    '
    ' Helper functions
    '
    ' ########################################################################################################
    ' ########################################################################################################

    ' ########################################################################################################
    'Translate original name into new name for matching
    ' ########################################################################################################
    Public Function DeDerivateFile(psFile As String, psStringMiddle As String, Optional psReplaceMiddle As String = "") As String
        ' Only the zero-length string takes this exit: isEmpty returns False for Nothing, because
        ' String.Compare sorts Nothing before the empty string.
        If isEmpty(psFile) Then Return psFile

        Dim sName As String = psFile
        Dim sPath As String = ""
        ' Splits at the last backslash. Mid is 1-based, so LastIndexOf + 2 starts just after it,
        ' and the path keeps its trailing backslash. Example: "C:\p\ab1_c.ipt" gives path "C:\p\"
        ' and name "ab1_c.ipt".
        If psFile.IndexOf("\") > -1 Then
            sName = Mid(psFile, psFile.LastIndexOf("\") + 2)
            sPath = Left(psFile, psFile.LastIndexOf("\") + 1)
        End If

        ' '?' means the sign is detected: the first of '?', '!', '+', '_' found after the first
        ' character is used, in that priority order, even if a lower-priority sign comes earlier
        ' in the name.
        If areEqual(psStringMiddle, "?") Then
            If sName.IndexOf("?") > 0 Then
                sName = DeleteDerivateChar(sName, "?", psReplaceMiddle) '//?
            ElseIf sName.IndexOf("!") > 0 Then
                sName = DeleteDerivateChar(sName, "!", psReplaceMiddle) '//!
            ElseIf sName.IndexOf("+") > 0 Then
                sName = DeleteDerivateChar(sName, "+", psReplaceMiddle) '//+
            ElseIf sName.IndexOf("_") > 0 Then
                sName = DeleteDerivateChar(sName, "_", psReplaceMiddle) '//_
            Else
                ' No sign was found, so the derivation character is taken to be the last character
                ' before the first dot. For example "ab1.ipt" becomes "ab.ipt", and a name without
                ' a dot loses its last character.
                Dim sTempName As String() = sName.Split(".")
                sTempName(0) = Left(sTempName(0), sTempName(0).Length - 1)
                sName = Join(sTempName, ".")
            End If
        Else
            ' An explicit sign is used as given. DeleteDerivateChar skips exactly one character
            ' after the sign's position, so psStringMiddle is expected to be one character long.
            If sName.IndexOf(psStringMiddle) > 0 Then
                sName = DeleteDerivateChar(sName, psStringMiddle, psReplaceMiddle)
            Else
                ' Same fallback as in the '?' branch: drop the last character before the first
                ' dot.
                Dim sTempName As String() = sName.Split(".")
                sTempName(0) = Left(sTempName(0), sTempName(0).Length - 1)
                sName = Join(sTempName, ".")
            End If
        End If

        ' The folder part is put back unchanged, so only the file name itself is ever altered.
        sName = sPath + sName
        Return sName
    End Function
    ''' <summary>
    ''' Removes the character just before the first psStringMiddle together with the sign, and puts
    ''' psReplaceMiddle in their place, or the sign itself when psReplaceMiddle is empty. It undoes
    ''' AddDerivateChar: in "ab1_c.ipt" the '_' is at index 3, Left(…, 2) gives "ab" and Mid(…, 5)
    ''' gives "c.ipt", so the result is "ab_c.ipt".
    ''' </summary>
    Private Function DeleteDerivateChar(psFile As String, psStringMiddle As String, psReplaceMiddle As String)
        If isEmpty(psReplaceMiddle) Then psReplaceMiddle = psStringMiddle

        Dim sName As String = psFile
        Dim iOnChar As Integer = sName.IndexOf(psStringMiddle)

        ' Left takes IndexOf - 1 characters, stopping one short of the sign. The 1-based Mid at
        ' IndexOf + 2 resumes right after the sign.
        Return Left(sName, sName.IndexOf(psStringMiddle) - 1) + psReplaceMiddle + Mid(sName, sName.IndexOf(psStringMiddle) + 2)
    End Function
    ' ########################################################################################################
    'Translate original name into destination name
    ' ########################################################################################################
    Public Function DetermineDerivatedFile(psFile As String, psDerivateChar As String, psStringMiddle As String, Optional psReplaceMiddle As String = "") As String
        ' Does the opposite of DeDerivateFile: inserts psDerivateChar before the chosen sign, or
        ' appends it to the part before the first dot when no sign is found. For example
        ' "C:\p\ab.ipt" with "1" and no sign becomes "C:\p\ab1.ipt". Unlike DeDerivateFile, there
        ' is no early return for an empty name.
        Dim sName As String = psFile
        Dim sPath As String = ""
        If psFile.LastIndexOf("\") > -1 Then
            sName = Mid(psFile, psFile.LastIndexOf("\") + 2)
            sPath = Left(psFile, psFile.LastIndexOf("\") + 1)
        End If

        ' Same sign priority as in DeDerivateFile: '?', then '!', '+', '_', each only after the
        ' first character.
        If areEqual(psStringMiddle, "?") Then
            If sName.IndexOf("?") > 0 Then
                sName = AddDerivateChar(sName, psDerivateChar, "?", psReplaceMiddle) '//?
            ElseIf sName.IndexOf("!") > 0 Then
                sName = AddDerivateChar(sName, psDerivateChar, "!", psReplaceMiddle) '//!
            ElseIf sName.IndexOf("+") > 0 Then
                sName = AddDerivateChar(sName, psDerivateChar, "+", psReplaceMiddle) '//+
            ElseIf sName.IndexOf("_") > 0 Then
                sName = AddDerivateChar(sName, psDerivateChar, "_", psReplaceMiddle) '//_
            Else
                ' Fallback: the derivation character is appended to the part before the first dot.
                ' Later dots and the extension are kept by Join.
                Dim sTempName As String() = sName.Split(".")
                sTempName(0) = sTempName(0) + psDerivateChar
                sName = Join(sTempName, ".")
            End If
        Else
            If sName.IndexOf(psStringMiddle) > 0 Then
                sName = AddDerivateChar(sName, psDerivateChar, psStringMiddle, psReplaceMiddle)
            Else
                Dim sTempName As String() = sName.Split(".")
                sTempName(0) = sTempName(0) + psDerivateChar
                sName = Join(sTempName, ".")
            End If
        End If

        sName = sPath + sName
        Return sName
    End Function
    ''' <summary>
    ''' Builds the result from the text before the sign, the derivation character, psReplaceMiddle
    ''' (the sign itself when empty) and the text after the sign. Example: "ab_c.ipt" with "1" and
    ''' '_' gives "ab" + "1" + "_" + "c.ipt" = "ab1_c.ipt".
    ''' </summary>
    Private Function AddDerivateChar(psFile As String, psDerivateChar As String, psStringMiddle As String, psReplaceMiddle As String)
        If isEmpty(psReplaceMiddle) Then psReplaceMiddle = psStringMiddle
        Return Left(psFile, psFile.IndexOf(psStringMiddle)) + psDerivateChar + psReplaceMiddle + Mid(psFile, psFile.IndexOf(psStringMiddle) + 2)
    End Function

    ' ########################################################################################################
    'Determine from using rules if a name is a template name
    ' ########################################################################################################
    Public Function isTemplateFile(psFile As String) As Boolean
        ' Lower-cases the name and strips the folder. Array.IndexOf compares with String.Equals,
        ' which is ordinal and case-sensitive, so only asTemplates entries stored in lower case
        ' can ever match.
        psFile = psFile.ToLower()
        If psFile.IndexOf("\") > -1 Then psFile = Mid(psFile, psFile.LastIndexOf("\") + 2)

        Return Array.IndexOf(asTemplates, psFile) > -1
    End Function
    ' ########################################################################################################
    'Read out iProperties of different PropertySets into a ListView
    ' ########################################################################################################
    Public Sub iPropertiesFillListView(ByRef poListViewToFill As ListView, psFile As String, Optional psPropertySetName As String = "")
        If bCallerIsAddin Then Exit Sub

        Dim bFillAllSets As Boolean = False    'If no PropertySetName has been submitted, all PropertySets in one ListView
        Dim bLightDark As Boolean = True       'Dark- Light rows
        Dim iPropertyCount As Integer = 0      'For Dark - Light rows

        ' Rows are shaded while they are added only when the ListView is unsorted. A sorted view
        ' reorders its rows, so in that case the shading is redone after filling, following the
        ' sorted key order.
        If poListViewToFill.Sorting <> SortOrder.None Then bLightDark = False
        ' An empty set name lists every property set, each under a ListView group keyed by the
        ' set's name.
        If isEmpty(psPropertySetName) Then bFillAllSets = True

        ' If the file cannot be opened, nothing is added; otherwise the property sets are read
        ' from oApprDoc.
        If Not OpenApprenticeFile(psFile, False) Then Exit Sub

        Dim oIPropertySets As PropertySets
        Dim oIPropertySet As PropertySet
        Dim oIProperty As [Property]

        oIPropertySets = oApprDoc.PropertySets

        For Each oIPropertySet In oIPropertySets
            'Add correct PropertySet
            If bFillAllSets Or areEqual(oIPropertySet.Name, psPropertySetName) Then
                'PropertySet in Listview
                If bFillAllSets Then poListViewToFill.Groups.Add(oIPropertySet.Name, oIPropertySet.Name)

                ' iPropertyCount is never reset between sets, so the light and dark shading keeps
                ' alternating across group boundaries instead of restarting per set.
                For Each oIProperty In oIPropertySet
                    iPropertyCount += 1
                    ' An error on a single property is swallowed, so one unreadable value does not
                    ' stop the rest of the listing.
                    Try
                        Dim oListViewItem As ListViewItem = poListViewToFill.Items.Add(oIProperty.Name)
                        oListViewItem.UseItemStyleForSubItems = True
                        'Selecting line color depending on iPropertyCount
                        If bLightDark Then
                            If iPropertyCount Mod 2 = 0 Then
                                oListViewItem.BackColor = colLightShown
                            Else
                                oListViewItem.BackColor = colDarkShown
                            End If
                        End If
                        'Add group to item
                        If bFillAllSets Then oListViewItem.Group = poListViewToFill.Groups.Item(oIPropertySet.Name)

                        'If property is not a pic, add value to listview
                        If Not TypeOf (oIProperty.Value) Is Inventor.IPictureDisp Then
                            ' Picture values get no value column at all, and a Nothing value is
                            ' shown as an empty cell.
                            If Not (oIProperty.Value Is Nothing) Then
                                oListViewItem.SubItems.Add(oIProperty.Value.ToString())
                            Else
                                oListViewItem.SubItems.Add("")
                            End If
                        End If

                        oListViewItem = Nothing
                    Catch ex As Exception
                    End Try
                Next oIProperty
            End If
        Next oIPropertySet

        poListViewToFill.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        'Colour ListView alternately
        If bLightDark = False Then
            ' Re-shading for sorted views. Every item in the ListView, including any added before
            ' this call, gets a key made of its property-set position and its name. The keys are
            ' sorted, and the items are shaded alternately in that order.
            Dim saItemName(poListViewToFill.Items.Count - 1) As String
            Dim sItemName As String = ""
            Dim iPropertySet As Integer = 1
            ' One slot more than there are groups: slot 0 holds an empty string, so Array.IndexOf
            ' yields 1-based group positions. This matches the default iPropertySet of 1 used when
            ' only one set is listed.
            Dim saGroupName(poListViewToFill.Groups.Count) As String

            If bFillAllSets Then
                'Fill array with groups (PropertySets) to sort out the name for rows
                saGroupName(0) = ""
                For iCounter As Integer = 1 To poListViewToFill.Groups.Count
                    saGroupName(iCounter) = poListViewToFill.Groups(iCounter - 1).Name
                Next
            End If

            'Build alternating names
            For iOnProperty As Integer = 0 To saItemName.GetUpperBound(0)
                ' When all sets are listed, the position of the item's group replaces the default
                ' 1.
                If bFillAllSets Then iPropertySet = Array.IndexOf(saGroupName, poListViewToFill.Items(iOnProperty).Group.Name)
                ' The item's Name is overwritten with this key, which is later used to fetch the
                ' item through Items(key).
                poListViewToFill.Items(iOnProperty).Name = LeadingZeroes(iPropertySet) + poListViewToFill.Items(iOnProperty).SubItems(0).Text
                saItemName(iOnProperty) = poListViewToFill.Items(iOnProperty).Name
            Next

            Array.Sort(saItemName)

            'Colour alternating names
            For iOnProperty As Integer = 0 To saItemName.GetUpperBound(0)
                If iOnProperty Mod 2 = 0 Then
                    ' Only SubItems(0), the item's own cell, is coloured. Even positions of the
                    ' sorted key list get dark and odd ones light, so the first row is dark in
                    ' both shading modes.
                    poListViewToFill.Items(saItemName(iOnProperty)).SubItems(0).BackColor = colDarkShown
                Else
                    poListViewToFill.Items(saItemName(iOnProperty)).SubItems(0).BackColor = colLightShown
                End If
            Next
        End If
    End Sub
    ' ########################################################################################################
    'Translate elements into identifier for weld
    ' ########################################################################################################
    Public Function GetWeldIdentifier(ByRef poConstElem As Weld) As String
        Dim sIdentifier As String = ""
        Dim sLang As String = ""

        ' Records the procedure and step in the shared sDebugProcedure and sDebugPlace; the other
        ' identifier builders below update these in the same way.
        sDebugProcedure = "GetWeldIdentifier"
        sDebugPlace = "Start"

        sIdentifier = poConstElem.Name
        ' The raw name in its original case is collected with a leading ';', while the returned
        ' identifier is the name plus ';', lower-cased.
        sCollectedNamesDuringCheck = sCollectedNamesDuringCheck + ";" + sIdentifier
        sIdentifier = sIdentifier + ";"

        Return sIdentifier.ToLower()
    End Function
    ' ########################################################################################################
    'Translate elements into identifier for feature
    ' ########################################################################################################
    Public Function GetFeatureIdentifier(ByRef poConstElem As PartFeature) As String
        Dim sIdentifier As String = ""
        Dim sLang As String = ""
        Dim sName As String = ""


        sDebugProcedure = "GetFeatureIdentifier"
        sDebugPlace = "Start"

        ' Suppressed features produce no identifier, and their names are not collected.
        If poConstElem.Suppressed Then Return ""

        ' The type name is read before the Select, because the contour flange branch replaces it
        ' with the bend feature type.
        Dim sTypeX As String = poConstElem.Type.ToString()

        Select Case poConstElem.Type
            Case ObjectTypeEnum.kThreadFeatureObject
                ' Thread features use their ExtendedName with all trailing ')' and leading '('
                ' characters removed. TrimEnd and TrimStart take these one-character strings as
                ' Char.
                sLang = poConstElem.ExtendedName
                sIdentifier = sLang
                sIdentifier = sIdentifier.TrimEnd(")")
                sIdentifier = sIdentifier.TrimStart("(")
            Case ObjectTypeEnum.kContourFlangeFeatureObject
                ' CObj switches to late binding, so BendFeature and the parent's Bendradius are
                ' resolved at run time. The identifier is the bend's trimmed ExtendedName, typed
                ' as BendFeature, and it gets the bend radius expression only when it equals the
                ' radius parameter's name.
                sLang = CObj(poConstElem).BendFeature.ExtendedName
                sIdentifier = sLang
                sIdentifier = sIdentifier.TrimEnd(")")
                sIdentifier = sIdentifier.TrimStart("(")
                sTypeX = ObjectTypeEnum.kBendFeatureObject.ToString()

                'Bending radius only if bending feature (not the r of a ContourFlange feature
                If areEqual(sIdentifier, CObj(poConstElem.Parent).Bendradius.Name) Then _
                    sIdentifier = sIdentifier + "=" & CObj(poConstElem.Parent).Bendradius.Expression
            Case ObjectTypeEnum.kReferenceFeatureObject
                sLang = poConstElem.Name
                sIdentifier = sLang
                ' The name passes through GetNameFromDerivation before the checks below, which
                ' drop it when the result is empty or its last character occurs in csDigit.
                sIdentifier = GetNameFromDerivation(sIdentifier)
                'originAxis or origin plane: no identifier - otherwise identifierless iLogicFeature can be added
                If isEmpty(sIdentifier) Then Return ""
                'originAxis: no identifier - otherwise identifierless iLogicFeature can be added
                If csDigit.IndexOf(Right(sIdentifier, 1)) > -1 Then Return ""
            Case Else
                sLang = poConstElem.Name
                sIdentifier = sLang
                ' The first '!', '+' and '_' in the name each become '?', so names that differ
                ' only in these signs give the same identifier. Names whose last character occurs
                ' in csDigit are then dropped.
                sIdentifier = ReplaceMiddleSignFile(sIdentifier, "?")
                'originPlane: no identifier - otherwise identifierless iLogicFeature can be added
                If isEmpty(sIdentifier) Then Return ""
                'originAxis: no identifier - otherwise identifierless iLogicFeature can be added
                If csDigit.IndexOf(Right(sIdentifier, 1)) > -1 Then Return ""
        End Select

        'Delete k of type
        sTypeX = Mid(sTypeX, 2)
        'Delete Object of type
        sTypeX = Mid(sTypeX, 1, sTypeX.Length - 6)
        ' Type part example: "kHoleFeatureObject" loses its leading 'k' and its 6-character
        ' "Object" suffix, leaving "HoleFeature". Only features that yield an identifier add their
        ' raw name (sLang) to sCollectedNamesDuringCheck.
        sCollectedNamesDuringCheck = sCollectedNamesDuringCheck + ";" + sLang
        ' Only the name is lower-cased; the type keeps its case. A hole named "Hole_a" thus gives
        ' "hole?a;HoleFeature;".
        sIdentifier = sIdentifier.ToLower() + ";" + sTypeX + ";"
        Return sIdentifier
    End Function
    ' ########################################################################################################
    'Translate elements into identifier for user coordinate systems
    ' ########################################################################################################
    Public Function GetUCSIdentifier(poConstElem As UserCoordinateSystem, Optional pbSimplify As Boolean = True) As String
        Dim sIdentifier As String = ""
        Dim sEntity As String = ""
        Dim sLang As String = ""
        Dim sSort As String = ""

        sDebugProcedure = "GetUCSIdentifier"
        sDebugPlace = "Start"

        sDebugPlace = "Try1"
        ' The name goes through TranslateEntityName with a third argument of False, unlike
        ' components, and is lower-cased only when pbSimplify is True.
        Dim sName As String = TranslateEntityName(poConstElem.Name, pbSimplify, False)
        If pbSimplify Then sIdentifier = sName.ToLower() + ";" Else sIdentifier = sName + ";"
        ' The six expressions follow in fixed order (X, Y, Z offset, then X, Y, Z angle), each
        ' normalised by ReduceExpression and ended by ';'. This gives seven fields, e.g. "name;10
        ' mm;0 mm;0 mm;90 grd;0 grd;0 grd;".
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.XOffset.Expression) + ";"
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.YOffset.Expression) + ";"
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.ZOffset.Expression) + ";"
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.XAngle.Expression) + ";"
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.YAngle.Expression) + ";"
        sIdentifier = sIdentifier + ReduceExpression(poConstElem.ZAngle.Expression) + ";"
        sDebugPlace = "Try4"

        Return sIdentifier
    End Function

    ' ########################################################################################################
    'Translate elements into identifier for WorkPlane, WorkAxis, WorkPoint
    ' ########################################################################################################
    Public Function GetWorkObjectIdentifier(poWorkObject As Object, Optional pbSimplify As Boolean = True) As String
        Dim sNameTranslated As String
        Dim sIdentifier As String = ""
        Dim sEntity As String = ""
        Dim sLang As String = ""
        Dim sSort As String = ""

        sDebugProcedure = "GetWorkObjectIdentifier"
        sDebugPlace = "Start"

        ' poWorkObject is late-bound, so its members are resolved at run time. Coordinate-system
        ' elements and feature-owned work objects give an empty identifier, and Or evaluates both
        ' properties in every case.
        sDebugPlace = "Try1"
        'Test, if work object is owned by a feature or can be translated
        If poWorkObject.IsCoordinateSystemElement Or poWorkObject.IsOwnedByFeature Then Return ""

        ' Only work points, axes and planes are accepted; any other type also returns an empty
        ' identifier. The matching entity constant becomes the second field, as in "name;" +
        ' csWorkPlane + ";".
        Select Case poWorkObject.Type
            Case ObjectTypeEnum.kWorkPointObject
                sEntity = csWorkPoint
            Case ObjectTypeEnum.kWorkAxisObject
                sEntity = csWorkAxis
            Case ObjectTypeEnum.kWorkPlaneObject
                sEntity = csWorkPlane
            Case Else
                Return ""
        End Select

        sNameTranslated = TranslateEntityName(poWorkObject.Name, pbSimplify, False)
        If pbSimplify Then sIdentifier = sNameTranslated.ToLower() + ";" Else sIdentifier = sNameTranslated + ";"
        sIdentifier = sIdentifier + sEntity + ";"
        sDebugPlace = "Try4"

        Return sIdentifier
    End Function

    ' ########################################################################################################
    'Translate elements into identifier for Components in Assemblies
    ' ########################################################################################################
    Function GetComponentIdentifier(poComponent As Inventor.ComponentOccurrence, Optional pbSimplify As Boolean = True) As String
        Dim sIdentifier As String = ""
        Dim sEntity As String = ""
        Dim sLang As String = ""
        Dim sSort As String = ""

        sDebugProcedure = "GetComponentIdentifier"
        sDebugPlace = "Start"

        sDebugPlace = "Try1"
        ' Component names go through TranslateEntityName with a third argument of True.
        Dim sName As String = TranslateEntityName(poComponent.Name, pbSimplify, True)
        If pbSimplify Then sIdentifier = sName.ToLower() + ";" Else sIdentifier = sName + ";"

        ' The second field is "part" or "assembly". Other document types leave it empty, but its
        ' ';' is still written below, so field positions never shift.
        Select Case poComponent.DefinitionDocumentType
            Case DocumentTypeEnum.kPartDocumentObject
                sIdentifier = sIdentifier + "part;"
            Case DocumentTypeEnum.kAssemblyDocumentObject
                sIdentifier = sIdentifier + "assembly;"
            Case Else
        End Select

        ' Grounded components record their placement. RangeBox.MaxPoint only supplies a Point
        ' object, whose coordinates are then overwritten with the translation, so the text holds
        ' the component's translation, not a range-box corner.
        If poComponent.Grounded Then
            Dim oPoint As Inventor.Point = poComponent.RangeBox.MaxPoint
            oPoint.X = poComponent.Transformation.Translation.X
            oPoint.Y = poComponent.Transformation.Translation.Y
            oPoint.Z = poComponent.Transformation.Translation.Z
            sIdentifier = sIdentifier + "Grounded@" + WritePoint(oPoint)
        End If
        ' Every field ends with ';' whether it is filled or not. For example, an ungrounded part
        ' gives "name;part;;;;".
        sIdentifier = sIdentifier + ";"

        If poComponent.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            ' Weldment assemblies always get csSomeTimesFlexible, whatever their Flexible flag.
            ' Other assemblies get csFlexible only when flexible, and parts leave this field
            ' empty.
            If poComponent.Definition.Type = ObjectTypeEnum.kWeldmentComponentDefinitionObject Then
                sIdentifier = sIdentifier + csSomeTimesFlexible
            Else
                If poComponent.Flexible Then sIdentifier = sIdentifier + csFlexible
            End If
        End If
        sIdentifier = sIdentifier + ";"

        ' Adaptive is marked only for assembly components; for parts the field stays empty.
        If poComponent.DefinitionDocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            If poComponent.Adaptive Then sIdentifier = sIdentifier + csAdaptive
        End If
        sIdentifier = sIdentifier + ";"

        sDebugPlace = "Try4"

        Return sIdentifier
    End Function

    ' ########################################################################################################
    'Replace fist error
    ' ########################################################################################################
    Public Function ReplaceMiddleSignFile(psName As String, Optional psReplace As String = "_") As String
        ' Only the file name after the last backslash is changed; the folder part is kept
        ' verbatim.
        Dim iPos As Integer = psName.LastIndexOf("\")
        Dim sLeft As String = ""
        Dim sRight As String = psName
        If iPos > -1 Then
            sLeft = Left(psName, iPos + 1)
            sRight = Mid(psName, iPos + 2)
        End If

        ' Only the first occurrence of each sign is replaced (Count = 1), in the order '!', '+',
        ' '_'. Example with "?": "a!b_c_d" becomes "a?b?c_d".
        sRight = Replace(sRight, "!", psReplace, 1, 1, CompareMethod.Text)
        sRight = Replace(sRight, "+", psReplace, 1, 1, CompareMethod.Text)
        sRight = Replace(sRight, "_", psReplace, 1, 1, CompareMethod.Text)

        Return sLeft + sRight
    End Function

    ' ########################################################################################################
    'Replace error-signs with ALTEREL project character
    ' ########################################################################################################
    Public Function ReplaceCAD44MiddleSignPath(psFileName As String, psReplace As String) As String
        ' Replaces the last '_' anywhere in the path. For example "C:\p\ab_c.ipt" with "!" gives
        ' "C:\p\ab!c.ipt". The text must contain a '_': with none, LastIndexOf is -1 and Left
        ' receives length -1, which throws.
        Return Left(psFileName, psFileName.LastIndexOf("_")) + psReplace + Right(psFileName, psFileName.Length - psFileName.LastIndexOf("_") - 1)
    End Function

    ' ########################################################################################################
    'Replace all firstnames with defined replacement
    ' ########################################################################################################
    Public Function ReplaceFirstname(psToHandle As String, Optional psReplacement As String = "") As String
        ' With no sFirstName set, the text is returned as it is. Otherwise every "_" followed by
        ' the lower-case first name is replaced. String.Replace is ordinal, so only lower-case
        ' occurrences in psToHandle are found.
        If isEmpty(sFirstName) Then Return psToHandle

        Return psToHandle.Replace("_" + sFirstName.ToLower(), psReplacement)
    End Function

    ' ########################################################################################################
    'Write point
    ' ########################################################################################################
    Public Function WritePoint(poPoint As Inventor.Point) As String
        ' A missing point writes csZeroPoint. Components closer to zero than dTruncDouble are set
        ' to 0 on the caller's own Point object before formatting, so the object passed in is
        ' modified.
        If poPoint Is Nothing Then Return csZeroPoint
        'Truncating, too small doubles
        If Math.Abs(poPoint.X) < dTruncDouble Then poPoint.X = 0.0
        If Math.Abs(poPoint.Y) < dTruncDouble Then poPoint.Y = 0.0
        If Math.Abs(poPoint.Z) < dTruncDouble Then poPoint.Z = 0.0

        Return WritePointString(TruncateDecimalValue(poPoint.X), TruncateDecimalValue(poPoint.Y), TruncateDecimalValue(poPoint.Z))
    End Function
    ''' <summary>
    ''' The Integer overload formats with ten decimals and, unlike the Double overload, is not cut
    ''' to 8 characters.
    ''' </summary>
    Public Function TruncateDecimalValue(piValue As Integer) As String
        Return piValue.ToString("F10", CAD44culture)
    End Function
    ''' <summary>
    ''' Formats with ten decimals in CAD44culture, keeps the first 8 characters and trims commas at
    ''' either end. The 8 characters include the sign and integer digits, so precision falls as the
    ''' value grows: with a point separator, 1.5 gives "1.500000" and -1234.5 gives "-1234.50".
    ''' </summary>
    Public Function TruncateDecimalValue(pdValue As Double) As String
        Dim sValue As String = pdValue.ToString("F10", CAD44culture)
        Return Left(sValue, 8).Trim(",")
    End Function
    ''' <summary>
    ''' The Vector overload works like the Point one, and also sets small components to zero on the
    ''' vector passed in.
    ''' </summary>
    Public Function WritePoint(poVector As Vector) As String
        If poVector Is Nothing Then Return csZeroPoint
        'Truncating, too small doubles
        If Math.Abs(poVector.X) < dTruncDouble Then poVector.X = 0.0
        If Math.Abs(poVector.Y) < dTruncDouble Then poVector.Y = 0.0
        If Math.Abs(poVector.Z) < dTruncDouble Then poVector.Z = 0.0

        Return WritePointString(TruncateDecimalValue(poVector.X), TruncateDecimalValue(poVector.Y), TruncateDecimalValue(poVector.Z))
    End Function
    ''' <summary>
    ''' Strips trailing zeros and then a trailing '.' or ',', but only from strings that contain a
    ''' separator, so integers such as "100" keep their zeros. Example: "2.500000" becomes "2.5" and
    ''' "3.000000" becomes "3".
    ''' </summary>
    Private Function NoZeroesAtEnd(psNumber As String) As String
        If psNumber.Length = 0 Then Return psNumber
        If psNumber.IndexOf(",") = -1 And psNumber.IndexOf(".") = -1 Then Return psNumber

        While psNumber.EndsWith("0")
            psNumber = Left(psNumber, psNumber.Length - 1)
        End While

        If psNumber.EndsWith(".") Or psNumber.EndsWith(",") Then psNumber = Left(psNumber, psNumber.Length - 1)

        Return psNumber
    End Function
    ''' <summary>
    ''' Produces "(x|y|z)", the form that doPointsMatch takes apart. Each coordinate is shortened by
    ''' NoZeroesAtEnd and then passed through CAD44Number.
    ''' </summary>
    Private Function WritePointString(psX As String, psY As String, psZ As String) As String
        Dim oPoint

        oPoint = "(" & CAD44Number(NoZeroesAtEnd(psX)) & "|"
        oPoint = oPoint & CAD44Number(NoZeroesAtEnd(psY)) & "|"
        oPoint = oPoint & CAD44Number(NoZeroesAtEnd(psZ)) & ")"
        Return oPoint
    End Function

    ' ########################################################################################################
    'ReduceExpression Seperator "0" at end and translate deg to grd, Einheitslos to oE
    ' ########################################################################################################
    Public Function ReduceExpression(psExpression As String) As String
        Dim sExprArray As String()
        Dim sRight As String = ""

        psExpression = psExpression.Trim()

        If isEmpty(psExpression) Then Return psExpression

        psExpression = psExpression.Replace("  ", " ")

        ' The expression is split at spaces, so a value and its unit are handled as separate
        ' tokens. For example, with '.' as sSystemDecimalSeperator, "10.500 mm" becomes "10.5 mm",
        ' then "10,5 mm" if CAD44Number translates it.
        sExprArray = psExpression.Split(" ")

        ' Only tokens containing sSystemDecimalSeperator are treated as numbers, so a token like
        ' "100" keeps its zeros.
        For iOnArray As Integer = 0 To sExprArray.GetUpperBound(0)
            'Delete the 0 or , at the end
            If sExprArray(iOnArray).IndexOf(sSystemDecimalSeperator) > -1 Then
                ' Trailing zeros and then a trailing separator are removed, so "0.0" becomes "0"
                ' and "2.50" becomes "2.5".
                While areEqual(Right(sExprArray(iOnArray), 1), "0")
                    sExprArray(iOnArray) = Left(sExprArray(iOnArray), sExprArray(iOnArray).Length - 1)
                End While

                If areEqual(Right(sExprArray(iOnArray), 1), sSystemDecimalSeperator) Then _
                    sExprArray(iOnArray) = Left(sExprArray(iOnArray), sExprArray(iOnArray).Length - 1)

                sExprArray(iOnArray) = CAD44Number(sExprArray(iOnArray))

                'Translate deg to grd, Einheitslos to oE
            Else
                ' Unit words are compared with the case-sensitive areEqual, so only exactly "deg"
                ' becomes "grd". With bUseTranslation, the user-language words that GetTextUser
                ' returns for degree and unit-less are also mapped, to "grd" and "oE".
                If areEqual(sExprArray(iOnArray), "deg") Then sExprArray(iOnArray) = "grd"
                If bUseTranslation Then
                    If areEqual(GetTextUser("YourLanguageDegree", "", "", "", ""), sExprArray(iOnArray)) Then sExprArray(iOnArray) = "grd"
                    If areEqual(GetTextUser("YourLanguageUnitLess", "", "", "", ""), sExprArray(iOnArray)) Then sExprArray(iOnArray) = "oE"
                End If
            End If
        Next
        Return Join(sExprArray, " ")
    End Function
    ' ########################################################################################################
    'Translate double from system to literals
    ' ########################################################################################################
    Public Function CAD44Number(psNumber As String)
        ' When False, numbers pass unchanged; otherwise the system separator is replaced by ",".
        If Not bDecimalTranslationNeeded Then
            Return psNumber
        End If

        Return psNumber.Replace(sSystemDecimalSeperator, ",")
    End Function

    ' ########################################################################################################
    'Get path to project
    ' ########################################################################################################
    Public Function GetProjectPath(psProject As String, Optional pbReplace As Boolean = True) As String
        ' Both names are compared after the optional ReplaceUserPlaceholders and lower-casing both
        ' sides. The first asProjects row from index 0 whose column 1 matches wins, and its column
        ' 2 is returned as stored, without placeholder replacement. No match gives an empty
        ' string.
        If pbReplace Then psProject = ReplaceUserPlaceholders(psProject)

        For iCounter As Integer = 0 To asProjects.GetUpperBound(0)
            If areEqual(asProjects(iCounter, 1).ToLower(), psProject.ToLower()) Then Return asProjects(iCounter, 2)
        Next

        Return ""
    End Function

    ' ########################################################################################################
    'Get Type for testat
    ' ########################################################################################################
    Public Function GetTestatType(psProject As String) As String
        ' Same lookup as GetProjectPath, but placeholders in the input are always replaced; column
        ' 3 is returned as stored.
        Dim sProject As String = ReplaceUserPlaceholders(psProject)

        For iCounter As Integer = 0 To asProjects.GetUpperBound(0)
            If areEqual(asProjects(iCounter, 1).ToLower(), sProject.ToLower()) Then Return asProjects(iCounter, 3)
        Next

        Return ""
    End Function

    ' ########################################################################################################
    'Get project colour
    ' ########################################################################################################
    Public Function GetProjectColour(psProject As String) As String
        Dim sProject As String = ReplaceUserPlaceholders(psProject)

        'Colour mode RGB(0,0,0)
        For iCounter As Integer = 0 To asProjects.GetUpperBound(0)
            ' Columns 7, 8 and 9 (colour, predecessor and project type) also pass through
            ' ReplaceUserPlaceholders on the way out, unlike columns 2 and 3.
            If areEqual(asProjects(iCounter, 1).ToLower(), sProject.ToLower()) _
                        Then Return ReplaceUserPlaceholders(asProjects(iCounter, 7))
        Next

        Return ""
    End Function

    ' ########################################################################################################
    'Get predecessor of project
    ' ########################################################################################################
    Public Function GetProjectPredecessor(psProject As String, Optional pbReplace As Boolean = True) As String
        ' Placeholder replacement of the input is optional here, as in GetProjectPath.
        Dim sProject As String

        If pbReplace Then
            sProject = ReplaceUserPlaceholders(psProject)
        Else
            sProject = psProject
        End If

        For iCounter As Integer = 0 To asProjects.GetUpperBound(0)
            If areEqual(asProjects(iCounter, 1).ToLower(), sProject.ToLower()) Then Return ReplaceUserPlaceholders(asProjects(iCounter, 8))
        Next

        Return ""
    End Function

    ' ########################################################################################################
    'Get project type of project
    ' ########################################################################################################
    Public Function GetProjectType(psProject As String) As String
        Dim sProject As String = ReplaceUserPlaceholders(psProject)

        For iCounter As Integer = 0 To asProjects.GetUpperBound(0)
            If areEqual(asProjects(iCounter, 1).ToLower(), sProject.ToLower()) Then Return ReplaceUserPlaceholders(asProjects(iCounter, 9))
        Next

        Return ""
    End Function

    ' ########################################################################################################
    'Get project of certificate
    ' ########################################################################################################
    Public Function GetProject(psCertificate As String, Optional pbReplace As Boolean = True) As String
        ' The certificate is a section in sGeneralIniFile, and an explicit Project key takes
        ' precedence. Otherwise the Type key picks the suffix added to sReplaceStringFirstName:
        ' "V" gives "_I", "S" or "E" gives "_II", "W" gives "_III". Under Option Compare Text
        ' these Case tests ignore case.
        Dim sProject As String = INI_ReadValue(psCertificate, "Project", csNone, sGeneralIniFile)

        If areEqual(sProject, csNone) Then
            'Projektbezeichnung, orig. Bauteil, Typ - empfohlene Bezeichnung
            Select Case INI_ReadValue(psCertificate, "Type", csNone, sGeneralIniFile)
                Case "V"
                    sProject = sReplaceStringFirstName + "_I"
                Case "S", "E"
                    sProject = sReplaceStringFirstName + "_II"
                Case "W"
                    sProject = sReplaceStringFirstName + "_III"
                Case Else
                    'No error message required, no certificate available 
                    Return ""
            End Select
        End If

        ' Placeholders are replaced only in a project that was read or built above. A missing or
        ' unknown type has already returned an empty string.
        If pbReplace Then sProject = ReplaceUserPlaceholders(sProject)

        Return sProject
    End Function
    ' ########################################################################################################
    'Compares two strings with option to spell (Ini language match)
    ' ########################################################################################################
    Public Function isEmpty(psTestString As String) As Boolean
        ' String.Compare sorts Nothing before every string, so isEmpty(Nothing) is False and
        ' isNotEmpty(Nothing) is True; only the zero-length string counts as empty.
        Return String.Compare(psTestString, "") = 0
    End Function
    Public Function isNotEmpty(psTestString As String) As Boolean
        Return String.Compare(psTestString, "") <> 0
    End Function
    ''' <summary>
    ''' The two-argument String.Compare is culture-aware and case-sensitive, and Option Compare Text
    ''' does not affect it, so areEqual("Deg", "deg") is False.
    ''' </summary>
    Public Function areEqual(psTestString1 As String, psTestString2 As String) As Boolean
        Return String.Compare(psTestString1, psTestString2) = 0
    End Function
    Public Function areNotEqual(psTestString1 As String, psTestString2 As String) As Boolean
        Return String.Compare(psTestString1, psTestString2) <> 0
    End Function
    ''' <summary>
    ''' Case-insensitive variants: both sides are lower-cased before the same String.Compare.
    ''' </summary>
    Public Function areEqualLC(psTestString1 As String, psTestString2 As String) As Boolean
        psTestString1 = psTestString1.ToLower()
        psTestString2 = psTestString2.ToLower()
        Return String.Compare(psTestString1, psTestString2) = 0
    End Function
    Public Function areNotEqualLC(psTestString1 As String, psTestString2 As String) As Boolean
        psTestString1 = psTestString1.ToLower()
        psTestString2 = psTestString2.ToLower()
        Return String.Compare(psTestString1, psTestString2) <> 0
    End Function

    ' ########################################################################################################
    'Compares two strings with option to spell or values have a defined tolerance (Ini language match)
    ' ########################################################################################################
    Public Function doMatch(psTestString1 As String, psTestString2 As String) As Boolean
        Dim bValuesIdentical As Boolean
        Dim bReturnValue As Boolean

        ' The first argument is the pattern and may hold ':' alternatives and a '±' tolerance; the
        ' second is the plain value. Exact, case-sensitive text equality matches at once, before
        ' any number parsing.
        bValuesIdentical = areEqual(psTestString1, psTestString2)

        'Check if both strings are identical or string1 contains : - if yes, then separate string1 into several parts and check each one for equivalence
        If bValuesIdentical Then
            bReturnValue = True
        ElseIf psTestString1.IndexOf(":") > -1 Then
            ' ":" separates alternatives. The part before the first ":" and the rest are tried
            ' recursively. Example: "5:10±0,5" accepts 5, or anything within 0,5 of 10.
            bReturnValue = doMatch(Left(psTestString1, psTestString1.IndexOf(":")), psTestString2) Or _
                            doMatch(Mid(psTestString1, psTestString1.IndexOf(":") + 2), psTestString2)
        Else
            Dim dValue1 As Double = 0.0
            Dim dValue2 As Double = 0.0
            Dim dTolerance As Double = 0.0

            ' With '±', the text before it is the nominal value and the text after it is the
            ' tolerance. More than one '±' is reported as an INI error and does not match.
            If psTestString1.IndexOf("±"c) > -1 Then
                Dim sStringValues As String() = psTestString1.Split("±"c)

                'Error in INI-file.
                If sStringValues.GetUpperBound(0) > 1 Then
                    CAD44MessageBox("Error in INI-file. Value: " + psTestString1, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Return False
                End If
                Try
                    ' All three numbers are parsed with CAD44culture, so they must use its decimal
                    ' separator. Any parse failure shows a message and gives no match.
                    dValue1 = Convert.ToDouble(sStringValues(0), CAD44culture)
                    dValue2 = Convert.ToDouble(psTestString2, CAD44culture)
                    dTolerance = Convert.ToDouble(sStringValues(1), CAD44culture)
                Catch
                    CAD44MessageBox("Error in INI-file when converted. Values: " + psTestString1 + ", " + psTestString2, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Return False
                End Try
            Else
                Try
                    dValue1 = Convert.ToDouble(psTestString1, CAD44culture)
                    dValue2 = Convert.ToDouble(psTestString2, CAD44culture)
                    ' Without '±', the shared dTolerableVariation is the tolerance. If it is zero,
                    ' numbers never match here, and only the exact text test above can succeed.
                    dTolerance = dTolerableVariation
                Catch
                    CAD44MessageBox("Error in INI-file when converted. Values: " + psTestString1 + ", " + psTestString2, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Return False
                End Try
            End If
            ' Strict less-than: a difference equal to the tolerance does not match. Example:
            ' "10±0,5" matches 9,6 and 10,4 but not 10,5.
            bReturnValue = Math.Abs(dValue1 - dValue2) < dTolerance
        End If

        Return bReturnValue
    End Function

    ' ########################################################################################################
    'Compares two points with option to spell or values have a defined tolerance (Ini language match)
    ' ########################################################################################################
    Public Function doPointsMatch(psTestString1 As String, psTestString2 As String) As Boolean
        Dim bValuesIdentical As Boolean
        Dim bReturnValue As Boolean

        bValuesIdentical = areEqual(psTestString1, psTestString2)

        'Check if both strings are identical or string1 contains $ - if yes, then separate string1 into several parts and check each one for equivalence
        If bValuesIdentical Then
            bReturnValue = True
        ElseIf psTestString1.IndexOf("$") > -1 Then
            ' Example: "(0|0|0)$(1|0|0)" tested against "(1|0|0)" fails on the first part and
            ' matches on the second. Or evaluates both recursive calls in every case.
            bReturnValue = doPointsMatch(Left(psTestString1, psTestString1.IndexOf("$")), psTestString2) Or _
                            doPointsMatch(Mid(psTestString1, psTestString1.IndexOf("$") + 2), psTestString2)
        Else
            'Delete ( and )
            Try
                ' Mid drops the first and last characters, which WritePointString writes as '('
                ' and ')'; they are not checked. A string shorter than two characters gives Mid a
                ' negative length, which throws, is caught and counts as no match.
                psTestString1 = Mid(psTestString1, 2, psTestString1.Length - 2)
            Catch
                Return False
            End Try
            Dim sTestPoint1 As String() = psTestString1.Split("|")
            'Delete ( and )
            Try
                psTestString2 = Mid(psTestString2, 2, psTestString2.Length - 2)
            Catch
                Return False
            End Try

            Dim sTestPoint2 As String() = psTestString2.Split("|")

            'Error in INI-file. (not correct format like (num|num|num)
            If sTestPoint1.GetUpperBound(0) <> 2 Or sTestPoint2.GetUpperBound(0) <> 2 Then
                ' Both sides must split into exactly three '|'-separated parts; anything else
                ' fails without a message.
                Return False
            Else
                ' Each coordinate goes through doMatch, so tolerances and ":" alternatives work
                ' per coordinate, e.g. "(0|10±0,5|0)".
                bReturnValue = doMatch(sTestPoint1(0), sTestPoint2(0)) And _
                               doMatch(sTestPoint1(1), sTestPoint2(1)) And _
                               doMatch(sTestPoint1(2), sTestPoint2(2))
            End If
        End If

        Return bReturnValue
    End Function
End Class
