' Runs model-quality checks on Inventor documents and draws bounding boxes as 3D sketches, all as
' members of the add-in server class. The check functions (component sketches, document sketches,
' derived parts) share one pattern: they return True at once for an unsuitable document type or
' check kind, build a localized message, append a short code to the shared sGeometryErrors string,
' and AND their result with ignoreCheck. They show a message box only when pbUserCheck is set. The
' bounding-box helpers turn two corner points into a twelve-edge 3D sketch, and ConvertAll opens
' every workspace file in a fixed order.
Imports System.IO
Imports Inventor

Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

#Region "Declarations"
    ''' <summary>
    ''' Name prefix for the bounding-box sketches; DrawBox appends the running iBoundingBoxSketches
    ''' counter to it, so successive boxes get distinct names.
    ''' </summary>
    Private Const csBoundindBoxSketchesStart As String = "ALTEREL-BBSketch "
#End Region

    ''' <summary>
    ''' Returns False only if a detected problem is not waved through by ignoreCheck. Each distinct
    ''' referenced file is examined once, however many occurrences use it. Missing references are
    ''' always passed to ignoreCheck as forced, while the sketch findings use the configurable force
    ''' flags.
    ''' </summary>
    Public Function ComponentSketchesOK(ByVal psKind As String, ByVal poDocument As AssemblyDocument, Optional pbUserCheck As Boolean = True) As Boolean
        Dim lCountOcc As Long
        Dim i As Long
        Dim sFile As String
        Dim oOcc As ComponentOccurrence
        Dim sErrorCompleteMessage As String
        Dim sErrorMesageDetermined As String
        Dim sErrorMesageConsumed As String
        Dim bSketchOK As Boolean
        Dim sFileCheckName As String
        Dim sErrorMessageUnusedObjects As String
        Dim asCheckedFiles() As String
        Dim lCountCheckedFiles As Integer
        Dim sFileName As String
        Dim j As Integer
        Dim sKey As String

        ' Only assemblies with the "Component" check kind are examined; every other call passes.
        If poDocument.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then Return True
        If cad44instance.areEqual(psKind, "Component") = False Then Return (True)
        '***Es ist eine Zusammenbauzeichnung
        sKey = GetWorkSpacePath()
        ' Workspace-relative name of the assembly, used as the key for ignoreCheck.
        sFileCheckName = poDocument.FullFileName.Replace(sKey, "")
        ''***Lesen und überprüfen aller Teile
        sFile = ""
        sErrorMesageDetermined = ""
        sErrorMesageConsumed = ""
        sErrorCompleteMessage = ""
        sErrorMessageUnusedObjects = ""
        lCountOcc = poDocument.ComponentDefinition.Occurrences.Count

        lCountCheckedFiles = 0
        ' One slot per occurrence is the most distinct files the loop can record, so the index
        ' below cannot overrun. With zero occurrences the array is empty and the loop does not
        ' run.
        ReDim asCheckedFiles(lCountOcc - 1)
        For j = 0 To asCheckedFiles.GetUpperBound(0)
            asCheckedFiles(j) = ""
        Next j
        bSketchOK = True
        sFileName = ""

        '***Prüfen aller Komponenten
        For i = 1 To lCountOcc
            ' Occurrences are 1-based in the Inventor API.
            oOcc = poDocument.ComponentDefinition.Occurrences.Item(i)
            ''***Prüfen ob Bauteil unterdrückt ist
            If oOcc.Suppressed = False Then
                Try
                    If oOcc.ReferencedDocumentDescriptor IsNot Nothing Then
                        ' If the descriptor cannot be read, sFile keeps whatever value it had
                        ' before this occurrence.
                        sFile = oOcc.ReferencedDocumentDescriptor.FullDocumentName
                    End If
                Catch
                    ''do nothing
                End Try

                ''***Wenn Datei nicht in Liste ist
                If Array.IndexOf(asCheckedFiles, sFile) < 0 Then
                    ' Recording the path before checking means later occurrences of the same file
                    ' are skipped. For example, three placements of one bolt file produce a single
                    ' report entry.
                    asCheckedFiles(lCountCheckedFiles) = sFile
                    lCountCheckedFiles = lCountCheckedFiles + 1

                    '***Wenn Referenzdatei fehlt
                    If oOcc.ReferencedDocumentDescriptor.ReferenceMissing Then
                        ' Missing files are listed by occurrence name plus path and get no sketch
                        ' checks, because their definition cannot be opened.
                        sErrorMessageUnusedObjects += oOcc.Name & " - " & sFile & vbNewLine
                    ElseIf isFileToCheck(oOcc.ReferencedDocumentDescriptor.ReferencedDocument) Then
                        ' Basic file name without the workspace path; isException uses it to look
                        ' up per-file exemptions for the "S1" and "S2" checks.
                        sFileName = cad44instance.GetBasicFileName(oOcc.Definition.Document.FullFileName.Replace(GetWorkSpacePath(), ""), True)
                        '***Abfrage der unterbestimmten Skizzen
                        If AllSketchesDetermined(oOcc.Definition.Sketches) = False And
                           cad44instance.bCheckDeterminedSketches = True And
                           isException(sFileName, "S1") = False Then
                            ' The report shows workspace-relative paths.
                            sFile = sFile.Replace(sKey, "")
                            sErrorMesageDetermined += sFile & vbNewLine
                            sErrorMesageDetermined += ListNotFullyDeterminedSketches(oOcc.Definition.Sketches) & vbNewLine
                        End If

                        '***Abfrage der nicht verwendeten Skizzen (Hidden Sketches)
                        If AllSketchesConsumed(oOcc.Definition.Sketches) = False And
                          cad44instance.bCheckConsumedSketches = True And
                          isException(sFileName, "S2") = False Then
                            sFile = sFile.Replace(sKey, "")
                            sErrorMesageConsumed += sFile & vbNewLine
                            sErrorMesageConsumed += ListSketchesNotConsumed(oOcc.Definition.Sketches) & vbNewLine

                        End If
                    End If
                End If
            End If
            ''***Bauteil resetten
            oOcc = Nothing
        Next
        ' The three message blocks are joined in a fixed order: missing references, then
        ' under-constrained, then unconsumed. Each block appends its own code to sGeometryErrors.
        If cad44instance.isEmpty(sErrorMessageUnusedObjects) = False Then
            sErrorCompleteMessage = cad44instance.GetText("Components_Refernce_Missing", "Komponentendatei fehlt: " & vbNewLine & vbNewLine & sErrorMessageUnusedObjects, sErrorMessageUnusedObjects, "", "")
            sErrorCompleteMessage += vbNewLine & vbNewLine
            sGeometryErrors += "CRM;"
            ' True is passed as the force flag, so a missing reference cannot be switched off by
            ' configuration the way the sketch checks can.
            bSketchOK = bSketchOK And ignoreCheck(True, sFileCheckName, "998")
        End If
        If cad44instance.isEmpty(sErrorMesageDetermined) = False Then
            sErrorCompleteMessage += cad44instance.GetText("Components_With_UnderConstrained_Sketches", "Folgende Komponenten beinhalten unterbestimmte Skizzen: " & vbNewLine & vbNewLine & sErrorMesageDetermined, sErrorMesageDetermined, "", "")
            sErrorCompleteMessage += vbNewLine & vbNewLine
            sGeometryErrors += "S3;"
            bSketchOK = bSketchOK And ignoreCheck(cad44instance.bForceDeterminedSketches, sFileCheckName, "010")
        End If
        If cad44instance.isEmpty(sErrorMesageConsumed) = False Then
            sErrorCompleteMessage += cad44instance.GetText("Components_With_Unconsumed_Sketches", "Folgende Komponenten beinhalten nicht verwendete Skizzen: " & vbNewLine & vbNewLine & sErrorMesageConsumed, sErrorMesageConsumed, "", "")
            sErrorCompleteMessage += vbNewLine & vbNewLine
            sGeometryErrors += "S4;"
            bSketchOK = bSketchOK And ignoreCheck(cad44instance.bForceConsumedSketches, sFileCheckName, "010")
        End If
        ' Checks still run and update sGeometryErrors when pbUserCheck is False; only the dialog
        ' is suppressed.
        If cad44instance.isEmpty(sErrorCompleteMessage) = False And pbUserCheck = True Then
            cad44instance.CAD44MessageBox(sErrorCompleteMessage, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If
        Return bSketchOK
    End Function
    ''' <summary>
    ''' Runs the same under-constrained and unconsumed sketch checks on the document's own sketches.
    ''' It accepts parts and assemblies for the "ConstElem" check kind, reports with codes S1/S2,
    ''' and passes "009" to ignoreCheck.
    ''' </summary>
    Public Function DocumentSketchesOK(ByVal psKind As String, ByVal poDocument As _Document, Optional pbUserCheck As Boolean = True) As Boolean
        Dim oSketches As PlanarSketches
        Dim sFile As String
        Dim sErrorMessage As String
        Dim bSketchOK As Boolean
        Dim sFileCheckName As String
        Dim oDoc As Object

        If poDocument.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject And _
        poDocument.DocumentType <> DocumentTypeEnum.kPartDocumentObject Then Return True
        If cad44instance.areEqual(psKind, "ConstElem") = False Then Return (True)

        '===============Start With Checks===========================================================================
        '***Skizzen 
        If poDocument.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
            ' Both branches cast to the concrete document type, because the Sketches collection is
            ' reached through the type-specific ComponentDefinition.
            Dim oAsDoc As AssemblyDocument = poDocument
            oDoc = oAsDoc      ' variable needed in case of Part File. Is crashing otherwise
            oSketches = oAsDoc.ComponentDefinition.Sketches
        Else
            Dim oPartDoc As PartDocument = poDocument
            oDoc = oPartDoc
            oSketches = oPartDoc.ComponentDefinition.Sketches
        End If
        sErrorMessage = ""
        bSketchOK = True
        ' The workspace-relative path serves as the ignoreCheck key; its basic name (below) is
        ' used for exception lookup.
        sFile = poDocument.FullFileName.Replace(GetWorkSpacePath(), "")
        If isFileToCheck(poDocument) = True Then
            sFileCheckName = cad44instance.GetBasicFileName(sFile, True)
            If cad44instance.bCheckDeterminedSketches = True And isException(sFileCheckName, "S1") = False Then
                '**********2.4.7 Unbestimmte Skizzen**************************************************************
                If AllSketchesDetermined(oSketches) = False Then
                    ' The first finding assigns sErrorMessage and the second appends to it, so
                    ' both appear in one dialog.
                    sErrorMessage = cad44instance.GetText("Underconstrained_Sketches_Exist", "Es sind noch unterbestimmte Skizzen vorhanden." & vbNewLine & vbNewLine, "", "", "")
                    sErrorMessage += ListNotFullyDeterminedSketches(oSketches)
                    sGeometryErrors += "S1;"
                    bSketchOK = bSketchOK And ignoreCheck(cad44instance.bForceDeterminedSketches, sFile, "009")
                End If
            End If
            If cad44instance.bCheckConsumedSketches = True And isException(sFileCheckName, "S2") = False Then
                '**********2.4.9 unverwendete Skizzen*************************************************************
                If AllSketchesConsumed(oSketches) = False Then
                    sErrorMessage += cad44instance.GetText("Unconsumed_Sketches_Exist", "Es sind noch nicht verwendeten Skizzen vorhanden." & vbNewLine & vbNewLine, "", "", "")
                    sErrorMessage += ListSketchesNotConsumed(oSketches) & vbNewLine
                    sGeometryErrors += "S2;"
                    bSketchOK = bSketchOK And ignoreCheck(cad44instance.bForceConsumedSketches, sFile, "009")
                End If
            End If
        End If
        ' The message box appears only when something was found and the caller asked for user
        ' interaction.
        If cad44instance.isEmpty(sErrorMessage) = False And pbUserCheck = True Then cad44instance.CAD44MessageBox(sErrorMessage, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        Return bSketchOK
    End Function

    ''' <summary>
    ''' Fails a part that contains derived components, unless ignoreCheck accepts it. Assemblies and
    ''' other kinds pass.
    ''' </summary>
    Public Function NoDerivedParts(ByVal psKind As String, ByVal poDocument As _Document, Optional pbUserCheck As Boolean = True) As Boolean
        ' In Bezug auf Ableitungsteile werden Einzelteile anders behandelt.
        ' logischeweise dürfen die keine Ableitungsteile enthalten. Unstimmige Ableitungsteile werden
        ' als Nebeneffekt bereits in der Geometriekontrolle erkannt.
        Dim poPartComp As PartComponentDefinition
        Dim sFile As String
        Dim i As Long
        Dim sErrorMessage As String
        Dim bResult As Boolean
        Dim poDoc As PartDocument
        Dim sFileCheckName As String

        If poDocument.DocumentType <> DocumentTypeEnum.kPartDocumentObject Then Return True

        ' The cast is safe here because the type check above already returned for non-part
        ' documents.
        poDoc = poDocument
        If cad44instance.areEqual(psKind, "ConstElem") = False Then Return (True)

        '***Derivateteile

        poPartComp = poDoc.ComponentDefinition
        sErrorMessage = ""
        bResult = True
        sFile = poDoc.FullFileName.Replace(GetWorkSpacePath(), "")
        If isFileToCheck(poDocument) = True Then
            sFileCheckName = cad44instance.GetBasicFileName(sFile, True)
            If cad44instance.bCheckDerivedParts = True And isException(sFileCheckName, "DP") = False Then
                '**********2.5 Derivate**************************************************************************
                If poPartComp.ReferenceComponents.DerivedPartComponents.Count <> 0 Then
                    sErrorMessage = cad44instance.GetText("Derived_Parts_Exist", "Im Bauteil sind abgeleitete Komponenten vorhanden." & vbNewLine & vbNewLine, "", "", "")
                    For i = 1 To poPartComp.ReferenceComponents.DerivedPartComponents.Count
                        sErrorMessage += poPartComp.ReferenceComponents.DerivedPartComponents(i).Name & vbNewLine
                    Next
                    sGeometryErrors += "DP;"
                    ' "025" and the bForceDerivedParts flag decide through ignoreCheck whether the
                    ' finding blocks the result.
                    bResult = bResult And ignoreCheck(cad44instance.bForceDerivedParts, sFile, "025")
                End If
            End If
        End If
        If cad44instance.isEmpty(sErrorMessage) = False And pbUserCheck = True Then cad44instance.CAD44MessageBox(sErrorMessage, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        Return bResult
    End Function
    ''' <summary>
    ''' A name counts as user-defined when it has no exact, case-sensitive match in
    ''' asSystemConstraints.
    ''' </summary>
    Public Function isUserConstraintName(ByVal psName As String) As Boolean
        Return (Array.IndexOf(asSystemConstraints, psName) = -1)
    End Function
    Public Sub WarningMessageUncertainGeometry(ByVal psConstraintsWithUncertainGeometry As String)
        If cad44instance.isEmpty(psConstraintsWithUncertainGeometry) = True Then Exit Sub
        psConstraintsWithUncertainGeometry = cad44instance.GetText("Referenced_Geometric_Objects_Might_Be_Wrong", "Bei diesen Beziehungen könnten die referenzierten geometrischen Objekt falsch sein, müssen es aber nicht:", "", "", "") & vbNewLine & vbNewLine & psConstraintsWithUncertainGeometry
        ' Markers become visible asterisks in the dialog instead of being removed.
        psConstraintsWithUncertainGeometry = ReplaceUncertainGeometryMarker(psConstraintsWithUncertainGeometry, "*")
        psConstraintsWithUncertainGeometry += vbNewLine & vbNewLine
        cad44instance.CAD44MessageBox(psConstraintsWithUncertainGeometry, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
    End Sub
    ''' <summary>
    ''' Shows the list of work elements that were matched despite differing numbering; empty input
    ''' shows nothing.
    ''' </summary>
    Public Sub WarningMessageMatchedWorkingElements(ByVal psWorkingElementsMatching As String)
        If cad44instance.isEmpty(psWorkingElementsMatching) = True Then Exit Sub
        psWorkingElementsMatching = cad44instance.GetText("Matched_WorkElements_Might_Be_Wrong", "Generierte Arbeitselemente wurden trotz unterschiedlicher Nummerierung zugeordnet. Dieses kann zu Problemen führen:", "", "", "") & vbNewLine & vbNewLine & psWorkingElementsMatching
        psWorkingElementsMatching += vbNewLine & vbNewLine
        cad44instance.CAD44MessageBox(psWorkingElementsMatching, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
    End Sub
    Public Function ReplaceUncertainGeometryMarker(ByVal psConstraint As String, Optional ByVal psReplaceString As String = "") As String
        ReplaceUncertainGeometryMarker = psConstraint
        ReplaceUncertainGeometryMarker = ReplaceUncertainGeometryMarker.Replace("@1", psReplaceString)
        ReplaceUncertainGeometryMarker = ReplaceUncertainGeometryMarker.Replace("@2", psReplaceString)
        ReplaceUncertainGeometryMarker = ReplaceUncertainGeometryMarker.Replace("@3", psReplaceString)
    End Function

#Region "Constraint Help"
    Private Function GetProjectName() As String
        ' Name of the active Inventor design project.
        GetProjectName = m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name
    End Function
    Private Function GetCheckFileName(ByVal psFileName As String) As String
        ' Strips the workspace path prefix, giving the workspace-relative form used as a check key
        ' elsewhere.
        Return (psFileName.Replace(GetWorkSpacePath(), ""))
    End Function
    ''' <summary>
    ''' Builds the help text from ten localized fragments, ConstraintHelp0 to ConstraintHelp9, in
    ''' order. Any missing key contributes its default single space.
    ''' </summary>
    Public Function SetConstraintHelpText() As String
        Dim sConstraintHelp As String
        sConstraintHelp = ""
        sConstraintHelp += cad44instance.GetText("ConstraintHelp0", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp1", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp2", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp3", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp4", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp5", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp6", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp7", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp8", " ", "", "", "")
        sConstraintHelp += cad44instance.GetText("ConstraintHelp9", " ", "", "", "")
        Return sConstraintHelp
    End Function

#End Region

#Region "Determined Sketches"
    ''' <summary>
    ''' Loads the expected-data list for an INI section into pasCompareData, then expands an
    ''' optional "Series" entry into generated lines. The format is front;count:starts:template;...
    ''' For example, with "X;3:1$10:P%LoopCount1%-%LoopCount2%" and five loaded lines (upper bound
    ''' 4), the array grows to upper bound 7. Lines starting with "X" are blanked, and indexes 5–7
    ''' receive P1-10, P2-11 and P3-12.
    ''' </summary>
    Private Sub GetExpectedDataFromIni(ByVal psKind As String, ByVal psIniSection As String, ByRef pasCompareData() As String, ByVal psIniFile As String)
        ' When release-specific handling is on and the section is listed, the section name is
        ' prefixed with the release, as "release:section".
        If cad44instance.bInventorReleaseSpecials = True Then
            If Array.IndexOf(cad44instance.asInventorReleaseSpecials, psIniSection) > -1 Then
                psIniSection = cad44instance.sInventorRelease & ":" & psIniSection
            End If
        End If
        Dim sSeries As String = String.Empty
        Dim lCntArray As Integer
        Dim asTemparray() As String
        Dim sSeriesLoopValues() As String
        Dim sSeriesLoopLoops() As String
        Dim sSeriesLoopData As String ' stringvariable for the loopcode itself
        Dim sSeriesLoopCode As String ' stringvariable for the value to be calculated 1:12 means calculate in the fourth loop the value 12 times

        cad44instance.FillArray(psIniSection, pasCompareData, psIniFile, -1, True)
        sSeries = cad44instance.INI_ReadValue(psIniSection, "Series", "None", psIniFile)
        ' "None" is the default returned when the INI has no Series key, so no expansion happens.
        If cad44instance.areEqual(sSeries, "None") = False Then
            '***serie:5;serie:5Loop % LoopCount1 % - % LoopCount2 %
            Dim asSeries() As String
            Dim i As Integer
            asSeries = sSeries.Split(";"c)
            'Die Serie!!!
            Dim sFrontData As String
            Dim iSerieIndex As Integer
            ' Lines from the loaded data that start with this prefix are cleared below, so the
            ' generated series replaces them.
            sFrontData = asSeries(0)
            Dim sOriData As String = ""
            Dim sCurrData As String = ""
            lCntArray = pasCompareData.GetUpperBound(0)
            iSerieIndex = lCntArray
            For i = 1 To asSeries.GetUpperBound(0)
                If cad44instance.isEmpty(asSeries(i)) = False Then
                    sSeriesLoopData = asSeries(i)
                    sSeriesLoopValues = sSeriesLoopData.Split(":"c)
                    ' The count field is implicitly converted to a number. Summing the counts of
                    ' all series gives the new upper bound.
                    iSerieIndex += sSeriesLoopValues(0)
                End If
            Next i
            '***1. Daten übertragen auf neue größeres Food-Array
            asTemparray = pasCompareData
            ReDim pasCompareData(iSerieIndex)
            For i = 0 To asTemparray.GetUpperBound(0)
                pasCompareData(i) = asTemparray(i)
                If pasCompareData(i).StartsWith(sFrontData) = True Then
                    pasCompareData(i) = ""
                End If
            Next i
            ' Generated entries are written right after the last loaded line, starting at index
            ' lCntArray + 1.
            Dim iComparArraID As Integer = lCntArray
            For i = 1 To asSeries.GetUpperBound(0)
                If cad44instance.isEmpty(asSeries(i)) = False Then
                    sSeriesLoopData = asSeries(i)
                    sSeriesLoopValues = sSeriesLoopData.Split(":"c)
                    sSeriesLoopLoops = sSeriesLoopValues(1).Split("$"c)
                    sOriData = sSeriesLoopValues(2)
                    ' These placeholders restore ";", ":" and "$" inside the template, because
                    ' those characters are the separators of the Series syntax itself.
                    sOriData = sOriData.Replace("%outer%", ";")
                    sOriData = sOriData.Replace("%inner%", ":")
                    sOriData = sOriData.Replace("%innermost%", "$")
                    ' The count field gives how many lines this series generates; loop1 is the
                    ' zero-based line number.
                    For loop1 = 0 To sSeriesLoopValues(0) - 1
                        sCurrData = sOriData
                        For loop2 = 0 To sSeriesLoopLoops.GetUpperBound(0)
                            ''Nummer die Multipliziert wird
                            sSeriesLoopCode = CInt(sSeriesLoopLoops(loop2) + loop1)
                            sCurrData = sCurrData.Replace("%LoopCount" & CStr(loop2 + 1) & "%", sSeriesLoopCode)
                        Next loop2
                        iComparArraID += 1
                        pasCompareData(iComparArraID) = sCurrData
                    Next loop1
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' True only if every sketch is fully constrained. It stops at the first one that is not, and
    ''' an empty collection counts as fully constrained.
    ''' </summary>
    Public Function AllSketchesDetermined(ByVal poSketches As PlanarSketches) As Boolean
        Dim iCount As Integer
        Dim j As Integer
        iCount = poSketches.Count
        For j = 1 To iCount
            If poSketches.Item(j).ConstraintStatus <> ConstraintStatusEnum.kFullyConstrainedConstraintStatus Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Lists each sketch that is not fully constrained. Under-constrained ones show the bare name;
    ''' unknown and over-constrained ones get a German status suffix. Any other status adds no line.
    ''' </summary>
    Public Function ListNotFullyDeterminedSketches(ByVal poSketches As PlanarSketches) As String
        Dim sMessage As String
        Dim iCount As Integer
        Dim j As Integer
        sMessage = ""
        iCount = poSketches.Count
        For j = 1 To iCount
            If poSketches.Item(j).ConstraintStatus <> ConstraintStatusEnum.kFullyConstrainedConstraintStatus Then
                Select Case poSketches.Item(j).ConstraintStatus
                    Case ConstraintStatusEnum.kUnderConstrainedConstraintStatus
                        sMessage += poSketches.Item(j).Name & vbNewLine
                    Case ConstraintStatusEnum.kUnknownConstraintStatus
                        sMessage += poSketches.Item(j).Name & " (Status: unbekannt)" & vbNewLine
                    Case ConstraintStatusEnum.kOverConstrainedConstraintStatus
                        sMessage += poSketches.Item(j).Name & " (Status: überbestimmt)" & vbNewLine
                End Select
            End If
        Next
        Return sMessage
    End Function

