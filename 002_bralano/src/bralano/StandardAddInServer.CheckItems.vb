' Compares the constraints, components or construction elements of an Inventor part or assembly
' with an expected list, then reports the differences, records the result and offers to match
' them. CheckItems first skips document kinds that are not tested and runs the derivation, sketch
' and path prerequisites. It then builds a semicolon-separated identifier string for each item and
' passes the expected and found arrays to MatchData and SpecialHandling. When fewer items match
' than expected, it looks for an earlier derived version whose recorded list may fit better and
' can switch to that list. Leftovers are sorted into missing, double, changed and additional
' items, and the result goes through WriteItemCheck. When items are both missing and additional,
' the user gets scored candidate lists through the per-kind matching dialogs; Option Strict Off
' permits the late-bound CObj(...) member calls used on component definitions.
Option Strict Off
Imports Inventor

Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

#Region "Global Functions"


    ''' <summary>
    ''' Runs one comparison for psKind, which the code handles as "Constraint", "Component" or
    ''' "ConstElem". The shown message boxes open only when pbUserCheck is True; with False, short
    ''' codes such as "Constraint3;" or psKind &amp; "1;" are appended to sGeometryErrors instead. A
    ''' non-empty psActualFile replaces the document's full file name as the key for expected data
    ''' and result records. A non-empty psDerivateChar forces the version letter used in the
    ''' previous-version search. The early exits that skip the test leave bContinue False.
    ''' </summary>
    Public Overloads Sub CheckItems(ByVal psKind As String, ByVal poDocument As Document, Optional ByVal pbUserCheck As Boolean = True, Optional ByVal psActualFile As String = "", Optional ByVal psDerivateChar As String = "")

        'Check one item kind (Component, Constraint, Constraint Elements) of document

        cad44instance.sCollectedNamesDuringCheck = ""


        ' Part documents have no assembly constraints or occurrences, so these two kinds end here
        ' without any record; on .ipt files the ConstElem success path records OK for both kinds
        ' instead.
        If poDocument.DocumentType = DocumentTypeEnum.kPartDocumentObject And (cad44instance.areEqual(psKind, "Constraint") Or cad44instance.areEqual(psKind, "Component")) Then
            Exit Sub
        End If


        'check must be a assembly or partdocument
        cad44instance.sDebugProcedure = "CheckItems"
        cad44instance.iDebugLevel = 2

        cad44instance.sDebugPlace = "Start"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)


        Dim sActualFile As String
        Dim sItemText As String = ""
        Dim sHeaderText As String = ""
        Dim sMatchInfo As String = ""
        Dim sRecordedMatches As String = ""
        Dim sPreviousVersion As String = ""
        Dim sDerivatedFile As String = ""
        Dim sDerivatedChar As String = ""
        Dim sEndVersion As String = ""
        Dim bExpectedEmpty As Boolean = False

        'String 1dim
        Dim astrExpected As String()
        Dim astrFound As String()
        Dim astrRes As String()
        Dim astrResOriginal As String() 'some Items popped up with a value (name) which originally are not here. 
        ' It is a bad idea to read the
        ' data from poDocument again and map these data to the string of this procedure
        ' e.g. with a constraint defined via angle between lines, 
        ' the names are created new on each read. So these names are different from the original read.
        'To solve each problem: keep only the original and reset the name after a "not" is found.
        Dim astrFault As String()
        Dim astrDouble As String()
        Dim astrNotice As String()



        Dim iCount As Integer
        Dim iExpectedCount As Integer
        Dim iResCount As Integer = 0
        Dim iMatchCount As Integer = 0
        Dim iVersionIndex As Integer = 0
        Dim iVersionResCount As Integer = 0
        ' These three counters become the numbers of leftover found, leftover expected and double
        ' items, and together they decide the result.
        Dim iResAdditionalItems As Integer = 0
        Dim iResFaultItems As Integer = 0
        Dim iResDoubleItems As Integer = 0
        Dim iPrevVersionMatchesCount As Integer = 0

        ' Every work array starts with zero elements (upper bound -1), so AddItemToStringArray and
        ' the GetUpperBound loops also work on empty input.
        ReDim astrFault(-1)
        ReDim astrFound(-1)
        ReDim astrRes(-1)
        ReDim astrResOriginal(-1)
        ReDim astrExpected(-1)
        ReDim astrDouble(-1)
        ReDim astrNotice(-1)

        cad44instance.sDesignParameterTestValue = ""
        cad44instance.sDebugPlace = "Start 3"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        ' The file name chosen here keys the expected data, the ini lookups and every
        ' WriteItemCheck call below.
        If cad44instance.isEmpty(psActualFile) Then
            sActualFile = poDocument.FullFileName
        Else
            sActualFile = psActualFile
        End If

        ' GetExpectedData fills astrExpected by reference; when it fails, the check stops with
        ' bContinue False and nothing is recorded.
        If Not GetExpectedData(sActualFile, psKind, astrExpected, poDocument.DocumentType, pbUserCheck) Then
            bContinue = False
            Exit Sub
        End If
        ' Counts expected items from the upper bound. An array whose only entry is empty gives 0,
        ' a single non-empty entry gives 1, and upper bound 2 with a non-empty first entry gives
        ' 3; only the first entry decides whether one is added.
        iExpectedCount = astrExpected.GetUpperBound(0)
        If cad44instance.isNotEmpty(astrExpected(0)) Then
            iExpectedCount = iExpectedCount + 1
        End If
        'iExpectedCount shows the number of items which are expected. If astrExpected is empty, iExpectedCount = 0

        DrawLastWrongBoundingBox(pbUserCheck)

        ' Files generated from STEP data, Content Center files and delivered files are not
        ' compared; they get a record without test and bContinue False.
        If isStepGeneratedFile(poDocument) Then
            If pbUserCheck Then cad44instance.CAD44MessageBox(cad44instance.GetText("No_Test_Of_Step_Generated_Files", _
                "Aus Step-Dateien generierte Komponenten nicht überprüft.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            WriteItemCheckWithOutTest(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName())
            bContinue = False
            Exit Sub
        End If

        If isContentCenterFile(poDocument) Then
            If pbUserCheck Then cad44instance.CAD44MessageBox(cad44instance.GetText("No_Test_Of_By_ContentCenter_Generated_Files", _
                "Aus dem Inhaltscenter generierte Komponenten nicht überprüft.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            WriteItemCheckWithOutTest(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName())
            bContinue = False
            Exit Sub
        End If

        ' Delivered files are skipped unless bCAD44FileChecked or bAdminMode is set; even then, a
        ' file whose Geometriefehler property reads Known is skipped.
        If isCAD44DeliveredFile(poDocument) Then
            If Not cad44instance.bCAD44FileChecked And Not cad44instance.bAdminMode Then

                If pbUserCheck Then cad44instance.CAD44MessageBox(cad44instance.GetText("No_Test_Of_Delivered_Files", _
                    "Gelieferte Dateien werden nicht überprüft.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                bContinue = False
                WriteItemCheckWithOutTest(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName())
                Exit Sub
            End If
            ' The property is read from the custom property set named by sCAD44PropertySet and
            ' compared as text.
            Dim sGeometryErrorState As String = poDocument.PropertySets(cad44instance.sCAD44PropertySet)("Geometriefehler").Value.ToString()
            If cad44instance.areEqual(sGeometryErrorState, "Known") Then
                If pbUserCheck Then cad44instance.CAD44MessageBox(cad44instance.GetText("No_Test_Of_This_Delivered_File", _
                    "Diese gelieferte Datei wird nicht überprüft.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                bContinue = False
                WriteItemCheckWithOutTest(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName())
                Exit Sub
            End If
        End If


        ' An unsaved delivered-to-proceed file stops the check without writing any record, unlike
        ' the skips above.
        If isCAD44DeliveredToProceedFileUnsaved(poDocument) Then
            If pbUserCheck Then cad44instance.CAD44MessageBox(cad44instance.GetText("No_Test_Of_Delivered_Unsaved_Files", _
                "Bitte zunächst Datei speichern.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            bContinue = False
            Exit Sub
        End If

        ' This method sets bContinue nowhere after this line, so all later exits of the method
        ' itself leave it True.
        bContinue = True

        'determine trivial solution: no expected items
        bExpectedEmpty = cad44instance.isEmpty(astrExpected(0))

        ' With recording on, the check counter for this kind in the custom property set goes up by
        ' one; any other psKind value matches no case and counts nothing.
        If cad44instance.bRecordingData Then
            Select Case psKind
                Case "Constraint"
                    poDocument.PropertySets(cad44instance.sCAD44PropertySet)("Beziehungen-Checks").Value += 1
                Case "Component"
                    poDocument.PropertySets(cad44instance.sCAD44PropertySet)("Komponenten-Checks").Value += 1
                Case "ConstElem"
                    poDocument.PropertySets(cad44instance.sCAD44PropertySet)("Konst.-Elemente-Checks").Value += 1
            End Select
        End If

        ' Each prerequisite failure records NotOK for this kind and ends the check before any item
        ' is read; ComponentSketchesOK runs only for assemblies.
        If Not NoDerivedParts(psKind, poDocument, pbUserCheck) Then
            WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
            Exit Sub
        End If

        If Not DocumentSketchesOK(psKind, poDocument, pbUserCheck) Then
            WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
            Exit Sub
        End If

        If Not PathesAndChecksOK(psKind, poDocument, pbUserCheck, cad44instance.bCheckComponentChecked, cad44instance.bForceComponentChecked) Then
            WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
            Exit Sub
        End If

        If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            If Not ComponentSketchesOK(psKind, poDocument, pbUserCheck) Then
                WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
                Exit Sub
            End If
        End If


        cad44instance.sDebugPlace = "Get Test Data"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        ' Each case fills astrFound with one identifier string per item, built by the
        ' cad44instance Get...Identifier helpers. It also sets sHeaderText, later used as the ini
        ' section prefix for earlier versions, and sItemText, used in messages.
        Select Case psKind

            Case "Constraint"

                '------------------------- Get test data -----------------------

                sHeaderText = "Beziehungen:"
                sItemText = "Beziehung"


                'Get constraint names
                Dim oConstraints As AssemblyConstraints
                Dim oAsmDoc As AssemblyDocument

                ' The exit at the top keeps part documents out of this case, but the Else branch
                ' still leaves both arrays empty and jumps past the loop.
                If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                    oAsmDoc = poDocument
                    oConstraints = oAsmDoc.ComponentDefinition.Constraints
                    iCount = oConstraints.Count
                Else
                    ReDim astrFound(-1) 'there are no assembly constraints in a part document
                    ReDim astrResOriginal(-1)
                    GoTo EndConstraints
                End If

                ' Inventor collections are 1-based, so item iCount is stored in slot iCount - 1 of
                ' both arrays.
                ReDim astrFound(iCount - 1)
                ReDim astrResOriginal(iCount - 1)
                cad44instance.sDebugPlace = "Get constraints"


                For iCount = 1 To oConstraints.Count
                    astrFound(iCount - 1) = cad44instance.GetConstraintIdentifier(oConstraints.Item(iCount), True)
                    ' A name containing @ aborts the whole check with no WriteItemCheck record:
                    ' the user sees a message, or an automatic check appends Constraint3; to
                    ' sGeometryErrors.
                    If oConstraints.Item(iCount).Name.IndexOf("@") > -1 Then
                        If pbUserCheck Then
                            cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Sign_In_Name", sItemText & ": " & oConstraints.Item(iCount).Name & vbNewLine & vbNewLine & _
                                "Name darf kein @ enthalten.", sItemText, oConstraints.Item(iCount).Name, "@"), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                        Else
                            sGeometryErrors = sGeometryErrors & "Constraint3;"
                        End If
                        Exit Sub
                    End If
                    ' Suppressed constraints keep an empty original name, so whatever later copies
                    ' astrResOriginal along with an additional item carries no name for them.
                    If oConstraints.Item(iCount).Suppressed Then
                        astrResOriginal(iCount - 1) = ""
                    Else
                        astrResOriginal(iCount - 1) = oConstraints.Item(iCount).Name
                    End If
                Next

EndConstraints:

                '------------------------------- Components --------------------------------------

            Case "Component"

                'Get component names
                sHeaderText = "Komponenten:"
                sItemText = "Komponente"

                Dim oComponents As ComponentOccurrences
                Dim oAsmDoc As AssemblyDocument
                Dim oPartDoc As PartDocument

                If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                    oAsmDoc = poDocument
                    oComponents = oAsmDoc.ComponentDefinition.Occurrences
                Else
                    oPartDoc = poDocument
                    oComponents = oPartDoc.ComponentDefinition.Occurrences
                End If

                ' Each occurrence name is tested for the ± sign before its identifier is stored;
                ' astrResOriginal is only sized here and keeps Nothing entries for components.
                iCount = oComponents.Count
                ReDim astrFound(iCount - 1)
                ReDim astrResOriginal(iCount - 1)
                For iCount = 1 To oComponents.Count

                    ' A ± in an occurrence name aborts the check in the same way as the @ rule for
                    ' constraints, using code Component5; for automatic checks.
                    If oComponents.Item(iCount).Name.IndexOf("±"c) > -1 Then
                        If pbUserCheck Then
                            cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Sign_In_Name", sItemText & ": " & oComponents.Item(iCount).Name & vbNewLine & vbNewLine & _
                                "Name darf kein ± enthalten.", sItemText, oComponents.Item(iCount).Name, "±"), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                        Else
                            sGeometryErrors = sGeometryErrors & "Component5;"
                        End If
                        Exit Sub
                    End If
                    astrFound(iCount - 1) = cad44instance.GetComponentIdentifier(oComponents.Item(iCount), True)

                Next

            Case "ConstElem"

                sHeaderText = "Konstruktionselemente:"
                sItemText = "Konstruktionselement"

                Dim oUCS As UserCoordinateSystems
                Dim oWPoints As WorkPoints
                Dim oAxes As WorkAxes
                Dim oPlanes As WorkPlanes
                Dim oFeatures As PartFeatures = Nothing
                Dim oWeldmentFeatures As Features = Nothing
                Dim oWelds As Welds = Nothing
                Dim oPartFeature As PartFeature
                Dim astrTempArray As String()

                Dim iCountFullItems As Integer
                Dim iCountWelds As Integer = 0


                ' Assemblies take features from the assembly definition and, for weldments, also
                ' the welds; CObj makes the Type and Welds accesses late-bound calls.
                If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                    Dim oAsmDoc As AssemblyDocument = poDocument
                    oUCS = oAsmDoc.ComponentDefinition.UserCoordinateSystems
                    oWPoints = oAsmDoc.ComponentDefinition.WorkPoints
                    oAxes = oAsmDoc.ComponentDefinition.WorkAxes
                    oPlanes = oAsmDoc.ComponentDefinition.WorkPlanes
                    oWeldmentFeatures = oAsmDoc.ComponentDefinition.Features
                    iCountFullItems = oWeldmentFeatures.Count
                    If CObj(poDocument).ComponentDefinition.Type = ObjectTypeEnum.kWeldmentComponentDefinitionObject Then
                        oWelds = CObj(oAsmDoc.ComponentDefinition).Welds
                        iCountWelds = oWelds.Count
                    End If
                Else
                    Dim oPartDoc As PartDocument = poDocument
                    oUCS = oPartDoc.ComponentDefinition.UserCoordinateSystems
                    oWPoints = oPartDoc.ComponentDefinition.WorkPoints
                    oAxes = oPartDoc.ComponentDefinition.WorkAxes
                    oPlanes = oPartDoc.ComponentDefinition.WorkPlanes
                    oFeatures = oPartDoc.ComponentDefinition.Features
                    iCountFullItems = oFeatures.Count
                End If

                'length of dimension for custom items
                'for parts: custom items: count()
                'for assemblies: custom items count().
                'dimension only
                'Extended 13.11.2012
                'Take over custom items UCS, userpoints,axis,plane as features as well
                Dim iUCSCount, iUserPointCount, iAxisCount, iPlaneCount As Integer
                ' Origin objects are left out: the first work point and the first three work axes
                ' and work planes. Example: 2 UCS, 3 points, 5 axes, 3 planes and 4 features give
                ' 2 + 2 + 2 + 0 + 4 = 10 slots.
                iUCSCount = oUCS.Count
                iUserPointCount = oWPoints.Count - 1
                iAxisCount = oAxes.Count - 3
                iPlaneCount = oPlanes.Count - 3
                Dim iPivot As Integer = 0
                ReDim astrTempArray(iUCSCount + iUserPointCount + iAxisCount + iPlaneCount + iCountFullItems + iCountWelds - 1)
                ReDim astrResOriginal(iUCSCount + iUserPointCount + iAxisCount + iPlaneCount + iCountFullItems + iCountWelds - 1)

                ' Slots are filled in blocks, and iPivot holds the start of the next block. In the
                ' example above, the UCS fill slots 0-1, points 2 and 3 go to 2-3, axes 4 and 5 go
                ' to 4-5, the planes add nothing, and features 1 to 4 go to 6-9.
                For iCount = 1 To iUCSCount
                    astrTempArray(iCount - 1) = cad44instance.GetUCSIdentifier(oUCS.Item(iCount), True)
                Next
                'added 13.11.2012
                iPivot = iUCSCount
                For iCount = 2 To oWPoints.Count
                    'origin and terminal are not counted
                    astrTempArray(iCount - 2 + iPivot) = cad44instance.GetWorkObjectIdentifier(oWPoints.Item(iCount), True)
                Next

                iPivot = iPivot + iUserPointCount
                For iCount = 4 To oAxes.Count
                    'The first three origin axis are not counted
                    astrTempArray(iCount - 4 + iPivot) = cad44instance.GetWorkObjectIdentifier(oAxes.Item(iCount), True)
                Next
                iPivot = iPivot + iAxisCount
                For iCount = 4 To oPlanes.Count
                    'The first three origin planes are not counted
                    astrTempArray(iCount - 4 + iPivot) = cad44instance.GetWorkObjectIdentifier(oPlanes.Item(iCount), True)
                Next


                iPivot = iPivot + iPlaneCount
                For iCount = 1 To iCountFullItems

                    If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                        oPartFeature = oWeldmentFeatures.Item(iCount)
                    Else
                        oPartFeature = oFeatures.Item(iCount)
                    End If
                    astrTempArray(iCount + iPivot - 1) = cad44instance.GetFeatureIdentifier(oPartFeature)

                Next
                iPivot = iPivot + iCountFullItems


                For iCount = 1 To iCountWelds
                    Dim oWeld As Weld
                    oWeld = oWelds.Item(iCount)
                    astrTempArray(iCount + iPivot - 1) = cad44instance.GetWeldIdentifier(oWeld)
                Next

                ' Empty identifiers are dropped: the non-empty ones are counted (icntFound ends at
                ' count - 1) and copied, in order, to the front of a freshly sized astrFound.
                Dim icntFound As Integer = -1


                For iCount = 0 To astrTempArray.GetUpperBound(0)
                    If Not cad44instance.isEmpty(astrTempArray(iCount)) Then
                        icntFound = icntFound + 1
                    End If
                Next
                ' With no non-empty identifier, both arrays still get one slot; it stays Nothing
                ' until the clean-up loop below turns it into an empty string.
                If icntFound = -1 Then
                    icntFound = 0
                End If
                ReDim astrFound(icntFound)
                ' astrResOriginal is only resized here, so for construction elements its entries
                ' stay Nothing.
                ReDim astrResOriginal(icntFound)

                icntFound = 0

                For iCount = 0 To astrTempArray.GetUpperBound(0)
                    If Not cad44instance.isEmpty(astrTempArray(iCount)) Then
                        astrFound(icntFound) = astrTempArray(iCount)
                        icntFound = icntFound + 1
                    End If
                Next

                cad44instance.DebugMsgBox("Counts " & iUCSCount & " - " & iAxisCount & " - " & iPlaneCount & " - " & iUserPointCount & " - " & astrFound.GetUpperBound(0), 3)

        End Select

        ' Later steps call Split, EndsWith and StartsWith on these entries, so slots never filled
        ' are set to empty strings first.
        For iCount = 0 To astrFound.GetUpperBound(0)
            If astrFound(iCount) Is Nothing Then
                astrFound(iCount) = ""
            End If
        Next

        cad44instance.sDebugPlace = "Write Data to general ini"
        ' Only with a debug level above 2 are the found identifiers written to the general ini.
        ' They go into a section named by the full file path, under keys "Constraint" plus a
        ' zero-padded counter that advances only for non-empty items.
        If cad44instance.iDebugLevel > 2 Then


            cad44instance.INI_EmptySection(sActualFile, cad44instance.sGeneralIniFile)


            Dim iDoneItems As Integer = 1

            For iCount = 0 To astrFound.GetUpperBound(0)
                cad44instance.DebugMsgBox(astrFound(iCount), 3)
                If Not cad44instance.isEmpty(astrFound(iCount)) Then
                    cad44instance.INI_WriteValue(sActualFile, "Constraint" & cad44instance.LeadingZeroes(iDoneItems), astrFound(iCount), cad44instance.sGeneralIniFile)
                    iDoneItems = iDoneItems + 1
                End If
            Next
        End If

        'keep original start arrays
        Dim astrExpectedActual(astrExpected.GetUpperBound(0)) As String 'for internal use
        ' Copies of the expected and found lists are taken before MatchData receives the working
        ' arrays; astrExpectedActual later decides which found entries count as doubles.
        Array.Copy(astrExpected, astrExpectedActual, astrExpected.GetUpperBound(0) + 1)
        Dim astrFoundActual(astrFound.GetUpperBound(0)) As String 'for internal use
        Array.Copy(astrFound, astrFoundActual, astrFound.GetUpperBound(0) + 1)
        ' astrResActual is assigned the same array object as astrExpectedActual, not a copy, so
        ' any change MatchData makes through it also shows in astrExpectedActual.
        Dim astrResActual As String() = astrExpectedActual 'for internal use


        cad44instance.sDebugPlace = "Find matching data"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        ' MatchData returns the number of matched items; sRecordedMatches collects match
        ' information that WarningMessageUncertainGeometry reports on the success path.
        iMatchCount = MatchData(psKind, astrExpected, astrFound, astrResActual, sRecordedMatches)


        'Special part of this handling: check which workelements ("uncertain not") are supposed to be ok and therefore 
        'raise this information to compensate the uncertain ("not") check.
        sMatchInfo = SpecialHandling(psKind, iMatchCount, astrExpected, astrFound, astrResActual, astrResOriginal, sRecordedMatches)




        '-------------------Find the previous version-------------------------

        cad44instance.sDebugPlace = "Find entries which might Not de done already"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        ' iCheckedItem keeps the character code of the version whose recorded list was found, and
        ' stays 0 while none is found.
        Dim iCheckedItem As Integer = 0
        Dim bNotLatest As Boolean
        Dim bIsLatest As Boolean = False
        Dim bDerivatedFileExists As Boolean = True
        Dim astrOptions() As String = {} 'holds the filenames from group of users
        Dim sTestFile As String
        Dim i As Integer

        ' The previous-version search runs only when fewer items matched than were expected;
        ' otherwise the current expected list is kept.
        If iMatchCount < iExpectedCount Then

            iPrevVersionMatchesCount = 0
            ' An empty end version means the file has no version letter, and no earlier version is
            ' searched.
            sEndVersion = cad44instance.EndVersion(sActualFile)

            If Not cad44instance.isEmpty(sEndVersion) Then

                ' Walks from the end letter down to a (character code 97) and stops at the first
                ' letter whose derived file exists. Example: end letter c with no c file but a b
                ' file stops at b, code 98.
                Dim intChar As Integer = Asc(sEndVersion)
                For intChar = intChar To 97 Step -1
                    If Not My.Computer.FileSystem.FileExists(cad44instance.DetermineDerivatedFile(sActualFile, Chr(intChar), "?", "")) Then
                    Else
                        Exit For
                    End If
                Next intChar
                ' A loop that runs to its end without Exit For leaves intChar at 96; it is reset
                ' to a, and bDerivatedFileExists records that no derived file was found.
                If intChar = 96 Then
                    intChar = 97
                    bDerivatedFileExists = False
                End If

                ' A letter passed in by the caller overrides the one found on disk.
                If Not cad44instance.isEmpty(psDerivateChar) Then
                    intChar = Asc(psDerivateChar)
                End If

                sDerivatedChar = Chr(intChar)

                ' The downward search only happens when the chosen letter is older than the end
                ' letter.
                bNotLatest = intChar < Asc(sEndVersion)

                If bNotLatest Then
                    'search from latest to first, look for a previous version in own group or in common group
                    For i = intChar To 97 Step -1


                        ' bIsLatest is True only while the letter just below the end letter is
                        ' tested.
                        bIsLatest = (i + 1) = Asc(sEndVersion)

                        ' For each letter, the derived file name relative to the workspace is
                        ' built, and the general ini section sHeaderText plus that name is read
                        ' into astrOptions. The first letter with recorded entries becomes the
                        ' previous version.
                        sTestFile = cad44instance.DetermineDerivatedFile(sActualFile.Replace(GetWorkSpacePath(), ""), Chr(i), "?", "_")
                        sDerivatedFile = sTestFile
                        'Bug 866
                        cad44instance.FillArray(sHeaderText & sTestFile, astrOptions, cad44instance.sGeneralIniFile, -1, True)
                        If astrOptions.Length > 0 Then
                            'found a good one
                            sDerivatedFile = cad44instance.DetermineDerivatedFile(sActualFile.Replace(GetWorkSpacePath(), ""), Chr(i), "?", "_")
                            sPreviousVersion = Chr(i)
                            iCheckedItem = i
                            ' The recorded entries are counted the same way as iExpectedCount
                            ' above: upper bound, plus one when the first entry is not empty.
                            iPrevVersionMatchesCount = astrOptions.GetUpperBound(0)
                            If cad44instance.isNotEmpty(astrOptions(0)) Then
                                iPrevVersionMatchesCount = iPrevVersionMatchesCount + 1
                            End If
                            Exit For

                        End If

                    Next i
                    ' Without any recorded list, astrOptions becomes a single empty entry so the
                    ' upper-bound copies below have something to copy, and the previous count is
                    ' 0.
                    If astrOptions.Length = 0 Then
                        ReDim astrOptions(0)
                        astrOptions(0) = ""

                        iPrevVersionMatchesCount = 0
                    End If
                End If

                ' The previous list is dropped when the current list already matched more items
                ' than the previous list holds, or when nothing was recorded while items were
                ' found. Example: 5 current matches against a previous list of 4 keep the current
                ' list.
                If iMatchCount > iPrevVersionMatchesCount Then bNotLatest = False
                If iPrevVersionMatchesCount = 0 And cad44instance.isNotEmpty(astrFound(0)) Then bNotLatest = False
                If bNotLatest Then

                    'redo array

                    Dim astrOptionsActual(astrOptions.GetUpperBound(0)) As String

                    ' The previous list is matched against a fresh copy of the found items taken
                    ' before the first MatchData run, so that run does not influence this one;
                    ' astrResPrevActual starts with empty entries.
                    Array.Copy(astrOptions, astrOptionsActual, astrOptions.GetUpperBound(0) + 1)

                    Dim astrFoundPrevActual(astrFoundActual.GetUpperBound(0)) As String 'for internal use
                    Array.Copy(astrFoundActual, astrFoundPrevActual, astrFoundActual.GetUpperBound(0) + 1)

                    Dim astrResPrevActual(astrOptionsActual.GetUpperBound(0)) As String
                    For i = 0 To astrResPrevActual.GetUpperBound(0)
                        astrResPrevActual(i) = ""
                    Next

                    Dim iMatchCountPrev As Integer

                    iMatchCountPrev = MatchData(psKind, astrOptionsActual, astrFoundPrevActual, astrResPrevActual, sRecordedMatches)

                    sMatchInfo = SpecialHandling(psKind, iMatchCountPrev, astrOptionsActual, astrFoundPrevActual, astrResPrevActual, astrResOriginal, sRecordedMatches)

                    '20.09.2010
                    If pbUserCheck And iMatchCountPrev = iPrevVersionMatchesCount And bDerivatedFileExists Then
                        ' When a user check matched every item of the previous list and a derived
                        ' file exists, the search moves upward from the next letter to the end
                        ' letter, looking for a newer recorded list to compare against instead.
                        intChar = intChar + 1
                        sDerivatedFile = sActualFile
                        sPreviousVersion = sEndVersion
                        Dim bFound As Boolean = False
                        For i = intChar To Asc(sEndVersion)
                            sTestFile = cad44instance.DetermineDerivatedFile(sActualFile.Replace(GetWorkSpacePath(), ""), Chr(i), "?", "_")
                            sDerivatedFile = sTestFile
                            'Bug 866
                            cad44instance.FillArray(sHeaderText & sTestFile, astrOptions, cad44instance.sGeneralIniFile, -1, True)
                            If astrOptions.GetUpperBound(0) > -1 Then
                                'found a good one
                                sDerivatedFile = cad44instance.DetermineDerivatedFile(sActualFile.Replace(GetWorkSpacePath(), ""), Chr(i), "?", "_")
                                sPreviousVersion = Chr(i)
                                iCheckedItem = i
                                bFound = True
                                Exit For
                            End If

                        Next i
                        ' A newer list found above replaces the expected arrays, the result array
                        ' and the found array, together with the match count and iExpectedCount,
                        ' so the reporting below works on that version.
                        If bFound Then
                            ReDim astrOptionsActual(astrOptions.GetUpperBound(0))

                            Array.Copy(astrOptions, astrOptionsActual, astrOptions.GetUpperBound(0) + 1)

                            ReDim astrFoundPrevActual(astrFoundActual.GetUpperBound(0)) 'for internal use
                            Array.Copy(astrFoundActual, astrFoundPrevActual, astrFoundActual.GetUpperBound(0) + 1)

                            ReDim astrResPrevActual(astrOptionsActual.GetUpperBound(0))
                            For i = 0 To astrResPrevActual.GetUpperBound(0)
                                astrResPrevActual(i) = ""
                            Next

                            iMatchCountPrev = MatchData(psKind, astrOptionsActual, astrFoundPrevActual, astrResPrevActual, sRecordedMatches)

                            sMatchInfo = SpecialHandling(psKind, iMatchCountPrev, astrOptionsActual, astrFoundPrevActual, astrResPrevActual, astrResOriginal, sRecordedMatches)


                            ReDim astrExpected(astrOptions.GetUpperBound(0))
                            Array.Copy(astrOptionsActual, astrExpected, astrOptionsActual.GetUpperBound(0) + 1)

                            ReDim astrExpectedActual(astrOptions.GetUpperBound(0))
                            Array.Copy(astrOptions, astrExpectedActual, astrOptions.GetUpperBound(0) + 1)

                            ReDim astrResActual(astrResPrevActual.GetUpperBound(0))
                            Array.Copy(astrResPrevActual, astrResActual, astrResPrevActual.GetUpperBound(0) + 1)

                            'there is no astrFound in the previous version as well: use current one
                            Array.Copy(astrFoundPrevActual, astrFound, astrFoundPrevActual.GetUpperBound(0) + 1)

                            iMatchCount = iMatchCountPrev
                            iExpectedCount = iPrevVersionMatchesCount
                        End If
                    ElseIf bIsLatest And iCheckedItem = 96 And iMatchCountPrev < iPrevVersionMatchesCount Then
                        'we are at the end of the running version
                        'So turning back to latest instance (with ? symbol)
                        sDerivatedFile = sActualFile
                        sPreviousVersion = sEndVersion
                    Else

                        'For the next  iteration
                        ReDim astrExpected(astrOptions.GetUpperBound(0))
                        ' In the remaining case, the previous version's list becomes the expected
                        ' list, and its match result, found array and counts are taken over for
                        ' the reporting below.
                        Array.Copy(astrOptionsActual, astrExpected, astrOptionsActual.GetUpperBound(0) + 1)

                        ReDim astrExpectedActual(astrOptions.GetUpperBound(0))
                        Array.Copy(astrOptions, astrExpectedActual, astrOptions.GetUpperBound(0) + 1)

                        ReDim astrResActual(astrResPrevActual.GetUpperBound(0))
                        Array.Copy(astrResPrevActual, astrResActual, astrResPrevActual.GetUpperBound(0) + 1)

                        Array.Copy(astrFoundPrevActual, astrFound, astrFoundPrevActual.GetUpperBound(0) + 1)

                        iMatchCount = iMatchCountPrev
                        iExpectedCount = iPrevVersionMatchesCount

                    End If
                End If


            End If


            'Bug 769: the match array has the information where the match has been spotted. Link this match to the index number

        End If


        cad44instance.sDebugPlace = "Find double entries"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        'find double entries
        'Items which remain in astrFound and are still in the expected list are reported as double items
        'and wont be taken into account in the next test.
        For iCount = 0 To astrFound.GetUpperBound(0)

            If Not cad44instance.isEmpty(astrFound(iCount)) Then


                ' Array.IndexOf compares whole strings exactly, so a found entry that differs from
                ' an original expected entry in any field, even only in letter case, is not
                ' treated as a double.
                i = Array.IndexOf(astrExpectedActual, astrFound(iCount))

                If Not i = -1 Then  'Find the double items
                    cad44instance.DebugMsgBox("Double Item " & astrFound(iCount), 3)
                    AddItemToStringArray(astrDouble, astrFound(iCount))
                    astrFound(iCount) = ""
                    iResDoubleItems = iResDoubleItems + 1 'used to check if astrDouble has to be tested or not

                End If
            End If

        Next iCount

        cad44instance.sDebugPlace = "Find additional items"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        'fill items which indicate too much: Too much constraints or components in comparison to Set
        'astrFound contains Too much entries after next loop
        'iResAdditionalItems contains count of too much items

        For iCount = 0 To astrFound.GetUpperBound(0)

            ' Leftover found entries other than empty strings and a single space are moved to the
            ' front of astrFound, with their astrResOriginal entry alongside. Example: entries "",
            ' X, "", Y become X and Y at indices 0 and 1, with count 2.
            If Not cad44instance.isEmpty(astrFound(iCount)) And Not cad44instance.areEqual(astrFound(iCount), " ") Then
                If iCount > iResAdditionalItems Then
                    astrFound(iResAdditionalItems) = astrFound(iCount)
                    'Get the information for "Not" if an item has a "Not" and is an item which should not be there
                    astrResOriginal(iResAdditionalItems) = astrResOriginal(iCount)
                    'We have taken over the information from additional item iCount to another position and do not need this 
                    'information any longer.
                    astrFound(iCount) = ""
                End If

                'Count the number of too many items, so items which will not be matched
                iResAdditionalItems = iResAdditionalItems + 1
            End If

        Next

        cad44instance.sDebugPlace = "Find missing items"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        'find missing items
        For iCount = 0 To astrExpected.GetUpperBound(0)
            'Missing items: items which are expected, but are
            'not found in cad models which were analysed

            If Not cad44instance.isEmpty(astrExpected(iCount)) Then
                cad44instance.DebugMsgBox("Missing Item: " & astrExpected(iCount) & "-", 3)
                ' Unmatched expected entries are packed to the front of astrExpected in the same
                ' way, and iResFaultItems counts them.
                If iCount > iResFaultItems Then
                    astrExpected(iResFaultItems) = astrExpected(iCount)

                    astrExpected(iCount) = ""
                End If


                iResFaultItems = iResFaultItems + 1

            End If
        Next

        cad44instance.sDebugPlace = "Find entries which which should be ignored"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        'Remove entries which may be ignored
        'by searching "suppressed" at the end of entries
        iVersionIndex = iResAdditionalItems - 1
        ' Working backwards, an additional item that isException accepts for this kind and that
        ' ends with suppressed; is replaced by the last active item, which shortens the list by
        ' one. Example: with three items where index 1 qualifies, index 2 moves to 1, slot 2 is
        ' blanked and the count drops to 2.
        For iCount = iVersionIndex To 0 Step -1
            If isException(astrFound(iCount), MapKindToException(psKind)) And astrFound(iCount).EndsWith("suppressed;") Then
                cad44instance.DebugMsgBox("Ignoring Item " & astrFound(iCount), 3)
                astrFound(iCount) = astrFound(iVersionIndex)
                astrResOriginal(iCount) = astrResOriginal(iVersionIndex)
                astrFound(iVersionIndex) = ""
                iResAdditionalItems = iResAdditionalItems - 1
                iVersionIndex = iVersionIndex - 1
            End If
        Next

        ' Missing entries accepted by isException are removed only when there are no additional
        ' items, using the same swap-with-last scheme; here the suppressed suffix is not required.
        If iResAdditionalItems = 0 And iResFaultItems > 0 Then
            iVersionResCount = iResFaultItems - 1
            For iCount = iVersionResCount To 0 Step -1
                If isException(astrExpected(iCount), MapKindToException(psKind)) Then
                    cad44instance.DebugMsgBox("Ignoring Item " & astrExpected(iCount), 3)
                    astrExpected(iCount) = astrExpected(iVersionResCount)
                    astrExpected(iVersionResCount) = ""
                    iVersionResCount = iVersionResCount - 1
                    iResFaultItems = iResFaultItems - 1
                End If
            Next
        End If

        cad44instance.sDebugPlace = "Determine result"


        cad44instance.DebugMsgBox(cad44instance.sDebugPlace & " - " & iResFaultItems & " - " & iResAdditionalItems & " - " & iResDoubleItems, 3)

        ' An automatic check fails only on missing or double items: it appends psKind plus 1 or 2
        ' to sGeometryErrors, records NotOK and stops. Additional items alone do not make it fail.
        If Not pbUserCheck Then
            If iResFaultItems > 0 Then
                sGeometryErrors = sGeometryErrors & psKind & "1;"
            End If
            If iResDoubleItems > 0 Then
                sGeometryErrors = sGeometryErrors & psKind & "2;"
            End If
            If iResFaultItems + iResDoubleItems <> 0 Then
                WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
                Exit Sub
            End If
        End If



        ' With nothing missing or double, the check is recorded OK even when additional items
        ' remain.
        If iResFaultItems + iResDoubleItems = 0 Then

            WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "OK", "")
            'hack. Baugruppe enthält nur BKS in baugruppe.
            If cad44instance.areEqual(psKind, "ConstElem") And cad44instance.areEqual(IO.Path.GetExtension(poDocument.FullFileName), ".ipt") Then
                ' Part documents never run the Constraint and Component checks because of the exit
                ' at the top, so a successful ConstElem check on an .ipt also records both of
                ' those kinds as OK.
                WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), "Component", "OK", "")
                WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), "Constraint", "OK", "")

            End If
            ' Automatic checks end here; everything below only informs the user.
            If Not pbUserCheck Then Exit Sub
            'Report additional items, if there are any

            If iResAdditionalItems > 0 Then
                Dim sPopup As String

                ' Additional items are listed for information only; they do not change the OK
                ' record.
                For iCount = 0 To iResAdditionalItems - 1
                    AddItemToStringArray(astrNotice, astrFound(iCount))
                Next
                sPopup = ItemsNotice(astrNotice, iResAdditionalItems, "Additional", psKind)
                sPopup = AddDesignParameterTested(sPopup)
                cad44instance.CAD44MessageBox(sPopup, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If

            Dim sEmptyMatchResults As String = ""


            WarningMessageUncertainGeometry(sRecordedMatches)
            WarningMessageMatchedWorkingElements(sMatchInfo)
            If bExpectedEmpty Then

                ' With an empty expected list, the message names the file relative to the
                ' workspace and says that no items of this kind are required.
                Dim sBaseName As String = sActualFile.Replace(GetWorkSpacePath(), "")


                Select Case psKind

                    Case "Constraint"
                        sEmptyMatchResults = cad44instance.GetText("No_Constraints_In_Assembly", "Für die Baugruppe " & sBaseName &
                            " sind keine Beziehungen erforderlich", sBaseName, "", "")
                    Case "Component"
                        sEmptyMatchResults = cad44instance.GetText("No_Components_In_Assembly", "Für diese Baugruppe " & sBaseName &
                            " sind keine Komponenten erforderlich", sBaseName, "", "")

                    Case "ConstElem"
                        sEmptyMatchResults = cad44instance.GetText("No_ConstElems_In_Part_Assembly", "Für das Bauteil oder die Baugruppe " &
                            sBaseName & " sind keine BKSe erforderlich", sBaseName, "", "")

                        'Check if a feature count was recorded earlier
                        Dim iReadLengthFormGeneralIni As Integer
                        ' For construction elements, a feature count stored earlier under
                        ' Konstruktionselemente for this file name (default -1 when absent) is
                        ' compared with the current feature count. When the document now has at
                        ' least that many features, the message instead says all tested elements
                        ' were right.
                        iReadLengthFormGeneralIni = cad44instance.INI_ReadValue("Konstruktionselemente", _
                            My.Computer.FileSystem.GetFileInfo(sActualFile).Name, -1, cad44instance.sGeneralIniFile)

                        If iReadLengthFormGeneralIni > -1 Then
                            If iReadLengthFormGeneralIni <= CObj(poDocument).ComponentDefinition.Features.Count Then
                                'A Feature has been placed earlier
                                sEmptyMatchResults = cad44instance.GetText("All_Tested_" & psKind & "s_Are_Right", _
                                "Alle bei " & sItemText & "-Test geprüften Konstruktioselemente waren korrekt", "", "", "")
                            End If
                        End If

                End Select
            Else

                ' Otherwise the success text is used, prefixed with the text PreviousVersionText
                ' builds from the previous letter, the end letter and the derived file name when
                ' the file has version letters.
                sEmptyMatchResults = cad44instance.GetText("All_" & psKind & "s_Are_Right", sItemText & "-Test erfolgreich", "", "", "")
                If Not cad44instance.isEmpty(sEndVersion) Then
                    sDerivatedFile = cad44instance.DetermineDerivatedFile(GetCheckFileName(sActualFile), sDerivatedChar, "?", "_")
                    sEmptyMatchResults = PreviousVersionText(sPreviousVersion, sEndVersion, sDerivatedFile, GetCheckFileName(sActualFile), iResFaultItems) & sEmptyMatchResults
                End If
            End If


            cad44instance.CAD44MessageBox(sEmptyMatchResults, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")

            Exit Sub

        End If



        ' Counters for the failure report: iVersionIndex tracks additional items and
        ' iVersionResCount missing items that are still unpaired, while iResCount counts the pairs
        ' found below.
        iVersionIndex = iResAdditionalItems
        iVersionResCount = iResFaultItems
        iResCount = 0

        'items not changed are deleted from astrRes
        'therorically items not changed can apear double.
        'This is not treated aequat. Tableau is mapped by first occouring items.
        '
        For iCount = 0 To iResFaultItems - 1
            ' astrRes and astrFault both start as copies of the missing items. Pairing below
            ' blanks astrRes entries for paired items and astrFault entries for unpaired ones, so
            ' astrFault ends up listing changed items and astrRes purely missing ones.
            AddItemToStringArray(astrRes, astrExpected(iCount))
        Next

        For iCount = 0 To iResFaultItems - 1
            AddItemToStringArray(astrFault, astrExpected(iCount))
        Next

        For iCount = 0 To iResAdditionalItems - 1
            AddItemToStringArray(astrNotice, astrFound(iCount))
        Next

        'iResCount corresponding items in astrRes are deleted.
        Dim iResIndex As Integer
        ' The pairing key is the first three semicolon fields for constraints and the first field
        ' otherwise; an additional item starting with that key counts as the changed form of the
        ' missing one. Example: missing N;A;B;x; and additional N;A;B;y; share the key N;A;B; and
        ' form a pair. Each missing item takes the first additional item that still starts with
        ' its key.
        For iResIndex = 0 To astrFault.GetUpperBound(0)
            Dim astrResOrgItem() As String
            astrResOrgItem = astrFault(iResIndex).Split(";"c)
            Dim strTest As String
            If cad44instance.areEqual(psKind, "Constraint") Then
                strTest = astrResOrgItem(0) & ";"
                strTest = strTest & astrResOrgItem(1) & ";"
                strTest = strTest & astrResOrgItem(2) & ";"
            Else
                strTest = astrResOrgItem(0) & ";"
            End If

            For iCount = 0 To astrNotice.GetUpperBound(0)
                'test if counters return corresponding match
                If astrNotice(iCount).StartsWith(strTest) Then
                    astrNotice(iCount) = ""
                    astrRes(iResIndex) = ""
                    iVersionResCount = iVersionResCount - 1
                    iVersionIndex = iVersionIndex - 1
                    iResCount = iResCount + 1
                    Exit For
                Else
                    If iCount = astrNotice.GetUpperBound(0) Then
                        'Reset the item as the original item was not found
                        'Therefore the transcribed item seems to be wrong
                        'e.g. name of object differs
                        astrFault(iResIndex) = ""
                    End If
                End If
            Next iCount
        Next iResIndex

        Dim sPopup2 As String
        sPopup2 = ""
        ' The report lists doubles, then changed items (only when pairs exist), then unpaired
        ' missing and unpaired additional items; ItemsNotice receives the full counts and the
        ' arrays with blanked entries.
        If iResDoubleItems <> 0 Then sPopup2 = sPopup2 & ItemsNotice(astrDouble, iResDoubleItems, "Double", psKind) & vbNewLine

        If iResCount <> 0 Then sPopup2 = sPopup2 & ItemsNotice(astrFault, iResFaultItems, "Fault", psKind) & vbNewLine

        If iVersionResCount <> 0 Then sPopup2 = sPopup2 & ItemsNotice(astrRes, iResFaultItems, "Missing", psKind) & vbNewLine
        If iVersionIndex <> 0 Then sPopup2 = sPopup2 & ItemsNotice(astrNotice, iResAdditionalItems, "Additional", psKind) & vbNewLine

        ' The version text is put in front only when both an end letter and a previous version
        ' letter are known.
        If cad44instance.isNotEmpty(sEndVersion) And cad44instance.isNotEmpty(sPreviousVersion) Then
            sDerivatedFile = cad44instance.DetermineDerivatedFile(sActualFile.Replace(GetWorkSpacePath(), ""), sDerivatedChar, "?", "_")
            sPopup2 = PreviousVersionText(sPreviousVersion, sEndVersion, sDerivatedFile, GetCheckFileName(sActualFile), iResFaultItems) & sPopup2
        End If
        sPopup2 = AddDesignParameterTested(sPopup2)

        Dim iAction As Integer = -1



        ' When display of matched data is enabled, constraint matches held in astrResActual are
        ' shown first, provided any entry is non-empty.
        If cad44instance.bMatchedDataShown And (cad44instance.areEqual(psKind, "Constraint")) Then
            Dim sMatches As String = Join(astrResActual, "")
            If cad44instance.isNotEmpty(sMatches) Then
                Dim sMatchesInfo As String = ItemsNotice(astrResActual, iMatchCount, "Matched", psKind) & vbNewLine
                sMatchesInfo = AddDesignParameterTested(sMatchesInfo)
                cad44instance.CAD44MessageBox(sMatchesInfo, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
        End If

        ' Only when items are both missing and additional does the box offer the matching
        ' proposals with a cancel choice; its return value goes to iAction, which otherwise stays
        ' -1.
        If iResFaultItems > 0 And iResAdditionalItems > 0 Then
            Dim sMatchingHint As String = cad44instance.GetText("Matching_Hint", "Es folgen Vorschläge für ein Matching", "", "", "")
            Dim sCancel As String = cad44instance.GetText("Cancel", "Abbrechen", "", "", "")


            iAction = cad44instance.CAD44MessageBox(sPopup2, 0, 0, "center", "center", 0, 0, "block", 1, sMatchingHint, sCancel, "", 1, "")
        Else
            ' The note that all other items are fine is left out when matched data are shown.
            If Not cad44instance.bMatchedDataShown Then
                sPopup2 = sPopup2 & vbNewLine & cad44instance.GetText("All_Others_Right", "Alle anderen sind in Ordnung", "", "", "")
            End If
            cad44instance.CAD44MessageBox(sPopup2, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If

        ' Missing or double items remain here, so the check is recorded NotOK whatever the user picks below.
        WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
        'Exit sub if nothing else to be done
        If iAction = 2 Or iResAdditionalItems * iResFaultItems = 0 Then


            ' Both counts are non-negative, so the product is zero whenever either is zero;
            ' without both missing and additional items there is nothing to propose, and iAction 2
            ' also ends here.
            WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
            Exit Sub
        End If

        cad44instance.sDebugPlace = "Generate Matching Array"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

        Dim iRefIndex As Integer ' REF sign
        Dim iRankIndex As Integer 'sort index to rank the scoring results
        Dim iIndex As Integer
        Dim iScore As Integer


        'Array to match found and targeted arrays
        'Array is initialised with index to itself

        Dim aiMatchArray() As Integer
        Dim aiMatchArrayIndex() As Integer
        ' aiMatchArray holds one score per expected slot, and aiMatchArrayIndex holds the slot
        ' numbers that Array.Sort reorders together with the scores.
        ReDim aiMatchArray(astrExpected.GetUpperBound(0))
        ReDim aiMatchArrayIndex(aiMatchArray.GetUpperBound(0))


        ' Each additional item is scored against every missing item and handed to the dialog for
        ' its kind, with the candidates sorted by score.
        For iCount = 0 To iResAdditionalItems - 1
            Dim astrFoundItem() As String

            astrFoundItem = astrFound(iCount).Split(";"c)

            'Redfine the index so that astrMatchArrayIndex is initialised to count = itself
            For iRefIndex = 0 To aiMatchArrayIndex.GetUpperBound(0)
                ' The sort in the previous round reordered the indexes, so they are reset to 0, 1,
                ' 2 and so on before every item.
                aiMatchArrayIndex(iRefIndex) = iRefIndex
            Next

            For iRefIndex = 0 To iResFaultItems - 1
                cad44instance.sDebugPlace = "Determine Scores"
                cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

                ' A score starts at ciScoringBase and grows by ciScoringIncrement for each
                ' differing field, so lower scores mean closer candidates. Example: target A;B;C;
                ' splits into four fields and found A;X; into three; fields 1 and 2 differ (C
                ' against an empty field), and the extra empty target field adds nothing, giving
                ' base plus two increments.
                iScore = ciScoringBase
                aiMatchArray(iRefIndex) = iScore

                Dim astrTargetItem() As String

                astrTargetItem = astrExpected(iRefIndex).Split(";"c)

                Dim iMinSplitIndex As Integer = Math.Min(astrTargetItem.GetUpperBound(0), astrFoundItem.GetUpperBound(0))
                For iIndex = 0 To iMinSplitIndex

                    If Not cad44instance.areEqual(astrTargetItem(iIndex), astrFoundItem(iIndex)) Then


                        iScore = iScore + ciScoringIncrement
                    End If
                Next
                ' Fields that exist in only one of the two strings add one increment each when
                ' they are not empty.
                If astrFoundItem.GetUpperBound(0) < astrTargetItem.GetUpperBound(0) Then
                    For iIndex = iMinSplitIndex + 1 To astrTargetItem.GetUpperBound(0)
                        If Not cad44instance.isEmpty(astrTargetItem(iIndex)) Then iScore = iScore + ciScoringIncrement
                    Next
                ElseIf astrFoundItem.GetUpperBound(0) > astrTargetItem.GetUpperBound(0) Then
                    For iIndex = iMinSplitIndex + 1 To astrFoundItem.GetUpperBound(0)
                        If Not cad44instance.isEmpty(astrFoundItem(iIndex)) Then iScore = iScore + ciScoringIncrement
                    Next
                End If

                If cad44instance.areEqual(psKind, "Constraint") Then
                    ' For Constraints A-1,B-1,C-1,D-1, A-1 might match with E-1,C-1,A-1,F-1
                    ' because only one of A-1,B-1 or B-1 should match with both item E-1 and A-1 of the second list
                    cad44instance.sDebugPlace = "Handling of constraint's second and first argument"
                    cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

                    ' For constraints, the third and second fields and then the name are scored
                    ' again through LevenshteinThresholdScoring, the name with weight
                    ' ciScoringNameOfConstraint; both strings are indexed up to field 2 here, so
                    ' they need at least three fields.
                    iScore = LevenshteinThresholdScoring(astrTargetItem(2), astrFoundItem(2), iScore, ciScoringOneItemEqual, ciScoringIncrement)
                    iScore = LevenshteinThresholdScoring(astrTargetItem(1), astrFoundItem(1), iScore, ciScoringOneItemEqual, ciScoringIncrement)

                    'Just the name is different for constraints, but if name is equal, do not care!
                    cad44instance.sDebugPlace = "Handling of constraint name"
                    cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

                    iScore = LevenshteinThresholdScoring(astrTargetItem(0), astrFoundItem(0), iScore, ciScoringNameOfConstraint, ciScoringIncrement)
                Else

                    ' Other kinds score only the first field again, with weight
                    ' ciScoringOnlyItemEqual.
                    iScore = LevenshteinThresholdScoring(astrTargetItem(0), astrFoundItem(0), iScore, ciScoringOnlyItemEqual, ciScoringIncrement)
                End If

                aiMatchArray(iRefIndex) = iScore


            Next iRefIndex
            ' Slots beyond the missing items get ciScoringMax, so the sort places them after all
            ' real candidates.
            For iIndex = iResFaultItems To aiMatchArrayIndex.GetUpperBound(0)
                aiMatchArray(iIndex) = ciScoringMax
            Next iIndex

            'Sort array regarding increasing scoring
            Array.Sort(aiMatchArray, aiMatchArrayIndex)

            ' After Array.Sort orders the scores ascending and moves the slot numbers with them,
            ' each score is replaced by its quotient by ciScoringIncrement, taken modulo
            ' ciScoringIncrement; this is the rank value the matching dialogs receive.
            For iRankIndex = 0 To aiMatchArray.GetUpperBound(0)
                iScore = aiMatchArray(iRankIndex) \ ciScoringIncrement
                aiMatchArray(iRankIndex) = iScore Mod ciScoringIncrement
            Next


            cad44instance.sDebugPlace = "Call Mathching Dialog"
            cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)

            Select Case psKind
                Case "Constraint"
                    ' The last argument tells the dialog whether this is the last additional item;
                    ' for components and construction elements it is also False while
                    ' bCheckAllRunning is set. The constraint dialog also gets the item's original
                    ' name from astrResOriginal.
                    MatchConstraints(astrFound(iCount), iResFaultItems, astrExpected, aiMatchArray, aiMatchArrayIndex, astrResOriginal(iCount), iCount = iResAdditionalItems - 1)
                Case "Component"
                    MatchComponents(astrFound(iCount), iResFaultItems, astrExpected, aiMatchArray, aiMatchArrayIndex, iCount = iResAdditionalItems - 1 And Not bCheckAllRunning)
                Case "ConstElem"
                    MatchConstElem(astrFound(iCount), iResFaultItems, astrExpected, aiMatchArray, aiMatchArrayIndex, iCount = iResAdditionalItems - 1 And Not bCheckAllRunning)
            End Select



            ' When bContinue is False after a dialog, NotOK is written again and the remaining
            ' additional items are not offered.
            If Not bContinue Then
                WriteItemCheck(pbUserCheck, GetCheckFileName(sActualFile), GetProjectName(), psKind, "NotOK", "")
                Exit For

            End If
        Next

    End Sub




#End Region

End Class
End Namespace
