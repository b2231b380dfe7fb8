' Builds a text identifier for an Inventor assembly constraint and converts the names inside it
' between their raw, simplified and display forms. GetConstraintIdentifier joins the constraint
' name, both entity names, a type-specific block and the limits block into semicolon-separated
' fields, using colons for subfields. TranslateEntityName and TranslateConstraintName map English,
' and optionally user-configured, words to German terms and lower-case them when simplifying.
' PrettifyComponent and ComponentToUpper turn a simplified identifier back into display text.
' DetermineDerivateChar reads one character out of a file name. The methods share the debug
' position fields sDebugProcedure and sDebugPlace, and they append each name they see to
' sCollectedNamesDuringCheck, separated by ";". Option Compare Text makes VB's own string
' operators case-insensitive, but .NET methods such as IndexOf, Replace and StartsWith stay
' case-sensitive.
Option Compare Text
Imports Inventor
Imports Inventor.MessageBoxButtonsEnum
Imports Inventor.MessageBoxReturnValueEnum
Imports System.Windows.Forms.ComboBox
Imports Microsoft.Win32

Partial Public Class ALTEREL
    ''' <summary>
    ''' Suppressed constraints get "". Otherwise the result reads
    ''' name;entityOne;entityTwo;typeBlock;max;min;resting; and may end with a status field. For a
    ''' mate with no limits it ends as the solution type, then the GetOffSet text, then
    ''' ";False;False;False;".
    ''' </summary>
    Public Function GetConstraintIdentifier(ByVal poConstraint As AssemblyConstraint, Optional ByVal pbSimplify As Boolean = True) As String
        ' CDId Name:Direction:NameOne:GeometryOne:NameTwo:GeometryTwo:Type:constraintProperties
        GetConstraintIdentifier = ""
        Dim lsOffSet As String = ""
        Dim lsSolutionType As String = ""
        Dim lsNameOne As String = ""
        Dim lsNameTwo As String = ""
        Dim lbNameOneComplete, lbNameTwoComplete As Boolean
        Dim lbAngleReversed As Boolean = True 'for Inventor angle constraints use the Rev button
        Dim lbOffSetReversed As Boolean = True 'for Inventor constraints use the Rev button, also for inserts
        Dim lbComponentReversed As Boolean = True 'for Inventor constraints use the Rev button
        Dim lbFoundExtendSymmetrie As Boolean = False

        sDebugProcedure = "GetConstraintIdentifier"
        sDebugPlace = "Start"
        ' Returns before anything is added to sCollectedNamesDuringCheck, so suppressed
        ' constraints leave no names behind.
        If poConstraint.Suppressed Then Return ""

        lbNameOneComplete = Not (poConstraint.HealthStatus = Inventor.HealthStatusEnum.kUpToDateHealth)
        sDebugPlace = "Try1"
        Try
            Dim lsName As String = poConstraint.Name
            ' Default names go through the type-word translation so that they compare equal across
            ' languages. Custom names are kept as typed and recorded in the collected-names list.
            If poConstraint.IsDefaultName Then
                lsName = TranslateConstraintName(lsName, pbSimplify)
            Else
                sCollectedNamesDuringCheck = sCollectedNamesDuringCheck & ";" & lsName
            End If

            ' The appended colon makes sure IndexOf finds one, so Left cuts at the first colon.
            ' For example, "Passend:3" becomes "Passend:3:", the colon sits at index 7, and the
            ' result is "Passend"; a name without a colon is kept whole.
            lsName = lsName & ":"
            GetConstraintIdentifier = Strings.Left(lsName, lsName.IndexOf(":"))
            If pbSimplify Then
                ' Lower-casing in simplified mode makes the name field independent of case.
                GetConstraintIdentifier = GetConstraintIdentifier.ToLower & ";"
            Else
                GetConstraintIdentifier = GetConstraintIdentifier & ";"
            End If

            sDebugPlace = "EntityOne"
            Try
                ' The marker is passed into GetConstraintNameFromEntity. If it comes back in the
                ' name, the German geometry label is put in front of it, so a planar face yields
                ' "...Flaeche" followed by the marker.
                lsNameOne = GetConstraintNameFromEntity(poConstraint.EntityOne, csGeometryOneNotDetermined, pbSimplify)
                If lsNameOne.IndexOf(csGeometryOneNotDetermined) > -1 Then
                    lsNameOne = lsNameOne.Replace(csGeometryOneNotDetermined, GetGeomtryName(poConstraint.GeometryOne) & csGeometryOneNotDetermined)
                End If
            Catch
                ' Reading the entity threw, so the missing-entity marker is used and prefixed with
                ' the occurrence name when that can still be read. The marker later makes the
                ' identifier end in "suppressed;".
                lsNameOne = csEntityMissing
                sDebugPlace = "EntityOneMissing"
                Try
                    lsNameOne = TranslateEntityName(poConstraint.OccurrenceOne.Name, pbSimplify, False) & lsNameOne
                Catch
                End Try
            End Try
            lsNameOne = lsNameOne.Trim

            sDebugPlace = "EntityTwo"
            Try
                lsNameTwo = GetConstraintNameFromEntity(poConstraint.EntityTwo, csGeometryTwoNotDetermined, pbSimplify)
                If lsNameTwo.IndexOf(csGeometryTwoNotDetermined) > -1 Then
                    lsNameTwo = lsNameTwo.Replace(csGeometryTwoNotDetermined, GetGeomtryName(poConstraint.GeometryTwo) & csGeometryTwoNotDetermined)
                End If
            Catch
                lsNameTwo = csEntityMissing
                sDebugPlace = "EntityTwoMissing"
                Try
                    lsNameTwo = TranslateEntityName(poConstraint.OccurrenceTwo.Name, pbSimplify, False) & lsNameTwo
                Catch
                End Try
            End Try
            lsNameTwo = lsNameTwo.Trim

            'make sure the same reference are comming first
            If pbSimplify And (poConstraint.Type = ObjectTypeEnum.kMateConstraintObject Or poConstraint.Type = ObjectTypeEnum.kFlushConstraintObject) Then
                ' A mate or flush with zero offset is the same whatever its side order, so the two
                ' names are sorted ascending. Equal constraints built with swapped sides then give
                ' the same identifier.
                Dim lbExchangeContraintSides As Boolean
                Try
                    ' If the offset can't be read, no swap happens and the original order is kept.
                    lbExchangeContraintSides = (poConstraint.Offset.Value = 0)
                Catch ex As Exception
                    lbExchangeContraintSides = False
                End Try
                ' String.Compare is culture-sensitive and case-sensitive. For example, nameOne "b"
                ' and nameTwo "a" compare > 0, so the output order becomes "a;b;".
                If lbExchangeContraintSides And String.Compare(lsNameOne, lsNameTwo) > 0 Then
                    ' The side markers are exchanged as well, so the first written field always
                    ' carries the geometry-one marker.
                    lsNameOne = lsNameOne.Replace(csGeometryOneNotDetermined, csGeometryTwoNotDetermined)
                    lsNameTwo = lsNameTwo.Replace(csGeometryTwoNotDetermined, csGeometryOneNotDetermined)
                    GetConstraintIdentifier = GetConstraintIdentifier & lsNameTwo & ";" & lsNameOne & ";"
                Else
                    GetConstraintIdentifier = GetConstraintIdentifier & lsNameOne & ";" & lsNameTwo & ";"
                End If
            Else
                GetConstraintIdentifier = GetConstraintIdentifier & lsNameOne & ";" & lsNameTwo & ";"
            End If

            Dim loConstraintType As ObjectTypeEnum = poConstraint.Type
            ' The debug place stays on this value, so an exception caught below can be traced to
            ' the type-specific block.
            sDebugPlace = csCAD44Constraint
            Try
                ' Each branch appends a type token with colon subfields and sets lsOffSet for the
                ' limits block. A type not listed adds no token and leaves lsOffSet empty.
                Select Case loConstraintType
                    Case ObjectTypeEnum.kMateConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintMate
                        lsOffSet = GetOffSet(poConstraint)
                        Try
                            ' If the property throws, the value becomes unavailable. An enum value
                            ' not listed leaves lsSolutionType empty, which gives a trailing ":".
                            Select Case (poConstraint.SolutionType)
                                Case MateConstraintSolutionTypeEnum.kAlignedSolutionType
                                    lsSolutionType = csSolutionTypeAligned
                                Case MateConstraintSolutionTypeEnum.kNoSolutionType
                                    lsSolutionType = csSolutionTypeNo
                                Case MateConstraintSolutionTypeEnum.kOpposedSolutionType
                                    lsSolutionType = csSolutionTypeOpposed
                                Case MateConstraintSolutionTypeEnum.kUndirectedSolutionType
                                    lsSolutionType = csSolutionTypeUndirected
                            End Select
                        Catch ex As Exception
                            lsSolutionType = csSolutionTypeUnavailable
                        End Try
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & lsSolutionType
                    Case ObjectTypeEnum.kFlushConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintFlush
                        lsOffSet = GetOffSet(poConstraint)
                    Case ObjectTypeEnum.kAngleConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintAngle 'as spelled in in ALTEREL
                        ' Booleans are concatenated as "True" or "False" text, so each flag
                        ' becomes one subfield.
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.Directed
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.DirectionOneReversed
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.DirectionTwoReversed
                        ' Even on failure an empty subfield is written, so later subfields keep
                        ' their position.
                        Try
                            GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.SolutionType

                        Catch
                            GetConstraintIdentifier = GetConstraintIdentifier & ":"
                        End Try
                        Try
                            ' A missing reference vector also writes an empty subfield.
                            If poConstraint.ReferenceVectorEntity Is Nothing Then
                                GetConstraintIdentifier = GetConstraintIdentifier & ":"
                            Else
                                GetConstraintIdentifier = GetConstraintIdentifier & ":" & TranslateEntityName(poConstraint.ReferenceVectorEntity.Name, pbSimplify, False)
                            End If
                        Catch
                            GetConstraintIdentifier = GetConstraintIdentifier & ":"
                        End Try
                        ' Angle and insert start their offset with ":", so it becomes one more
                        ' subfield of the type block in front of the limits.
                        lsOffSet = ":" & ReduceExpression(poConstraint.Angle.Expression)
                    Case ObjectTypeEnum.kTangentConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintTangent
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.InsideTangency
                        lsOffSet = GetOffSet(poConstraint)
                    Case ObjectTypeEnum.kInsertConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintInsert
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.AxesOpposed
                        lsOffSet = ":" & ReduceExpression(poConstraint.Distance.Expression)
                    Case ObjectTypeEnum.kAssemblySymmetryConstraintObject
                        GetConstraintIdentifier = GetConstraintIdentifier & csConstraintSymmetry
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & poConstraint.NormalsOpposed
                        Dim lsSymmetryPlane As String = ""
                        ' Work planes are named. Any other symmetry plane is named by its geometry
                        ' type plus the uncertainty marker, and the entity name is used only when
                        ' its geometry can't be read.
                        If poConstraint.SymmetryPlane.Type = ObjectTypeEnum.kWorkPlaneObject Or poConstraint.SymmetryPlane.Type = ObjectTypeEnum.kWorkPlaneProxyObject Then
                            lsSymmetryPlane = TranslateEntityName(poConstraint.SymmetryPlane.Name, True, True)
                            If pbSimplify Then lsSymmetryPlane = lsSymmetryPlane.ToLower
                        Else
                            Try
                                lsSymmetryPlane = GetGeomtryName(poConstraint.SymmetryPlane.Geometry) & csSymmetryGeometryNotDetermined
                            Catch ex As Exception
                                lsSymmetryPlane = TranslateEntityName(poConstraint.SymmetryPlane.Name, True, True)
                            End Try
                        End If
                        GetConstraintIdentifier = GetConstraintIdentifier & ":" & lsSymmetryPlane
                        ' Marks the symmetry case so the limits block is replaced by a fixed one.
                        lbFoundExtendSymmetrie = True
                End Select

                ' GetConstraintLimits returns offset;max;min;resting, so the offset closes the
                ' type block and three flag fields follow. The symmetry branch writes
                ' ";False;False;False;" to keep the same field count.
                If Not lbFoundExtendSymmetrie Then
                    GetConstraintIdentifier = GetConstraintIdentifier & GetConstraintLimits(poConstraint.ConstraintLimits, lsOffSet)
                    GetConstraintIdentifier = GetConstraintIdentifier & ";" 'this is missing the zweite Liste
                Else
                    GetConstraintIdentifier = GetConstraintIdentifier & ";" 'this is missing the zweite Liste
                    GetConstraintIdentifier = GetConstraintIdentifier & "False;" & "False;" & "False;" 'no constraint limits
                End If

            Catch
                ' Any failure while reading type data appends the missing-entity marker, which the
                ' next check turns into a "suppressed;" status field.
                GetConstraintIdentifier = GetConstraintIdentifier & csEntityMissing
            End Try

            ' Only one status is added: "suppressed;" wins over "invalid;". Healthy constraints
            ' with all entities present get no status field.
            If GetConstraintIdentifier.IndexOf(csEntityMissing) > -1 Then
                GetConstraintIdentifier = GetConstraintIdentifier & "suppressed" & ";"
            ElseIf Not poConstraint.HealthStatus = Inventor.HealthStatusEnum.kUpToDateHealth Then
                'show constraints in CD_Mate_Flush2Leg as suppressed because component shape can't be detected.
                GetConstraintIdentifier = GetConstraintIdentifier & "invalid" & ";"
            End If
        Catch ex As Exception
            ' The identifier built up to the failure is still returned after the message.
            ExecptionMesageBox(ex.ToString, "2")
        End Try

        sDebugPlace = "Try4"
        Return GetConstraintIdentifier
    End Function
    ''' <summary>
    ''' The enabled flags are booleans converted to "True"/"False" text. An enabled limit adds its
    ''' reduced expression after a colon. If either limit is enabled, the offset is replaced by
    ''' ":variabel", because the position is then not fixed. For example, max on and min off give
    ''' ":variabel;True:&lt;reduced max&gt;;False;" followed by the resting flag.
    ''' </summary>
    Private Function GetConstraintLimits(ByVal poConstraintLimits As ConstraintLimits, ByVal psOffset As String) As String
        GetConstraintLimits = ""
        Dim lbPartnerFound As Boolean = False
        GetConstraintLimits = poConstraintLimits.MaximumEnabled
        If poConstraintLimits.MaximumEnabled Then
            GetConstraintLimits = GetConstraintLimits & ":" & ReduceExpression(poConstraintLimits.Maximum.Expression)
            lbPartnerFound = True
        End If
        GetConstraintLimits = GetConstraintLimits & ";"
        GetConstraintLimits = GetConstraintLimits & poConstraintLimits.MinimumEnabled
        If poConstraintLimits.MinimumEnabled Then
            GetConstraintLimits = GetConstraintLimits & ":" & ReduceExpression(poConstraintLimits.Minimum.Expression)
            lbPartnerFound = True
        End If
        If lbPartnerFound Then
            GetConstraintLimits = ":variabel;" & GetConstraintLimits
        Else
            GetConstraintLimits = psOffset & ";" & GetConstraintLimits
        End If
        GetConstraintLimits = GetConstraintLimits & ";" & poConstraintLimits.RestingPositionEnabled
        Exit Function
    End Function
    ''' <summary>
    ''' The first matching TypeOf wins and each branch returns a German label as a string. Any other
    ''' geometry, including Nothing, gives "Sonstiges".
    ''' </summary>
    Private Function GetGeomtryName(ByVal poGeometry As Object) As Object
        Select Case True
            Case TypeOf poGeometry Is Point
                Return "Punkt"
            Case TypeOf poGeometry Is Plane
                Return "Flaeche"
            Case TypeOf poGeometry Is Line
                Return "Linie"
            Case TypeOf poGeometry Is Cylinder
                Return "Zylinder"
            Case TypeOf poGeometry Is Circle
                Return "Kreis"
            Case TypeOf poGeometry Is Vector
                Return "Vektor"
            Case TypeOf poGeometry Is Arc3d
                Return "Bogen3D"
            Case TypeOf poGeometry Is Vertex
                Return "Kante"
            Case TypeOf poGeometry Is Sphere
                Return "Kugel"
            Case TypeOf poGeometry Is BSplineSurface
                Return "BSpline-Oberflaeche"
            Case Else
                Return "Sonstiges"
        End Select
    End Function
    Public Sub DebugMsgBox(ByVal psMessageText As String, Optional ByVal piShowLevel As Integer = 3)
        ' Shows the message only when the global iDebugLevel is at least piShowLevel, which
        ' defaults to 3.
        If iDebugLevel < piShowLevel Then Exit Sub
        CAD44MessageBox(psMessageText, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
    End Sub

    Public Function ReplaceIfGiven(ByVal psResult As String, ByVal psToReplace As String, ByVal psReplaceBy As String) As String
        ' String.Replace throws on an empty search string, so empty or missing user texts leave
        ' psResult unchanged.
        If isEmpty(psToReplace) Or psToReplace Is Nothing Then
            Return psResult
        Else
            Return psResult.Replace(psToReplace, psReplaceBy)
        End If
    End Function

    ''' <summary>
    ''' The order of the replacements matters: "Work Plane" is handled before " Plane", otherwise it
    ''' would become "Work-Ebene". For example, "XY Plane" becomes "XY-Ebene". The colon
    ''' replacements at the end keep colons inside names from clashing with the identifier's colon
    ''' separator.
    ''' </summary>
    Public Function TranslateEntityName(ByVal psName As String, Optional ByVal pbSimplify As Boolean = True, Optional ByVal pbSimplifyingReplace As Boolean = True) As String
        ' Empty names return "" and aren't recorded.
        If isEmpty(psName) Then Return ""

        TranslateEntityName = psName
        TranslateEntityName = TranslateEntityName.Replace("Work Plane", "Arbeitsebene")
        TranslateEntityName = TranslateEntityName.Replace("Work Axis", "Arbeitsachse")
        TranslateEntityName = TranslateEntityName.Replace("Work Point", "Arbeitspunkt")
        TranslateEntityName = TranslateEntityName.Replace(" Plane", "-Ebene")
        TranslateEntityName = TranslateEntityName.Replace(" Axis", "-Achse")
        TranslateEntityName = TranslateEntityName.Replace("Center Point", "Mittelpunkt")
        TranslateEntityName = TranslateEntityName.Replace("UCS", "BKS")
        TranslateEntityName = TranslateEntityName.Replace("_Weldbead", "Schweißnaht")

        ' User-configured words for the same terms are mapped to the German ones. A word left
        ' empty is skipped by ReplaceIfGiven.
        If bUseTranslation Then
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageWorkPlane", "", "", "", ""), "Arbeitsebene")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageWorkAxis", "", "", "", ""), "Arbeitsachse")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageWorkPoint", "", "", "", ""), "Arbeitspunkt")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguagePlane", "", "", "", ""), "-Ebene")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageAxis", "", "", "", ""), "-Achse")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageCenterPoint", "", "", "", ""), "Mittelpunkt")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageUCS", "", "", "", ""), "BKS")
            TranslateEntityName = ReplaceIfGiven(TranslateEntityName, GetTextUser("YourLanguageWeldbead", "", "", "", ""), "Schweißnaht")
        End If

        ' Records the translated name before simplification, so the list keeps its original case
        ' and ß.
        sCollectedNamesDuringCheck = sCollectedNamesDuringCheck & ";" & TranslateEntityName
        If pbSimplify Then
            ' The simplified form avoids ß and upper case so that comparisons don't depend on
            ' spelling.
            TranslateEntityName = TranslateEntityName.Replace("Schweißnaht", "Schweissnaht")
            TranslateEntityName = TranslateEntityName.ToLower
            TranslateEntityName = ReplaceFirstname(TranslateEntityName, "")
            If pbSimplifyingReplace Then
                TranslateEntityName = ReplaceMiddleSignFile(TranslateEntityName, "?")
            End If
        End If
        TranslateEntityName = TranslateEntityName.Trim
        ' ": " is handled before ":". For example, "teil: 1" becomes "teil>1", and "teil:1"
        ' becomes "teil#1"; PrettifyComponent turns "#" back into ":".
        TranslateEntityName = TranslateEntityName.Replace(": ", ">")
        TranslateEntityName = TranslateEntityName.Replace(":", "#")
    End Function

    Public Function TranslateConstraintName(ByVal poName As String, Optional pbSimplify As Boolean = False) As String
        ' Maps constraint-type words held in the constants to German type names, so default names
        ' read alike in every language.
        TranslateConstraintName = poName

        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintMate, "Passend")
        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintFlush, "Fluchtend")
        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintAngle, "Winkel")
        ' An existing "Tangential" is masked while the tangent constant is replaced, so that
        ' replacement can't match inside it; the mask is then undone.
        TranslateConstraintName = TranslateConstraintName.Replace("Tangential", "Tang@ential") 'to avoid double replacement from tangentail
        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintTangent, "Tangential")
        TranslateConstraintName = TranslateConstraintName.Replace("Tang@ential", "Tangential")

        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintInsert, "Einfügen")
        TranslateConstraintName = TranslateConstraintName.Replace(csConstraintSymmetry, "Symmetrie")
        ' UCS constraints get a localized text whose fallback is "BKS zu BKS".
        TranslateConstraintName = TranslateConstraintName.Replace("UCS", GetText("BKS2BKS", "BKS zu BKS", "", "", ""))

        If bUseTranslation Then
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageMate", "", "", "", ""), "Passend")
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageFlush", "", "", "", ""), "Fluchtend")
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageAngle", "", "", "", ""), "Winkel")
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageTangent", "", "", "", ""), "Tangential")
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageInsert", "", "", "", ""), "Einfügen")
            TranslateConstraintName = ReplaceIfGiven(TranslateConstraintName, GetTextUser("YourLanguageSymmetry", "", "", "", ""), "Symmetrie")
        End If
        ' Matches the ß to ss rewrite in TranslateEntityName: simplified names use "ue" for the
        ' umlaut.
        If pbSimplify Then TranslateConstraintName = TranslateConstraintName.Replace("Einfügen", "Einfuegen")
    End Function

    ''' <summary>
    ''' Splits the identifier at ":", restores capitals in each part and joins the parts again with
    ''' ":". The separators and markers are then rewritten for display.
    ''' </summary>
    Public Function PrettifyComponent(ByVal psComponenent As String, Optional ByVal pbSimplified As Boolean = False, Optional ByVal psUncertainGeometryMarker As String = "", Optional ByVal pbUserInput As Boolean = False) As String
        '"Fluchtend:Boden_2:BKS:Flaeche:Lukendeckel_Neu:XY-Ebene>1:Flaeche:Flush:variabel;;False;False;False" --> "Fluchtend:Boden2:BKS:Fläche:Lukendeckel-Neu:XY-Ebene:Fläche:Flush;"
        'pbUserInput: Interpret theses words as user input and convert to active language
        sDebugProcedure = "PrettifyComponent"
        sDebugPlace = "Start PrettifyComponent"
        If isEmpty(psComponenent) Then Return ""
        ' For user input the whole text is converted first, then again part by part.
        If pbUserInput Then psComponenent = LowerToUser(psComponenent)
        Dim lsConstraint As String = ""
        Dim lbIsSymmetry As Boolean, lbOffSetReverse, lbPlaneReverse, lbUscsUsed As Boolean
        Dim lsOffSet As String
        Dim llPartType As Long
        Dim lsTempComponent As String

        sDebugPlace = "Split into single components"
        Dim lasTempConstraints As String() = psComponenent.Split(":")

        sDebugPlace = "Loop over single components"
        For liZaehler = 0 To lasTempConstraints.GetUpperBound(0)
            If pbSimplified Then 'convert back to Uppercase
                If pbUserInput Then
                    lasTempConstraints(liZaehler) = LowerToUser(lasTempConstraints(liZaehler))
                    lsConstraint = lsConstraint & lasTempConstraints(liZaehler)
                Else
                    lasTempConstraints(liZaehler) = ComponentToUpper(lasTempConstraints(liZaehler))
                    ' Only the first "?" in each part becomes "±". Any further ones are turned
                    ' into "_" at the end.
                    lasTempConstraints(liZaehler) = Replace(lasTempConstraints(liZaehler), "?", "±", 1, 1, CompareMethod.Text)
                    lsConstraint = lsConstraint & lasTempConstraints(liZaehler)
                End If
            Else 'standard
                If pbUserInput Then
                    lsConstraint = lsConstraint & LowerToUser(lasTempConstraints(liZaehler))
                Else
                    lsConstraint = lsConstraint & ComponentToUpper(lasTempConstraints(liZaehler))
                End If
            End If
            ' Adds the ":" back between parts but not after the last one.
            If liZaehler < lasTempConstraints.GetUpperBound(0) Then lsConstraint = lsConstraint & ":"
        Next

        ' The three geometry markers go through "@" so that they all end up as the same
        ' psUncertainGeometryMarker. Any literal "@" in the text is replaced too.
        lsConstraint = lsConstraint.Replace(csEntityMissing, csSuppressedIndicator)
        lsConstraint = lsConstraint.Replace(csGeometryOneNotDetermined, "@")
        lsConstraint = lsConstraint.Replace(csGeometryTwoNotDetermined, "@")
        lsConstraint = lsConstraint.Replace(csSymmetryGeometryNotDetermined, "@")
        lsConstraint = lsConstraint.Replace("@", psUncertainGeometryMarker)
        lsConstraint = lsConstraint.Replace("?", "_")
        ' ":" has to become ">" before "#" becomes ":", or the colons restored from entity names
        ' would turn into ">". For example, "a:b#1" becomes "a>b:1", before capitalization
        ' effects.
        lsConstraint = lsConstraint.Replace(":", ">")
        lsConstraint = lsConstraint.Replace("#", ":")
        lsConstraint = lsConstraint.Replace("§", "#")
        Return lsConstraint
    End Function
    ''' <summary>
    ''' Splits at the first backslash and handles each side on its own, so every path segment is
    ''' capitalized separately.
    ''' </summary>
    Public Function ComponentToUpper(ByVal psName As String, Optional ByVal psDelimiter As String = "?")
        Dim lsBeforeSpecialChar As String
        Dim lsAfterSpecialChar As String
        Dim liZaehler As Integer
        Dim lsComponentToUpper As String
        Dim lsShortDoc As String
        Dim lsSpecial As String
        Dim lsAllcharToTest As String

        Dim llIndex As Integer
        Dim liPosition As Integer

        If psName.IndexOf("\") > -1 Then
            Dim lsShortName As String = Strings.Left(psName, psName.IndexOf("\"))
            Dim lsShortBackPath As String = Mid(psName, psName.IndexOf("\") + 2)
            Return ComponentToUpper(lsShortName, psDelimiter) & "\" & ComponentToUpper(lsShortBackPath, psDelimiter)
        End If

        sDebugProcedure = "ComponentToUpper"
        sDebugPlace = "Start ComponentToUpper"
        lsComponentToUpper = ""
        lsSpecial = csIgnoreAtEnd 'this characters should be ignored at the end
        ' "#" acts as an end sentinel, but IndexOf finds the first "#". For a name that already
        ' contains "#", only the text before it is tested.
        lsAllcharToTest = psName.ToLower & "#" 'the lcase is done by the translator, I mixed up the code, now I have to handle it here.
        lsAllcharToTest = lsAllcharToTest.Replace("±", "_") 'the upper of a _ is a ±
        liPosition = lsAllcharToTest.IndexOf("#") 'name end position

        sDebugPlace = "Test for alternative writtings"
        ' Steps back over trailing characters listed in csIgnoreAtEnd. If the name ends in two
        ' such characters, the lookup key is two characters shorter.
        While lsSpecial.IndexOf(Strings.Right(Strings.Left(lsAllcharToTest, liPosition), 1)) > -1 And liPosition > 0
            liPosition -= 1 'step back over the characters to ignore
        End While
        DebugMsgBox("C2U: " & lsAllcharToTest & " - " & Strings.Left(lsAllcharToTest, liPosition), 3)

        ' A lower-case match in the irregular-notation table returns the stored spelling at the
        ' same index. The skipped tail is copied from the original name, because Mid starts one
        ' past the key's length.
        llIndex = Array.IndexOf(Me.asUnregularNotationSimplified, Strings.Left(lsAllcharToTest, liPosition))
        If llIndex > -1 Then
            Return Me.asUnregularNotation(llIndex) & Mid(psName, liPosition + 1)
        End If

        sDebugPlace = "Delimeter is empty, return empty string"
        ' An empty delimiter returns "" only after the table lookup has failed.
        If isEmpty(psDelimiter) Then
            Return ""
        End If

        If psName.IndexOf(psDelimiter) > -1 Then
            sDebugPlace = "Delimeter is found, first part upper"
            ' Before the delimiter everything is upper-cased, and the first character after it
            ' too. For example, "abc?def" becomes "ABC?Def".
            lsBeforeSpecialChar = Strings.Left(psName, psName.IndexOf(psDelimiter))
            lsBeforeSpecialChar = lsBeforeSpecialChar.ToUpper
            lsBeforeSpecialChar = lsBeforeSpecialChar & psDelimiter & Mid(psName, psName.IndexOf(psDelimiter) + 2, 1).ToUpper
            lsBeforeSpecialChar = lsBeforeSpecialChar & Mid(psName, psName.IndexOf(psDelimiter) + 3)
            lsComponentToUpper = lsBeforeSpecialChar

            sDebugPlace = "Capitalize after special characters"
            For liZaehler = 0 To Me.asCapitalizeAfterChars.GetUpperBound(0)
                lsComponentToUpper = CapitalizeAfter(lsComponentToUpper, Me.asCapitalizeAfterChars(liZaehler), 1000)
            Next

            If lsComponentToUpper.StartsWith("bks") Then
                lsComponentToUpper = "BKS" & Mid(lsComponentToUpper, 4)
            End If
            For liZaehler = 0 To Me.asCapitalizeAfterChars.GetUpperBound(0)
                lsComponentToUpper = CapitalizeAfter(lsComponentToUpper, Me.asCapitalizeAfterChars(liZaehler), 1000)
            Next
            Return lsComponentToUpper
        Else
            lsComponentToUpper = psName
            ' StartsWith is case-sensitive here, so only lower-case "bks" and coordinate-plane
            ' prefixes are forced to upper case before CapitalizeString runs.
            If lsComponentToUpper.StartsWith("bks") Then
                lsComponentToUpper = "BKS" & Mid(lsComponentToUpper, 4)
            End If
            If lsComponentToUpper.StartsWith("xy-") Then
                lsComponentToUpper = "XY-" & Mid(lsComponentToUpper, 4)
            End If
            If lsComponentToUpper.StartsWith("xz-") Then
                lsComponentToUpper = "XZ-" & Mid(lsComponentToUpper, 4)
            End If
            If lsComponentToUpper.StartsWith("yz-") Then
                lsComponentToUpper = "YZ-" & Mid(lsComponentToUpper, 4)
            End If
            lsComponentToUpper = CapitalizeString(lsComponentToUpper)
            For liZaehler = 0 To Me.asCapitalizeAfterChars.GetUpperBound(0)
                lsComponentToUpper = CapitalizeAfter(lsComponentToUpper, Me.asCapitalizeAfterChars(liZaehler), 1000)
            Next
            Return lsComponentToUpper
        End If
    End Function

    ''' <summary>
    ''' Only the file name after the last backslash is examined. For example, "C:\dir\12A_B.ipt" is
    ''' reduced to "12A_B.ipt".
    ''' </summary>
    Public Function DetermineDerivateChar(ByVal psFile As String, ByVal psStringMiddle As String, Optional ByVal psReplaceMiddle As String = "") As String
        'get part number from file name Artikelnummer_ZB, new version: Artikelnummer-ZB
        'get Replace string, often "?"
        'get Char to Replace, determinated from "?"

        Dim lsFile As String = psFile
        Dim lsServer As String = ""

        If psFile.IndexOf("\") > -1 Then
            lsFile = Mid(psFile, psFile.LastIndexOf("\") + 2)
            lsServer = Strings.Left(psFile, psFile.LastIndexOf("\"))
        End If

        ' With "?" requested, the candidates are tried in the order "?", "!", "+", "_", and the
        ' first one found wins. A candidate at position 0 does not count. Without one, the
        ' character before the first dot is the derivate character.
        If areEqual(psStringMiddle, "?") Then
            If lsFile.IndexOf("?") > 0 Then
                lsFile = GetDerivateChar(lsFile, "?", psReplaceMiddle)
            ElseIf lsFile.IndexOf("!") > 0 Then
                lsFile = GetDerivateChar(lsFile, "!", psReplaceMiddle)
            ElseIf lsFile.IndexOf("+") > 0 Then
                lsFile = GetDerivateChar(lsFile, "+", psReplaceMiddle)
            ElseIf lsFile.IndexOf("_") > 0 Then
                lsFile = GetDerivateChar(lsFile, "_", psReplaceMiddle)
            Else
                ' With no delimiter found, the last character before the first dot is returned.
                ' For example, "1234A.ipt" gives "A".
                lsFile = Strings.Right(lsFile.Split(".")(0), 1)
            End If
        Else
            ' As with "?", a delimiter at position 0 doesn't count.
            If lsFile.IndexOf(psStringMiddle) > 0 Then
                lsFile = GetDerivateChar(lsFile, psStringMiddle, psReplaceMiddle)
            Else
                lsFile = Strings.Right(lsFile.Split(".")(0), 1)
            End If
        End If
        Return lsFile
    End Function

    Private Function GetDerivateChar(psFile As String, psStringMiddle As String, Optional psReplaceMiddle As String = "")
        If isEmpty(psReplaceMiddle) Then psReplaceMiddle = psStringMiddle
        Dim lsFile As String = psFile
        Dim liPosition As Integer = lsFile.IndexOf(psStringMiddle)
        ' The 0-based IndexOf is used as a 1-based Mid start, so the character just before the
        ' delimiter is returned. For example, in "12A_B.ipt" the "_" is at index 3, and Mid(…, 3,
        ' 1) gives "A". Callers only get here with an index above 0, so the Mid start is at least
        ' 1.
        GetDerivateChar = Mid(lsFile, lsFile.IndexOf(psStringMiddle), 1)
    End Function

End Class