#End Region

#Region "Consumed Sketches"
    ''' <summary>
    ''' True when every sketch is consumed by a feature; the first unconsumed sketch returns False,
    ''' and an empty collection returns True.
    ''' </summary>
    Public Function AllSketchesConsumed(ByVal poSketches As PlanarSketches) As Boolean
        Dim iCount As Integer
        Dim j As Integer
        iCount = poSketches.Count
        For j = 1 To iCount
            If poSketches.Item(j).Consumed = False Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Names of all unconsumed sketches, one per line; empty when all are consumed.
    ''' </summary>
    Public Function ListSketchesNotConsumed(ByVal poSketches As PlanarSketches) As String
        Dim sMessage As String
        Dim iCount As Integer
        Dim j As Integer
        sMessage = ""
        iCount = poSketches.Count
        For j = 1 To iCount
            If poSketches.Item(j).Consumed = False Then
                sMessage += poSketches.Item(j).Name & vbNewLine
            End If
        Next
        Return sMessage
    End Function

#End Region

#Region "Bounding Box Helper Functions"
    ''' <summary>
    ''' Works only on an active part. It computes the tight box and draws it, or reports that there
    ''' is no body when both corners are exactly at the origin.
    ''' </summary>
    Public Sub DrawTightBoundingBox()
        Dim poPartDoc As PartDocument
        Dim poTightBounaryBox As Box

        ''Check if doc type PartDocumentObject
        If m_inventorApplication.ActiveDocumentType <> DocumentTypeEnum.kPartDocumentObject Then
            cad44instance.CAD44MessageBox("Only Parts handled", 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Exit Sub
        End If

        poPartDoc = m_inventorApplication.ActiveDocument
        poTightBounaryBox = CalculateTightBoundingBoxMulti(poPartDoc.ComponentDefinition)
        If isZeroPoint(poTightBounaryBox.MinPoint) = True And isZeroPoint(poTightBounaryBox.MaxPoint) = True Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("No_Body", "Kein Körper vorhanden", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        Else
            DrawBox(poTightBounaryBox.MinPoint, poTightBounaryBox.MaxPoint)
        End If
    End Sub
    ''' <summary>
    ''' Adds a new 3D sketch to the active part containing the twelve edges of the axis-aligned box
    ''' spanned by the two corners.
    ''' </summary>
    Public Sub DrawBox(ByVal ppMinPoint As Point, ByVal ppMaxPoint As Point)
        Dim poPartDoc As PartDocument
        Dim poSketch As Sketch3D
        Dim poSketchLines3D As SketchLines3D
        Dim poTransGeom As TransientGeometry
        Dim p1 As Point
        Dim p2 As Point
        Dim p3 As Point
        Dim p4 As Point
        Dim p5 As Point
        Dim p6 As Point
        Dim p7 As Point
        Dim p8 As Point
        poPartDoc = m_inventorApplication.ActiveDocument
        ''Check if doc type PartDocumentObject
        If poPartDoc.DocumentType <> DocumentTypeEnum.kPartDocumentObject Then Exit Sub
        ''Check if there is no body
        If (ppMinPoint.X = ppMaxPoint.X) Or (ppMinPoint.Y = ppMaxPoint.Y) Or (ppMinPoint.Z = ppMaxPoint.Z) Then Exit Sub
        ''create new sketch
        poSketch = poPartDoc.ComponentDefinition.Sketches3D.Add
        ''set name of sketch
        poSketch.Name = csBoundindBoxSketchesStart & iBoundingBoxSketches
        ' The counter advances only after a sketch is actually created, so names stay consecutive.
        iBoundingBoxSketches = iBoundingBoxSketches + 1
        poSketchLines3D = poSketch.SketchLines3D

        poTransGeom = m_inventorApplication.TransientGeometry

        ''set all point values
        p1 = ppMinPoint
        p2 = poTransGeom.CreatePoint(ppMinPoint.X, ppMinPoint.Y, ppMaxPoint.Z)
        p3 = poTransGeom.CreatePoint(ppMinPoint.X, ppMaxPoint.Y, ppMaxPoint.Z)
        p4 = poTransGeom.CreatePoint(ppMinPoint.X, ppMaxPoint.Y, ppMinPoint.Z)
        p5 = ppMaxPoint
        p6 = poTransGeom.CreatePoint(ppMaxPoint.X, ppMaxPoint.Y, ppMinPoint.Z)
        p7 = poTransGeom.CreatePoint(ppMaxPoint.X, ppMinPoint.Y, ppMaxPoint.Z)
        p8 = poTransGeom.CreatePoint(ppMaxPoint.X, ppMinPoint.Y, ppMinPoint.Z)

        ''draw lines
        poSketchLines3D.AddByTwoPoints(p1, p2)
        poSketchLines3D.AddByTwoPoints(p1, p4)
        poSketchLines3D.AddByTwoPoints(p4, p3)
        poSketchLines3D.AddByTwoPoints(p2, p3)

        ' Four edges of the maximum-X face, then four lines joining each corner to its partner
        ' with the same Y and Z.
        poSketchLines3D.AddByTwoPoints(p5, p6)
        poSketchLines3D.AddByTwoPoints(p5, p7)
        poSketchLines3D.AddByTwoPoints(p6, p8)
        poSketchLines3D.AddByTwoPoints(p7, p8)

        poSketchLines3D.AddByTwoPoints(p1, p8)
        poSketchLines3D.AddByTwoPoints(p2, p7)
        poSketchLines3D.AddByTwoPoints(p3, p5)
        poSketchLines3D.AddByTwoPoints(p4, p6)
    End Sub
    ''' <summary>
    ''' Builds an axis-aligned box from the body's facet nodes. It returns Nothing if anything
    ''' throws, for example when the body has no cached facets and facetTolerances(0) has nothing to
    ''' read.
    ''' </summary>
    Public Function CalculateTightBoundingBox(ByVal body As SurfaceBody, Optional ByVal Tolerance As Double = 0.0) As Box
        Try
            Dim g As TransientGeometry
            Dim nodeCount As Integer
            Dim facetCount As Integer
            Dim nodePositions() As Double
            Dim normalVectors() As Double
            Dim facetVertCounts() As Integer
            Dim minPt As Point
            Dim maxPt As Point
            Dim nodeX As Double
            Dim nodeY As Double
            nodePositions = New Double() {}
            normalVectors = New Double() {}
            facetVertCounts = New Integer() {}
            ' With no tolerance given, the cached facets at the finest existing tolerance are
            ' reused; nothing is recalculated.
            If Tolerance <= 0.0 Then
                'No tolerance was given, so use the minimum. Get the array of facet tolerances available
                Dim facetTolerances As Double()
                facetTolerances = New Double() {}
                Dim countTol As Long
                body.GetExistingFacetTolerances(countTol, facetTolerances)
                'Find the lowest so we get all possible facets
                Dim Tol As Double
                Tol = facetTolerances(0)
                For i As Integer = 1 To countTol - 1
                    If facetTolerances(i) < Tol Then Tol = facetTolerances(i)
                Next
                'Get the existing facets
                body.GetExistingFacets(Tol, nodeCount, facetCount, nodePositions, normalVectors, facetVertCounts)
            Else
                'Recalculate the facets. Use the given tolerance
                body.CalculateFacets(Tolerance, nodeCount, facetCount, nodePositions, normalVectors, facetVertCounts)
                ' Above 200000 nodes the facets are recalculated a hundred times coarser to limit
                ' the work.
                If nodeCount > 200000 Then
                    'Way tooooo many nodes.
                    body.CalculateFacets(Tolerance * 100, nodeCount, facetCount, nodePositions, normalVectors, facetVertCounts)
                End If
            End If
            g = body.Application.TransientGeometry
            ' Both corners start at node 0, so a single-node result gives a zero-size box.
            minPt = g.CreatePoint(nodePositions(0), nodePositions(1), nodePositions(2))
            maxPt = g.CreatePoint(nodePositions(0), nodePositions(1), nodePositions(2))
            For i As Integer = 1 To nodeCount - 1
                ' Node i holds its X, Y and Z at i*3, i*3+1 and i*3+2.
                nodeX = nodePositions(i * 3)
                nodeY = nodePositions(i * 3 + 1)
                Dim nodeZ As Double
                nodeZ = nodePositions(i * 3 + 2)
                ' Running component-wise min/max. For example, nodes (0,0,0) and (2,-1,3) give min
                ' (0,-1,0) and max (2,0,3).
                If nodeX < minPt.X Then minPt.X = nodeX
                If nodeY < minPt.Y Then minPt.Y = nodeY
                If nodeZ < minPt.Z Then minPt.Z = nodeZ
                If nodeX > maxPt.X Then maxPt.X = nodeX
                If nodeY > maxPt.Y Then maxPt.Y = nodeY
                If nodeZ > maxPt.Z Then maxPt.Z = nodeZ
            Next
            Dim oBox As Box
            oBox = g.CreateBox()
            oBox.MinPoint = minPt
            oBox.MaxPoint = maxPt
            Return oBox
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only with user interaction and when the active document matches the stored file, it reads
    ''' both stored corners. It draws them as a box, or shows the "no volume" text when any extent
    ''' is zero.
    ''' </summary>
    Public Sub DrawLastWrongBoundingBox(ByVal pbUserCheck As Boolean)

        If pbUserCheck = False Then Exit Sub
        If belongsToLastWrongBoundingBox() = True Then
            ' A missing key returns "None", which ReadPoint turns into the origin. Two origins
            ' then take the no-volume branch.
            Dim p1 As Point = ReadPoint(cad44instance.INI_ReadValue("LastWrongBoundingBox", "BegrenzungspunktA", "None", cad44instance.sUserIniFile))
            Dim p2 As Point = ReadPoint(cad44instance.INI_ReadValue("LastWrongBoundingBox", "BegrenzungspunktB", "None", cad44instance.sUserIniFile))
            If p1.X - p2.X = 0 Or p1.Y - p2.Y = 0 Or p1.Z - p2.Z = 0 Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("No_Bounding_Box_Text", "Check44 hat festgestellt das Ausmaße oder Lage des Bauteils nicht korrekt sind. Das Bauteil hat keine Volumen.", "", "", ""), 0, 0, "bottom", "right", 0, 0, "center", 0, "", "", "", -1, "")
            Else
                DrawBox(p1, p2)
                cad44instance.CAD44MessageBox(cad44instance.GetText("Bounding_Box_Text", "Check44 hat festgestellt das Ausmaße oder Lage des Bauteils nicht korrekt sind. Der grüne Kasten gibt die korrekten Ausmaße und die richtige Lage aus", "", "", ""), 0, 0, "bottom", "right", 0, 0, "center", 0, "", "", "", -1, "")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Compares the file stored in the user INI with the active document, both lower-cased and with
    ''' the workspace path removed. "None" means no entry.
    ''' </summary>
    Public Function belongsToLastWrongBoundingBox() As Boolean
        Dim sDocFullName As String
        Dim sFile As String
        sDocFullName = m_inventorApplication.ActiveDocument.FullFileName
        sFile = cad44instance.INI_ReadValue("LastWrongBoundingBox", "File", "None", cad44instance.sUserIniFile)
        If cad44instance.areEqual(sFile, "None") = True Then Return False
        sDocFullName = sDocFullName.ToLower.Replace(GetWorkSpacePath.ToLower, "")
        Return cad44instance.areEqual(sFile.ToLower, sDocFullName.ToLower)
    End Function
    ''' <summary>
    ''' Parses a point written as "(x|y|z)". The outer characters are dropped, the rest is split on
    ''' "|", and exactly three parts are required. Any failure returns the origin, or a partly
    ''' filled point: "(1|a|3)" yields (1,0,0).
    ''' </summary>
    Public Function ReadPoint(ByVal psPoint As String) As Point
        Dim p1 As Point
        Dim poTransGeom As TransientGeometry
        Dim asData() As String
        poTransGeom = m_inventorApplication.TransientGeometry
        p1 = poTransGeom.CreatePoint(0, 0, 0)
        p1.X = 0
        p1.Y = 0
        p1.Z = 0
        If cad44instance.isEmpty(psPoint) = True Then Return p1
        ''(10,5|10,5|10,5)
        Try
            ' Mid keeps everything between the first and last character. A string shorter than two
            ' characters gives a negative length, which throws and returns the origin.
            psPoint = Mid(psPoint, 2, psPoint.Length - 2)
        Catch
            Return p1
        End Try
        asData = psPoint.Split("|"c)
        If asData.GetUpperBound(0) <> 2 Then Return p1
        Try
            p1.X = Convert.ToDouble(asData(0))
            p1.Y = Convert.ToDouble(asData(1))
            p1.Z = Convert.ToDouble(asData(2))
        Catch
            Return p1
        End Try

        ReadPoint = p1

    End Function
    ''' <summary>
    ''' Returns a new point at (0,0,0) on each call, so callers can modify it freely.
    ''' </summary>
    Public Function GetZeroPoint() As Point
        Dim p1 As Point
        Dim poTransGeom As TransientGeometry
        poTransGeom = m_inventorApplication.TransientGeometry
        p1 = poTransGeom.CreatePoint(0, 0, 0)
        p1.X = 0
        p1.Y = 0
        p1.Z = 0
        Return p1
    End Function
    ''' <summary>
    ''' Exact floating-point equality on all three coordinates; no tolerance is applied.
    ''' </summary>
    Public Function arePointsEqual(ByVal ppPoint1 As Point, ByVal ppPoint2 As Point) As Boolean

        Return (ppPoint1.X = ppPoint2.X And ppPoint1.Y = ppPoint2.Y And ppPoint1.Z = ppPoint2.Z)

    End Function
    ''' <summary>
    ''' True only for a point exactly at the origin, which DrawTightBoundingBox treats as "no body".
    ''' </summary>
    Public Function isZeroPoint(ByVal ppPoint As Point) As Boolean

        Return (arePointsEqual(ppPoint, GetZeroPoint()))

    End Function
#End Region

#Region "Convert"
    ''' <summary>
    ''' Admin-only batch run: it asks whether element data should be written, then opens and closes
    ''' every convertible part and drawing, then every assembly, in the workspace. It logs each file
    ''' after it is processed.
    ''' </summary>
    Public Sub ConvertAll()
        Dim lUserMessage As Integer
        Dim ii As Integer
        Dim cofFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim asFiles() As String

        '***Sicherheitsabfrage
        If cad44instance.bAdminMode = False Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Admin_Mode", "Diese Funktion steht nur im Admin-Mode zur Verfügung", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Exit Sub
        End If
        lUserMessage = cad44instance.CAD44MessageBox(cad44instance.GetText("Save_Construction_Data_", "Sollen die Elementdaten gesichert werden.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", MsgBoxStyle.YesNoCancel, "", "", "", -1, "")
        ' A result of 1 sets bWriteData and 2 clears it; any other answer aborts before anything
        ' is opened.
        If lUserMessage = 1 Then
            bWriteData = True
        ElseIf lUserMessage = 2 Then
            bWriteData = False
        Else
            UserTerminationMessage()
            Exit Sub
        End If
        ' bConvertFileRunning stays True for the whole batch and is cleared only after both loops
        ' finish.
        bConvertFileRunning = True

        ' First: convert single parts
        Dim sImportedFileName As String
        ' Parts and drawings are processed before assemblies. Each recursive workspace search
        ' includes subdirectories.
        For Each sImportedFileName In My.Computer.FileSystem.GetFiles(GetWorkSpacePath(), FileIO.SearchOption.SearchAllSubDirectories, _
                                                                      "*.ipt", "*.idw")
            If isFileToConvert(sImportedFileName) = True Then
                OpenCloseDoc(sImportedFileName)
                cad44instance.INI_WriteValue("LOG", "LastConvertedFile", sImportedFileName, cad44instance.sCAD44ErrorLogfile)
            End If
        Next
        'Then assemblies
        cofFiles = My.Computer.FileSystem.GetFiles(
                GetWorkSpacePath(), FileIO.SearchOption.SearchAllSubDirectories, "*.iam")
        ' One slot more than the file count; copying from index 1 leaves index 0 as Nothing.
        ReDim asFiles(cofFiles.Count) ''array index is 0,1,...
        cofFiles.CopyTo(asFiles, 1)  '' we copy readonly collection in array starting with 1. For loop in vba is from 0 until UpperLimit
        ' Sorting then reversing gives descending path order. The Nothing entry, sorted first,
        ' ends up last and is skipped by the check below.
        Array.Sort(asFiles)
        Array.Reverse(asFiles) '' reverse so first is the lowast

        For ii = 0 To asFiles.GetUpperBound(0)
            If (asFiles(ii) Is Nothing) = False Then
                If (isFileToConvert(asFiles(ii)) = True) Then
                    OpenCloseDoc(asFiles(ii))
                    ' The last converted file is written after each open/close, so the log shows
                    ' how far the batch got.
                    cad44instance.INI_WriteValue("LOG", "LastConvertedFile", asFiles(ii), cad44instance.sCAD44ErrorLogfile)
                End If
            End If
        Next

        bConvertFileRunning = False

        ' The success message is shown after both loops finish.
        cad44instance.CAD44MessageBox(cad44instance.GetText("Action_Successfully", "Befehl erfolgreich ausgeführt", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")

    End Sub

#End Region

End Class
End Namespace
