' Handles document events and admin commands for Inventor documents. WriteConstElems and
' WriteConstraints are admin-only: each empties a section named after the active document's
' workspace-relative path and refills it with numbered identifiers of coordinate systems, work
' objects, features, welds or assembly constraints. The save, new and open handlers maintain the
' add-in's property set on each document and stamp start counters and times. The save handler
' carries a pending content-center copy from its before phase to its after phase through
' sLastContentCenterCopy. The open handler uses cad44instance.iAddinOpenSemaphore to count nested
' opens and to pass a cancel mark from its before phase to its after phase. The three path helpers
' decide whether the workspace or a file lies in the active project or in a per-user application
' folder.
Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    ''' <summary>
    ''' Rebuilds the constant-element section for the active part or assembly. The section is
    ''' emptied first, then UCS, work-object, feature and weld identifiers are written under
    ''' numbered keys, so elements removed since the last run leave no stale entries. Any exception
    ''' is reported with code 6.
    ''' </summary>
    Private Sub WriteConstElems()
        If Not cad44instance.bAdminMode Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Admin_Mode", "Diese Funktion steht nur im Admin-Mode zur Verfügung", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        Else
            ' A document is rejected only when it is neither an assembly nor a part, so drawings
            ' and all other types stop here.
            If Not (m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject) And Not (m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject) Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Or_Parts_Are_Handled", "Es werden nur Bauteile und -gruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                Exit Sub
            End If

            Try
                Dim sAktName As String = ""
                Dim sAktIdent As String = ""

                ' The section name uses the workspace-relative path: with workspace W and file
                ' W\Sub\A.ipt, sFilter becomes \Sub\A.ipt before normalization. String.Replace
                ' removes every occurrence of the workspace path, not just a leading one.
                Dim sFilter As String = m_inventorApplication.ActiveDocument.FullFileName
                sFilter = sFilter.Replace(GetWorkSpacePath(), "")
                Dim sConstElemSection As String = ALTEREL.ALTEREL.csCAD44ConstElemIniSection & cad44instance.GetNormalizedFileName(sFilter)
                ' An unsaved document has no file name to key the section. The check comes before
                ' INI_EmptySection, so no section is cleared in that case.
                If cad44instance.isEmpty(sFilter) Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("Please_Save_First_Then_Check", "Vor der Überprüfung bitte die Datei speichern", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Exit Sub
                End If

                ' Emptying first means the numbered keys below start from 1 with no leftovers from
                ' an earlier run that found more elements.
                cad44instance.INI_EmptySection(sConstElemSection, cad44instance.sGeneralIniFile)

                Dim oUserCoord As Inventor.UserCoordinateSystems
                Dim oWorkPoints As Inventor.WorkPoints
                Dim oWorkAxes As Inventor.WorkAxes
                Dim oWorkPlanes As Inventor.WorkPlanes
                ' Only one of oPartFeats and oFeats is set, depending on the document type. oWelds
                ' stays Nothing unless the assembly is a weldment, and iWeldCount then stays 0, so
                ' the weld loop never reads it.
                Dim oPartFeats As Inventor.PartFeatures = Nothing
                Dim oFeats As Inventor.Features = Nothing
                Dim oWelds As Inventor.Welds = Nothing
                Dim iFeatCount As Integer
                Dim iWeldCount As Integer = 0

                ' Both branches gather the same origin and work collections. Only the feature
                ' collection differs in type between assemblies and parts.
                If m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                    '##########################################################
                    '########## Assembly  #####################################
                    '##########################################################
                    With CType(m_inventorApplication.ActiveDocument, Inventor.AssemblyDocument)
                        oUserCoord = .ComponentDefinition.UserCoordinateSystems
                        oWorkPoints = .ComponentDefinition.WorkPoints
                        oWorkAxes = .ComponentDefinition.WorkAxes
                        oWorkPlanes = .ComponentDefinition.WorkPlanes
                        oFeats = .ComponentDefinition.Features
                        iFeatCount = oFeats.Count()

                        ' The Type check goes through CObj late binding. Welds is read only when
                        ' the definition is a weldment definition.
                        If CObj(m_inventorApplication.ActiveDocument).ComponentDefinition.Type = Inventor.ObjectTypeEnum.kWeldmentComponentDefinitionObject Then
                            oWelds = CObj(.ComponentDefinition).Welds
                            iWeldCount = oWelds.Count()
                        End If
                    End With
                Else
                    '##########################################################
                    '########## Part  #########################################
                    '##########################################################
                    With CType(m_inventorApplication.ActiveDocument, Inventor.PartDocument)
                        oUserCoord = .ComponentDefinition.UserCoordinateSystems
                        oWorkPoints = .ComponentDefinition.WorkPoints
                        oWorkAxes = .ComponentDefinition.WorkAxes
                        oWorkPlanes = .ComponentDefinition.WorkPlanes
                        oPartFeats = .ComponentDefinition.Features
                        iFeatCount = oPartFeats.Count()
                    End With
                End If

                Dim iAnzUCS As Integer = oUserCoord.Count
                Dim iAnzWP As Integer = oWorkPoints.Count - 1
                Dim iAnzWA As Integer = oWorkAxes.Count - 3
                Dim iAnzWPL As Integer = oWorkPlanes.Count - 3

                '##########################################################
                '########## UCS  ##########################################
                '##########################################################
                For iUCS As Integer = 1 To oUserCoord.Count
                    ' Each UCS is keyed by UCS plus its 1-based collection index, so a UCS without
                    ' an identifier leaves a gap in the numbering. The Work, Feat and Weld keys
                    ' below have no such gaps.
                    sAktIdent = cad44instance.GetUCSIdentifier(oUserCoord.Item(iUCS), True)
                    If Not cad44instance.isEmpty(sAktIdent) Then cad44instance.INI_WriteValue(sConstElemSection, "UCS" & cad44instance.LeadingZeroes(iUCS), sAktIdent, cad44instance.sGeneralIniFile)
                Next

                '##########################################################
                '########## WorkObject  ###################################
                '##########################################################
                Dim iAnzWO As Integer = 1
                ' Index 1 is skipped because the first work point in the Inventor API is the
                ' origin center point. iAnzWO continues across points, axes and planes: with two
                ' identified user points, the first identified axis gets key Work03.
                For iWO As Integer = 2 To oWorkPoints.Count
                    sAktIdent = cad44instance.GetWorkObjectIdentifier(oWorkPoints.Item(iWO), True)
                    If Not cad44instance.isEmpty(sAktIdent) Then
                        cad44instance.INI_WriteValue(sConstElemSection, "Work" & cad44instance.LeadingZeroes(iAnzWO), sAktIdent, cad44instance.sGeneralIniFile)
                        iAnzWO = iAnzWO + 1
                    End If
                Next
                ' Starting at 4 skips the three origin axes. With two user axes, Count is 5 and
                ' the loop visits items 4 and 5.
                For iWO As Integer = 4 To oWorkAxes.Count
                    sAktIdent = cad44instance.GetWorkObjectIdentifier(oWorkAxes.Item(iWO), True)
                    If Not cad44instance.isEmpty(sAktIdent) Then
                        cad44instance.INI_WriteValue(sConstElemSection, "Work" & cad44instance.LeadingZeroes(iAnzWO), sAktIdent, cad44instance.sGeneralIniFile)
                        iAnzWO = iAnzWO + 1
                    End If
                Next
                ' The three origin planes are skipped the same way. Identified planes continue the
                ' Work numbering after the axes.
                For iWO As Integer = 4 To oWorkPlanes.Count
                    sAktIdent = cad44instance.GetWorkObjectIdentifier(oWorkPlanes.Item(iWO), True)
                    If Not cad44instance.isEmpty(sAktIdent) Then
                        cad44instance.INI_WriteValue(sConstElemSection, "Work" & cad44instance.LeadingZeroes(iAnzWO), sAktIdent, cad44instance.sGeneralIniFile)
                        iAnzWO = iAnzWO + 1
                    End If
                Next

                '##########################################################
                '########## Features  #####################################
                '##########################################################
                Dim iFeatIdx As Integer = 1
                ' The per-file count goes to section Konstruktionselemente under the bare file
                ' name, without its folder. It counts all features, including those without an
                ' identifier that get no Feat key below. With zero features, nothing is written
                ' there.
                If iFeatCount > 0 Then
                    cad44instance.INI_WriteValue("Konstruktionselemente", My.Computer.FileSystem.GetFileInfo(m_inventorApplication.ActiveDocument.FullFileName).Name, iFeatCount, cad44instance.sGeneralIniFile)
                End If
                For iFeat As Integer = 1 To iFeatCount
                    Dim oFeat As Inventor.PartFeature
                    ' Assemblies read from the Features collection and parts from PartFeatures.
                    ' Both collections are 1-based.
                    If m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                        oFeat = oFeats.Item(iFeat)
                    Else
                        oFeat = oPartFeats.Item(iFeat)
                    End If
                    sAktIdent = cad44instance.GetFeatureIdentifier(oFeat)
                    If Not cad44instance.isEmpty(sAktIdent) Then
                        ' Feat keys are numbered only over features that have an identifier, so
                        ' the key sequence stays gapless.
                        cad44instance.INI_WriteValue(sConstElemSection, "Feat" & cad44instance.LeadingZeroes(iFeatIdx), sAktIdent, cad44instance.sGeneralIniFile)
                        iFeatIdx = iFeatIdx + 1
                    End If
                Next

                '##########################################################
                '########## Welds  ########################################
                '##########################################################
                iFeatIdx = 1
                For iWeld As Integer = 1 To iWeldCount
                    Dim oWeld As Inventor.Weld = oWelds.Item(iWeld)
                    sAktIdent = cad44instance.GetWeldIdentifier(oWeld)
                    If Not cad44instance.isEmpty(sAktIdent) Then
                        cad44instance.INI_WriteValue(sConstElemSection, "Weld" & cad44instance.LeadingZeroes(iFeatIdx), sAktIdent, cad44instance.sGeneralIniFile)
                        iFeatIdx = iFeatIdx + 1
                    End If
                Next

                ' No success dialog appears while bConvertFileRunning is set.
                If Not bConvertFileRunning Then cad44instance.ActionSuccessMessage()

            Catch ex As Exception
                ' The second argument tags the call site: 6 here, 7 in WriteConstraints, and 3 and
                ' 4 in the new-document and open-document handlers.
                cad44instance.ExecptionMesageBox(ex.ToString(), "6")
            End Try
        End If
    End Sub

    Private Sub CheckConstraints_OnExecute()
        CheckItems("Constraint", True)
    End Sub


    ''' <summary>
    ''' Assembly-only counterpart of WriteConstElems for constraints. The section for this file is
    ''' emptied, then each constraint with a non-empty identifier is written as Constraint plus a
    ''' running index, so keys stay gapless even when some constraints yield no identifier.
    ''' </summary>
    Private Sub WriteConstraints()

        If Not cad44instance.bAdminMode Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Admin_Mode", "Diese Funktion steht nur im Admin-Mode zur Verfügung", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Exit Sub
        End If
        If Not m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Exit Sub
        End If

        Try
            Dim sAktName As String = ""
            Dim sAktIdent As String = ""
            Dim oAsmDoc As Inventor.AssemblyDocument
            ' The implicit conversion relies on the assembly check above; no other document type
            ' reaches this line.
            oAsmDoc = m_inventorApplication.ActiveDocument

            Dim sFilter As String = m_inventorApplication.ActiveDocument.FullFileName
            ' Unlike WriteConstElems, this empty check runs on the full file name, before the
            ' workspace path is removed.
            If cad44instance.isEmpty(sFilter) Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Please_Save_First_Then_Check", "Vor der Überprüfung der Baugruppe bitte die Datei speichern", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                Exit Sub
            End If
            sFilter = sFilter.Replace(GetWorkSpacePath(), "")
            Dim sConstrSection As String = ALTEREL.ALTEREL.csCAD44ConstraintIniSection & cad44instance.GetNormalizedFileName(sFilter)
            cad44instance.INI_EmptySection(sConstrSection, cad44instance.sGeneralIniFile)
            Dim iIdx As Integer = 1
            ' The loop bound Constraints.Count is evaluated once, when the loop starts. The
            ' collection is 1-based.
            For iConstr As Integer = 1 To oAsmDoc.ComponentDefinition.Constraints.Count
                sAktIdent = cad44instance.GetConstraintIdentifier(oAsmDoc.ComponentDefinition.Constraints.Item(iConstr), True)

                ' sDebugPlace is updated throughout these handlers as a step marker. Here it is
                ' set on every pass of the loop.
                cad44instance.sDebugPlace = "ID lower"
                If cad44instance.isNotEmpty(sAktIdent) Then
                    cad44instance.INI_WriteValue(sConstrSection, "Constraint" & cad44instance.LeadingZeroes(iIdx), sAktIdent, cad44instance.sGeneralIniFile)
                    iIdx = iIdx + 1
                End If
            Next
            If Not bConvertFileRunning Then cad44instance.ActionSuccessMessage()

        Catch ex As Exception
            cad44instance.ExecptionMesageBox(ex.ToString(), "7")
        End Try

    End Sub

    Private Sub CheckFolders_OnExecute()
        CheckFolders()
    End Sub


    Private Sub CheckFolders()

        If Not m_inventorApplication.ActiveDocument.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Exit Sub
        End If

        ' Each listed fault adds its code to sGeometryErrors; then no "all OK" follows.
        Dim sErrorsBefore As String = sGeometryErrors
        ' VB's And evaluates both operands from left to right. The comparison therefore sees any
        ' error codes that PathesAndChecksOK appended during this call.
        If PathesAndChecksOK("Component", m_inventorApplication.ActiveDocument, True, False, False) And sGeometryErrors = sErrorsBefore Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("All_Folders_OK", "Alle Dateien gehören zum Projekt", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End If

    End Sub

    ''' <summary>
    ''' Runs for every save, in both phases. For a content-center file, the before phase only
    ''' remembers a SaveCopyAs target. In every other case the handler makes sure the property set
    ''' exists and writes export data before the save. After the save, it handles a pending
    ''' content-center copy and saves again when Geometriefehler is NEW.
    ''' </summary>
    Private Sub m_ApplicationEvents_OnSaveDocument(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        If BeforeOrAfter = Inventor.EventTimingEnum.kBefore Then
            cad44instance.DebugMsgBox("SAVE (before) :  " & DocumentObject.FullDocumentName, 3)
        Else
            cad44instance.DebugMsgBox("SAVE (after) " & DocumentObject.FullDocumentName, 3)
        End If

        cad44instance.sDebugProcedure = "m_ApplicationEvents_OnSaveDocument"

        cad44instance.sDebugPlace = "Start"
        ' This is a case-sensitive prefix test against the content-center path of the active
        ' design project.
        Dim bIsContentCenterFile As Boolean = DocumentObject.FullFileName.StartsWith(m_inventorApplication.DesignProjectManager.ActiveDesignProject.ContentCenterPath)

        If (BeforeOrAfter = Inventor.EventTimingEnum.kBefore) And bIsContentCenterFile Then
            ' NameValueMap is 1-based. Only a context whose first entry is SaveCopyAsFileName
            ' supplies the copy target, which is then held until the after-save event.
            If cad44instance.areEqual(Context.Name(1), "SaveCopyAsFileName") Then
                sLastContentCenterCopy = Context.Item(1)
            End If
        Else

            cad44instance.AddCAD44PropertySet(DocumentObject.PropertySets)
            Dim oALTEREL4PropSet As Inventor.PropertySet
            oALTEREL4PropSet = DocumentObject.PropertySets.Item(cad44instance.sCAD44PropertySet)

            If BeforeOrAfter = Inventor.EventTimingEnum.kBefore Then
                ' The saved document is passed as both target and source, together with the first
                ' context name and value.
                WriteExportDocument(DocumentObject, DocumentObject, Context.Name(1), Context.Item(1))

            Else
                ' A pending name means a content-center copy was saved. The copy is opened visibly
                ' and renamed after its file, and export data from the just-saved document is
                ' written into it.
                If cad44instance.isNotEmpty(sLastContentCenterCopy) Then
                    Dim oContentDoc As Inventor._Document
                    oContentDoc = m_inventorApplication.Documents.Open(sLastContentCenterCopy, True)
                    oContentDoc.DisplayName = My.Computer.FileSystem.GetFileInfo(sLastContentCenterCopy).Name
                    ' The field is cleared before oContentDoc.Save, so the save events raised for
                    ' the copy find nothing pending and do not reopen it.
                    sLastContentCenterCopy = ""
                    WriteExportDocument(oContentDoc, DocumentObject, "", "")
                    oContentDoc.Save()
                    ' Close(False) skips the save prompt, because the copy was already saved on
                    ' the line above.
                    CType(oContentDoc, Inventor.Document).Close(False)
                End If

                ' A NEW value triggers one more save of the document. That save raises this
                ' handler again.
                If cad44instance.areEqual(oALTEREL4PropSet("Geometriefehler").Value, "NEW") Then
                    DocumentObject.Save()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Only the after phase does real work. It skips content-center files and documents that fail
    ''' ApplicationAndProjectSettingsOK, adds the property set, and checks template settings when
    ''' another document was active. It then resets the time and change counters and finally shows a
    ''' debug summary.
    ''' </summary>
    Private Sub m_ApplicationEvents_OnNewDocument(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        If BeforeOrAfter = Inventor.EventTimingEnum.kBefore Then
            cad44instance.DebugMsgBox("New (before)", 3)
        Else
            cad44instance.DebugMsgBox("New (after)", 3)
        End If

        ' An empty ActiveDocument means this is the first document of the session. bALTEREL below
        ' then stays False, which skips the template check and the browser dump.
        If m_inventorApplication.ActiveDocument Is Nothing Then
            cad44instance.DebugMsgBox("First File", 3)
            bFirstFile = True
        Else
            cad44instance.DebugMsgBox(m_inventorApplication.ActiveDocument.FullDocumentName, 3)
            bFirstFile = True
        End If


        cad44instance.sDebugProcedure = "m_ApplicationEvents_OnNewDocument"

        cad44instance.sDebugPlace = "Start"
        Dim bALTEREL As Boolean
        Dim iCounter As Integer
        Dim oALTEREL4PropSet As Inventor.PropertySet


        If BeforeOrAfter = Inventor.EventTimingEnum.kAfter Then

            If isContentCenterFile(DocumentObject) Then Exit Sub
            ' bALTEREL is True when some document is active at this point.
            bALTEREL = (Not (m_inventorApplication.ActiveDocument Is Nothing))

            iCounter = 0

            cad44instance.sDebugPlace = "isNotCAD44Project"
            If Not ApplicationAndProjectSettingsOK(DocumentObject) Then Exit Sub

            cad44instance.sDebugPlace = "AddCAD44PropertySet"
            cad44instance.AddCAD44PropertySet(DocumentObject.PropertySets)
            oALTEREL4PropSet = DocumentObject.PropertySets.Item(cad44instance.sCAD44PropertySet)


            cad44instance.sDebugPlace = "Try"

            cad44instance.sDebugPlace = "CheckProjectSettingsOK"
            If bALTEREL Then
                If Not TemplateSettingsOK(DocumentObject) Then Exit Sub
            End If

            Try
                If cad44instance.bRecordingData Then

                    cad44instance.sDebugPlace = "bRecordingData true"
                    ' The start time is whole seconds since the Unix epoch, truncated by Int. The
                    ' open handler uses Math.Round instead, so the two values can differ by one
                    ' second.
                    Dim iStartTime As Integer = Int(((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds))
                    oALTEREL4PropSet("Startzeit").Value = iStartTime
                    oALTEREL4PropSet("Gesamtzeit").Value = 0
                Else
                    cad44instance.sDebugPlace = "bRecordingData false"
                    ' -1 in both properties marks a document created while recording was off. The
                    ' open handler refreshes Startzeit only when it is greater than 0.
                    oALTEREL4PropSet("Startzeit").Value = -1
                    oALTEREL4PropSet("Gesamtzeit").Value = -1
                End If


                oALTEREL4PropSet("Aenderungen").Value = 0
                cad44instance.sDebugPlace = "Aenderungen set"
                ' -1 means the number of RecentChanges steps caused by one property write is not
                ' yet known, so it is measured once. With RecentChanges at 5, Startzahl is written
                ' as 4. If that write raised RecentChanges to 6, the step count becomes 1 and is
                ' kept for later documents.
                If cad44instance.iInventorSetPropertySteps = -1 Then
                    Dim SetRevision As Integer = DocumentObject.RecentChanges
                    oALTEREL4PropSet("Startzahl").Value = DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps
                    cad44instance.iInventorSetPropertySteps = DocumentObject.RecentChanges - SetRevision
                End If
                cad44instance.sDebugPlace = "iInventorSetPropertySteps set"
                ' Startzahl is stored as the change count the document reaches once this write is
                ' counted. Continuing the example, it is written as 6 + 1 = 7, which RecentChanges
                ' reaches after the write.
                oALTEREL4PropSet("Startzahl").Value = DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps

            Catch ex As Exception
                cad44instance.ExecptionMesageBox(ex.ToString(), "3")
            End Try
            ' The debug summary lists the project name. With an active document it adds the change
            ' count, type and subtype, and two levels of node labels for each built-in browser
            ' pane.
            Dim sText As String = "Projektname " + m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name + vbNewLine
            If bALTEREL Then
                Try
                    ' If reading RecentChanges throws, the text records keine instead of ending
                    ' the handler.
                    sText = sText & "Änderungen " & m_inventorApplication.ActiveDocument.RecentChanges & vbNewLine
                Catch ex As Exception
                    sText = sText & "Änderungen keine" & vbNewLine
                End Try
                sText = sText & "Typ " + m_inventorApplication.ActiveDocument.DocumentType.ToString() + vbNewLine
                sText = sText & "Untertyp " + m_inventorApplication.ActiveDocument.DocumentSubType.DocumentSubTypeID.ToString() + vbNewLine
                sText = sText & "Anzahl Browserpanes " + m_inventorApplication.ActiveDocument.BrowserPanes.Count.ToString() + vbNewLine
                For iCounter = 1 To m_inventorApplication.ActiveDocument.BrowserPanes.Count
                    sText = sText & "Anzahl Knoten " & m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).Name
                    If m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).BuiltIn Then
                        sText = sText & " " & m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).TopNode.BrowserNodes.Count.ToString() + vbNewLine
                        For Each brNode As Inventor.BrowserNode In m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).TopNode.BrowserNodes
                            sText = sText & m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).Name & "|" & brNode.BrowserNodeDefinition.Label & "| " & brNode.BrowserNodes.Count.ToString() + vbNewLine
                            For Each brSubNode As Inventor.BrowserNode In brNode.BrowserNodes
                                sText = sText & m_inventorApplication.ActiveDocument.BrowserPanes.Item(iCounter).Name & "|" & brNode.BrowserNodeDefinition.Label & "|" & brSubNode.BrowserNodeDefinition.Label + vbNewLine
                            Next
                        Next
                    End If
                Next
            Else
                sText = sText & "Es existiert noch kein ActiveDocument" & vbNewLine
            End If
            cad44instance.DebugMsgBox(sText, 3)
        End If
    End Sub

    Private Sub m_ApplicationEvents_OnInitializeDocument(ByVal DocumentObject As Inventor._Document, ByVal FullDocumentName As String, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        Dim tt As Integer = 1
    End Sub
    ''' <summary>
    ''' Handles both phases of an open. The before phase counts the open in iAddinOpenSemaphore and
    ''' may mark it cancelled with -1. The after phase checks the author ID and settings, stops
    ''' cancelled opens, maintains the start counters, may recreate a reconverted file, and opens a
    ''' pending Testat file set. Each exit in the after phase either lowers the semaphore or resets
    ''' it to 0.
    ''' </summary>
    Private Sub m_ApplicationEvents_OnOpenDocument(ByVal DocumentObject As Inventor._Document, ByVal FullDocumentName As String, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        If BeforeOrAfter = Inventor.EventTimingEnum.kBefore Then
            cad44instance.DebugMsgBox("OPEN(before) " & FullDocumentName & cad44instance.iAddinOpenSemaphore, 3)
        Else
            cad44instance.DebugMsgBox("OPEN (after) " & FullDocumentName & cad44instance.iAddinOpenSemaphore, 3)
        End If

        cad44instance.sDebugProcedure = "m_ApplicationEvents_OnOpenDocument"

        cad44instance.sDebugPlace = "Start"
        If BeforeOrAfter = Inventor.EventTimingEnum.kBefore Then
            Dim iRC As Integer = 0
            ' Every open increments the counter, including opens started from this handler's after
            ' phase. A value of 1 in the after phase therefore means no other open is in progress.
            cad44instance.iAddinOpenSemaphore = cad44instance.iAddinOpenSemaphore + 1

            If Not isFileInProjectPath(FullDocumentName) Then
                If Not isFileInInventorInternalPath(FullDocumentName) Then
                    ' Files under the per-user application folders are exempt. A return value of
                    ' 2, or the bForceFileInProjectPath setting, marks the open as cancelled.
                    iRC = cad44instance.CAD44MessageBox(cad44instance.GetText("File_Not_in_Project_Path", "Die Datei " + FullDocumentName + " liegt nicht im Projektpfad des aktuellen Projekts ", FullDocumentName, "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                    If cad44instance.bForceFileInProjectPath Or iRC = 2 Then
                        ' -1 replaces the count, and the after phase closes the document through
                        ' StopThis when it sees -1.
                        cad44instance.iAddinOpenSemaphore = -1
                        Exit Sub
                    End If
                End If
            End If

        End If

        If BeforeOrAfter = Inventor.EventTimingEnum.kAfter Then
            cad44instance.AddCAD44PropertySet(DocumentObject.PropertySets)

            ' The author-ID check is skipped for content-center files and for files under the
            ' per-user application folders.
            If cad44instance.bCheckAuthorIDDefault And Not isContentCenterFile(DocumentObject) And Not isFileInInventorInternalPath(FullDocumentName) Then
                If isAuthorIDDefault(DocumentObject) Then

                    cad44instance.CAD44MessageBox(cad44instance.GetText("AuthorID_Is_Default", "Diese Datei ist nicht richtige initialisiert und kann deshalb nicht verwendet werden", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    ' A forced check stops the document only outside admin mode; in admin mode
                    ' only the message is shown.
                    If cad44instance.bForceAuthorIDDefault And Not cad44instance.bAdminMode Then
                        cad44instance.iAddinOpenSemaphore = -1
                        StopThisAfterMsgbox(DocumentObject, 1, False)
                    End If
                    ' Math.Max keeps the counter at 0 rather than -2 when it was just set to -1
                    ' above.
                    cad44instance.iAddinOpenSemaphore = Math.Max(cad44instance.iAddinOpenSemaphore - 1, 0)
                    Exit Sub
                End If
            End If

            ' Settings are checked only when no other open is in progress; nested opens skip this
            ' check.
            If cad44instance.iAddinOpenSemaphore = 1 Then
                If Not ApplicationAndProjectSettingsOK(DocumentObject) Then cad44instance.iAddinOpenSemaphore = cad44instance.iAddinOpenSemaphore - 1 : Exit Sub
            End If


            ' Picks up the cancel mark from the before phase. Resetting to 0, rather than
            ' decrementing, clears the mark.
            If cad44instance.iAddinOpenSemaphore = -1 Then
                cad44instance.iAddinOpenSemaphore = 0
                StopThis(DocumentObject, False)
                Exit Sub
            End If
            Dim oALTEREL4PropSet As Inventor.PropertySet
            oALTEREL4PropSet = DocumentObject.PropertySets.Item(cad44instance.sCAD44PropertySet)


            ' Files whose Lieferant equals ContentCenter, ignoring case, leave here without
            ' counter or Testat handling.
            If cad44instance.areEqual(oALTEREL4PropSet.Item("Lieferant").Value.ToLower, "ContentCenter".ToLower) Then

                cad44instance.iAddinOpenSemaphore = cad44instance.iAddinOpenSemaphore - 1
                Exit Sub
            End If


            ' The tutor note is shown only when isAdminMode(True) holds.
            If cad44instance.isAdminMode(True) Then
                Dim sBetreuerNotiz As String = oALTEREL4PropSet.Item("Betreuernotiz").Value
                If cad44instance.isNotEmpty(sBetreuerNotiz) Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("Show_Tutor_Notice", "Ein Betreuer hat folgende Bemerkung hinzugefügt: " + vbNewLine + vbNewLine + vbNewLine + sBetreuerNotiz, sBetreuerNotiz, "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End If
            End If

            Dim sStartZahl As String = oALTEREL4PropSet.Item("Startzahl").Value

            If Not cad44instance.isEmpty(oALTEREL4PropSet.Item("Startzahl").Value) Then
                'Occures after a file was reconverted
                If oALTEREL4PropSet.Item("Startzahl").Value = -1 Then
                    ' Startzahl is reset to 0 before the document is closed without saving.
                    ' CreateDoc then builds it again from the same path and type.
                    oALTEREL4PropSet.Item("Startzahl").Value = 0
                    Dim sFilefullName As String = DocumentObject.FullFileName
                    Dim oDocType As Inventor.DocumentTypeEnum = DocumentObject.DocumentType
                    CType(DocumentObject, Inventor.Document).Close(False)
                    CreateDoc(sFilefullName, oDocType)
                    cad44instance.iAddinOpenSemaphore = cad44instance.iAddinOpenSemaphore - 1
                    Exit Sub
                End If
            Else
                'File was newly created, startzahl is empty
                If cad44instance.iInventorSetPropertySteps = -1 Then
                    Dim SetRevision = DocumentObject.RecentChanges
                    oALTEREL4PropSet.Item("Startzahl").Value = DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps
                    cad44instance.iInventorSetPropertySteps = DocumentObject.RecentChanges - SetRevision
                End If
                'Vault imports sometimes redo the save file sequence. DocumentObject.RecentChanges than would return 0 => The saves of the file would loose property odiffferences and then not detect any save of the file 
                oALTEREL4PropSet.Item("Startzahl").Value = DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps
            End If

            Try
                If cad44instance.bRecordingData Then

                    ' This is the same one-time calibration as in the new-document handler, run
                    ' here when recording is on and no earlier branch has set the step count.
                    If cad44instance.iInventorSetPropertySteps = -1 Then
                        Dim SetRevision = DocumentObject.RecentChanges
                        oALTEREL4PropSet.Item("Startzahl").Value = DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps
                        cad44instance.iInventorSetPropertySteps = DocumentObject.RecentChanges - SetRevision
                    End If

                    ' Only documents with a positive Startzeit get a fresh start time and a
                    ' Startzahl rebased on the current change count. A -1 marks creation while
                    ' recording was off. Startzahl is stored as text here.
                    If oALTEREL4PropSet.Item("Startzeit").Value > 0 Then
                        Dim iStartTime As Integer = Math.Round(((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds))
                        oALTEREL4PropSet.Item("Startzeit").Value = iStartTime
                        oALTEREL4PropSet.Item("Startzahl").Value = (DocumentObject.RecentChanges + cad44instance.iInventorSetPropertySteps).ToString()
                    End If

                End If
            Catch ex As Exception
                cad44instance.ExecptionMesageBox(ex.ToString(), "4")
            End Try

            ' A user INI whose AktuelleTestatDateien section has a File001 entry describes a set
            ' of files to open together. The set is handled only when the file just opened matches
            ' that first entry, case-insensitively, either as written, after Translate2UNC or
            ' after TranslateSubst.
            If cad44instance.isNotEmpty(cad44instance.sUserIniFile) Then
                If My.Computer.FileSystem.FileExists(cad44instance.sUserIniFile) Then
                    Dim sFirstFile As String = cad44instance.INI_ReadValue("AktuelleTestatDateien", "File001", "None", cad44instance.sUserIniFile)
                    If cad44instance.areNotEqual(sFirstFile, "None") Then
                        If cad44instance.areEqual(sFirstFile.ToLower, FullDocumentName.ToLower) Or cad44instance.areEqual(cad44instance.Translate2UNC(sFirstFile).ToLower, FullDocumentName.ToLower) Or cad44instance.areEqual(cad44instance.TranslateSubst(sFirstFile).ToLower, FullDocumentName.ToLower) Then
                            'Dateien wurden aus Testat geöffnet
                            Dim sFiles() As String = {}
                            cad44instance.FillArray("AktuelleTestatDateien", sFiles, cad44instance.sUserIniFile, 0, True)
                            ' The section is deleted before the other files are opened. Their own
                            ' open events then find no File001 and do not start the process again.
                            cad44instance.INI_DeleteSection("AktuelleTestatDateien", cad44instance.sUserIniFile)
                            Dim bContainsAssemblies As Boolean = False
                            ' The loop opens the entries visibly, starting at index 1. Any entry
                            ' ending in .iam marks the set as containing assemblies.
                            For iCount As Integer = 1 To sFiles.GetUpperBound(0)
                                Dim oDoc As Inventor.Document = m_inventorApplication.Documents.Open(sFiles(iCount), True)
                                If sFiles(iCount).ToLower.EndsWith(".iam") Then
                                    bContainsAssemblies = True
                                End If
                            Next
                            ' StartAskFor = Y is written into the section that was just deleted.
                            cad44instance.INI_WriteValue("AktuelleTestatDateien", "StartAskFor", "Y", cad44instance.sUserIniFile)
                            If bContainsAssemblies Then
                                ' With assemblies in the set, the thread sleeps for iWaitForView
                                ' before the arrange-windows command runs.
                                Threading.Thread.Sleep(cad44instance.iWaitForView)
                            End If
                            m_inventorApplication.CommandManager.ControlDefinitions.Item("AppArrangeAllWindowsCmd").Execute()
                        End If
                    End If
                End If
            End If



            ' On the normal path, this decrement matches the increment from the before phase.
            cad44instance.iAddinOpenSemaphore = cad44instance.iAddinOpenSemaphore - 1

        End If
    End Sub

    ''' <summary>
    ''' Returns True when the project-path check is off or the current project counts as an admin
    ''' project. Otherwise the workspace path must equal the active project's path,
    ''' case-insensitively. When the workspace path starts with two backslashes, the project path
    ''' goes through Translate2UNC before the comparison.
    ''' </summary>
    Private Function isCAD44ProjectPath() As Boolean
        If Not cad44instance.bCheckProjectPath Or cad44instance.isCAD44AdminProject(GetActualProject()) Then
            Return True
        End If

        Dim sActiveProject As String = m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name
        If GetWorkSpacePath().StartsWith("\\") Then
            Return cad44instance.areEqual(GetWorkSpacePath().ToLower, cad44instance.Translate2UNC(cad44instance.GetProjectPath(sActiveProject, True)).ToLower)
        Else
            Return cad44instance.areEqual(GetWorkSpacePath().ToLower, cad44instance.GetProjectPath(sActiveProject, True).ToLower)
        End If
    End Function

    ''' <summary>
    ''' Uses the same switches as isCAD44ProjectPath but applies a prefix test to the file name.
    ''' With project path P:\Proj, the file p:\proj\a.ipt passes because both sides are lowercased.
    ''' </summary>
    Private Function isFileInProjectPath(psFullDocumentName As String) As Boolean
        If Not cad44instance.bCheckFileInProjectPath Or cad44instance.isCAD44AdminProject(GetActualProject()) Then
            Return True
        End If

        Dim sActiveProject As String = m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name
        If psFullDocumentName.StartsWith("\\") Then
            Return psFullDocumentName.ToLower.StartsWith(cad44instance.Translate2UNC(cad44instance.GetProjectPath(sActiveProject, True)).ToLower)
        Else
            Return psFullDocumentName.ToLower.StartsWith(cad44instance.GetProjectPath(sActiveProject, True).ToLower)
        End If
    End Function

    ''' <summary>
    ''' Tests the lowercased name against two per-user vendor folders, one under roaming AppData and
    ''' one under the local AppData of the user profile. A match in either returns True. The
    ''' function name serves as the result variable.
    ''' </summary>
    Private Function isFileInInventorInternalPath(psFullDocumentName As String) As Boolean
        Dim sFileName = psFullDocumentName.ToLower()
        Dim sInventorInternalPath = Environment.ExpandEnvironmentVariables("%Appdata%\Autodesk").ToLower()

        Dim sInventorInternalPath2 = Environment.ExpandEnvironmentVariables("%userprofile%\Appdata\Local\Autodesk").ToLower()
        isFileInInventorInternalPath = sFileName.StartsWith(sInventorInternalPath)
        isFileInInventorInternalPath = isFileInInventorInternalPath Or sFileName.StartsWith(sInventorInternalPath2)
    End Function

End Class
End Namespace
