' Decides which Inventor documents a save-time check applies to, and fills the document's tracking
' property set while it is being saved. WriteExportDocument is the main path. It reads geometry,
' parameters and design views from the input document, then settles the ID, supplier and
' fingerprint according to the project, Content Center or STEP origin. It then accumulates change
' counts and editing time and writes everything into the output document's property set. When a
' copy is saved, the copy's identity is reset depending on whether the target lies under the
' templates path, the transfer path or elsewhere, and earlier values are restored through the
' cOrigins cache that SetOrigins and GetOrigins share. Shared state in cad44instance (admin mode,
' check flags, sDebugPlace) and the sGeometryErrors field link these steps, so the order of writes
' inside WriteExportDocument matters.
Imports Inventor
Imports System.Windows
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Data.OleDb

Namespace bralano
    Partial Public Class StandardAddInServer
        Implements Inventor.ApplicationAddInServer

        ''' <summary>
        ''' Lowercases both sides before areEqual, so a match ignores case. Returns False at the
        ''' first entry whose name and path both match, and True when none does, including when the
        ''' collection is empty. Inventor collections are 1-based, hence 1 To Count.
        ''' </summary>
        Public Function WorkgroupPathMissing(pWorkgroupPaths As Inventor.ProjectPaths, psName As String, psPath As String) As Boolean
            For i As Integer = 1 To pWorkgroupPaths.Count
                If cad44instance.areEqual(psName.ToLower(), pWorkgroupPaths.Item(i).Name.ToLower()) And cad44instance.areEqual(psPath.ToLower(), pWorkgroupPaths.Item(i).Path.ToLower()) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' When pbForcedCheck is False this returns True without consulting isFaultPermitted.
        ''' Otherwise the result is whatever isFaultPermitted reports for this file, the active
        ''' project and the label, converted with CBool.
        ''' </summary>
        Public Function ignoreCheck(pbForcedCheck As Boolean, psFile As String, psFaultLable As String) As Boolean
            If Not pbForcedCheck Then
                Return True
            Else
                Dim sFaultLabel As String = psFaultLable
                If CBool(cad44instance.isFaultPermitted(psFile, GetActualProject(), sFaultLabel)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' ContentCenter files are skipped unless that check is switched on. Files whose ID and
        ''' supplier are both "alterel" are skipped unless that check or admin mode is on.
        ''' </summary>
        Public Function isFileToCheck(poDocument As Inventor._Document) As Boolean
            ' Reads the set by the literal name "ALTEREL", whereas the other methods here look it
            ' up through sCAD44PropertySet.
            Dim sCAD44ID As String = CStr(poDocument.PropertySets.Item("ALTEREL").Item("CAD44ID").Value)
            Dim sSupplier As String = CStr(poDocument.PropertySets.Item("ALTEREL").Item("Lieferant").Value)
            Dim bContentCenterSkip As Boolean = cad44instance.areEqual(sSupplier, "ContentCenter") And Not cad44instance.bContentCenterFilesChecked
            ' Example: ID "alterel", supplier "alterel", with bCAD44FileChecked and bAdminMode
            ' both False, gives bCAD44Skip True, so the function returns False.
            Dim bCAD44Skip As Boolean = cad44instance.areEqual(sCAD44ID, "alterel") And cad44instance.areEqual(sSupplier, "alterel") And Not cad44instance.bCAD44FileChecked And Not cad44instance.bAdminMode
            Return Not (bContentCenterSkip Or bCAD44Skip)
        End Function

        ''' <summary>
        ''' Admin mode returns False at once. A file whose own name equals its stored template name
        ''' also returns False, so template files are not flagged. Otherwise the result is True when
        ''' the ID is empty, or the supplier is empty or "default". The ID is tested only for
        ''' emptiness.
        ''' </summary>
        Private Function isAuthorIDDefault(DocumentObject As Inventor._Document) As Boolean
            If cad44instance.bAdminMode Then
                Return False
            Else
                Dim oPropertySet As Inventor.PropertySet = DocumentObject.PropertySets.Item(cad44instance.sCAD44PropertySet)
                Dim sCAD44ID As String = CStr(oPropertySet.Item("CAD44ID").Value)
                Dim sSupplier As String = CStr(oPropertySet.Item("Lieferant").Value)
                Dim sFullFileName As String = DocumentObject.FullFileName
                ' LastIndexOf is 0-based and Mid is 1-based, so +2 starts just after the last
                ' backslash. For "C:\a\b.ipt", LastIndexOf gives 4 and Mid starts at 6, giving
                ' "b.ipt". With no backslash, -1+2 = 1 returns the whole name.
                Dim sFileName As String = Mid(sFullFileName, sFullFileName.LastIndexOf("\") + 2).ToLower()
                ' The template name comes through GetProp on the file path, not from the open
                ' property set. Both names are lowercased before they are compared.
                Dim sTemplateName As String = cad44instance.GetProp(sFullFileName, "Vorlagenname", "", True).ToLower()
                If cad44instance.areEqual(sFileName, sTemplateName) Then
                    Return False
                Else
                    If cad44instance.isEmpty(sCAD44ID) Then
                        Return True
                    Else
                        If cad44instance.isEmpty(sSupplier) Then
                            Return True
                        Else
                            If cad44instance.areEqual(sSupplier, "default") Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns True if any one of these holds: this is the first save, admin mode is on, a
        ''' supplier is set, the template name is set and listed in asTemplates, or
        ''' bCheckAuthorIDDefault is off.
        ''' </summary>
        Private Function writeCAD44id(piFileSaves As Integer, poPropertySetALTEREL As Inventor.PropertySet) As Boolean
            Dim bWrite As Boolean = piFileSaves = 1
            bWrite = bWrite Or cad44instance.bAdminMode
            bWrite = bWrite Or cad44instance.isNotEmpty(CStr(poPropertySetALTEREL.Item("Lieferant").Value))
            ' And binds tighter than Or in VB, so this line reads bWrite Or (name not empty And
            ' name found in asTemplates). IndexOf compares the raw property value against each
            ' array element.
            bWrite = bWrite Or cad44instance.isNotEmpty(CStr(poPropertySetALTEREL.Item("Vorlagenname").Value)) And System.Array.IndexOf(cad44instance.asTemplates, poPropertySetALTEREL.Item("Vorlagenname").Value) > -1
            bWrite = bWrite Or Not cad44instance.bCheckAuthorIDDefault
            Return bWrite
        End Function

        ''' <summary>
        ''' A document counts as Content Center if any of its property sets carries one of the two
        ''' names tested below. The sets are scanned 1-based.
        ''' </summary>
        Public Function isContentCenterFile(DocumentObject As Inventor.Document) As Boolean
            Dim sName As String
            For i As Integer = 1 To DocumentObject.PropertySets.Count
                sName = DocumentObject.PropertySets.Item(i).Name
                If cad44instance.areEqual(DocumentObject.PropertySets.Item(i).Name, "Content Library Component Properties") Or cad44instance.areEqual(DocumentObject.PropertySets.Item(i).Name, "ContentCenter") Then Return True
            Next
            Return False
        End Function

        Public Function isStepGeneratedFile(DocumentObject As Inventor.Document) As Boolean
            ' String.EndsWith is case-sensitive here, so a title ending in ".STP" returns False.
            Dim sTitle As String = DocumentObject.PropertySets.Item("Inventor Summary Information").Item("Title").Value.ToString()
            Return sTitle.EndsWith(".stp")
        End Function

        ''' <summary>
        ''' DocumentObjectIn supplies the data and DocumentObjectOut receives the properties. They
        ''' are the same document on a plain save and differ when a copy is written. psCommand
        ''' distinguishes "SaveFileName" and "SaveCopyAsFileName", and psNewFile is the target path
        ''' when one is given.
        ''' </summary>
        Public Sub WriteExportDocument(ByRef DocumentObjectOut As Inventor._Document, DocumentObjectIn As Inventor._Document, Optional psCommand As String = "", Optional psNewFile As String = "")
            Dim sCenterOfGravity As String = ""
            Dim sMass As String = ""
            Dim sVolume As String = ""
            Dim sRangeBoxA As String = ""
            Dim sRangeBoxB As String = ""
            Dim sUserParameter As String = ""
            Dim sParameterFiles As String = ""
            Dim sUnused As String = ""
            Dim sWorkElements As String = ""
            Dim sInternalMaterialName As String = ""
            Dim sColor As String = ""
            Dim sViews As String = ""
            Dim sDesignInfos As String = ""
            Dim iChanges As Integer = 0
            Dim iFileSaves As Integer
            Dim iFeatures As Integer = 0
            Dim iComponents As Integer = 0
            Dim bRecentChangesMade As Boolean
            Dim bTemplateSaved As Boolean = False
            Dim bTransferSaved As Boolean = False
            ' oTrackingIn and oDesignTrackingIn refer to the same "Design Tracking Properties"
            ' set. The first is used for material, density and the visible fields, the second for
            ' the part number.
            Dim oTrackingIn As Inventor.PropertySet = DocumentObjectIn.PropertySets.Item("Design Tracking Properties")
            Dim oDesignTrackingIn As Inventor.PropertySet = DocumentObjectIn.PropertySets.Item("Design Tracking Properties")
            Dim oSummaryIn As Inventor.PropertySet = DocumentObjectIn.PropertySets.Item("Inventor Summary Information")
            Dim oCAD44Props As Inventor.PropertySet = DocumentObjectOut.PropertySets.Item(cad44instance.sCAD44PropertySet)
            Dim oTrackingOut As Inventor.PropertySet = DocumentObjectOut.PropertySets.Item("Design Tracking Properties")
            Dim oUserDefinedOut As Inventor.PropertySet = DocumentObjectOut.PropertySets.Item("Inventor User Defined Properties")
            Dim sDerivateChar As String = ""
            Dim iStartTime As Integer = 0
            Dim iStartCount As Integer = 0

            ' Previous-session values are read only when input and output are the same file. For a
            ' copy, iStartTime, iStartCount and iChanges stay 0, and bRecentChangesMade keeps its
            ' default False, so no time is accumulated.
            If cad44instance.areEqual(DocumentObjectOut.FullFileName, DocumentObjectIn.FullFileName) Then
                If Not cad44instance.isEmpty(CStr(oCAD44Props.Item("Startzeit").Value)) Then iStartTime = CInt(oCAD44Props.Item("Startzeit").Value)
                If Not cad44instance.isEmpty(CStr(oCAD44Props.Item("Startzahl").Value)) Then iStartCount = CInt(oCAD44Props.Item("Startzahl").Value)
                ' Startzahl holds the RecentChanges baseline, so a higher current count means
                ' editing happened since that baseline.
                bRecentChangesMade = iStartCount < DocumentObjectIn.RecentChanges
                If cad44instance.isNotEmpty(CStr(oCAD44Props.Item("Aenderungen").Value)) Then iChanges = CInt(oCAD44Props.Item("Aenderungen").Value)
            End If

            Dim sDesignParameterValue, sDesignParameter, sTargetFile As String
            Dim oProperty As Inventor.Property
            Dim bAddID As Boolean
            Dim iStep As Integer

            cad44instance.AddCAD44PropertySet(DocumentObjectOut.PropertySets)
            ' Example: Aenderungen 10, RecentChanges 7, Startzahl 3 gives 10 + 7 - 3 = 14.
            ' Startzahl is written as 0 further down, so the next save subtracts 0.
            iChanges = iChanges + DocumentObjectIn.RecentChanges - iStartCount
            ' These defaults remain when the document is neither part nor assembly, or when
            ' extraction fails partway through.
            sMass = CStr(0)
            sVolume = CStr(0)
            sCenterOfGravity = "(0|0|0)"
            sRangeBoxA = "(0|0|0)"
            sRangeBoxB = "(0|0|0)"
            ' sDebugPlace is a breadcrumb that exception messages include to show how far the save
            ' got.
            cad44instance.sDebugPlace = "Start"

            Dim oAssemblyDocument As Inventor.AssemblyDocument
            Dim oAssemblyDefinition As Inventor.AssemblyComponentDefinition
            Dim iViewCount, iView As Integer
            ' Any exception in the assembly branch is shown in a message box, and the save
            ' continues with whatever values were gathered before it.
            If DocumentObjectIn.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                oAssemblyDocument = CType(DocumentObjectIn, Inventor.AssemblyDocument)
                Try
                    oAssemblyDefinition = oAssemblyDocument.ComponentDefinition
                    sUserParameter = GetUserParameter(oAssemblyDefinition.Parameters)
                    sParameterFiles = GetParameterFiles(oAssemblyDefinition.Parameters)
                    GetMassProperties(oAssemblyDefinition.MassProperties, sMass, sCenterOfGravity, sVolume)
                    iFeatures = oAssemblyDefinition.Features.Count
                    iComponents = oAssemblyDefinition.Occurrences.Count
                    ' Counts are joined with colons in the order coordinate systems, axes, planes,
                    ' points, for example "1:3:3:1". Parts add a fifth field for work surfaces.
                    sWorkElements = CStr(oAssemblyDefinition.UserCoordinateSystems.Count) & ":" & CStr(oAssemblyDefinition.WorkAxes.Count) & ":" & CStr(oAssemblyDefinition.WorkPlanes.Count) & ":" & CStr(oAssemblyDefinition.WorkPoints.Count)
                    iViewCount = oAssemblyDefinition.RepresentationsManager.DesignViewRepresentations.Count
                    ' Each view appends its name plus ";" to sViews and one "|"-terminated segment
                    ' to sDesignInfos, so both strings list the views in the same order. Transient
                    ' views, and views without DesignViewInfo, add an empty segment. Two views
                    ' "Master" and "V1" give "Master;V1;".
                    For iView = 1 To iViewCount
                        sViews += oAssemblyDefinition.RepresentationsManager.DesignViewRepresentations.Item(iView).Name
                        If oAssemblyDefinition.RepresentationsManager.DesignViewRepresentations.Item(iView).DesignViewType <> Inventor.DesignViewTypeEnum.kTransientDesignViewType Then
                            If oAssemblyDefinition.RepresentationsManager.DesignViewRepresentations.Item(iView).DesignViewInfo IsNot Nothing Then
                                ' The view info XML is lowercased before GetXMLValue extracts its
                                ' "DesignView" value.
                                sDesignInfos += cad44instance.GetXMLValue("DesignView", oAssemblyDefinition.RepresentationsManager.DesignViewRepresentations.Item(iView).DesignViewInfo.ToLower())
                            End If
                        End If
                        sViews += ";"
                        sDesignInfos += "|"
                    Next
                Catch ex As Exception
                    cad44instance.ExecptionMesageBox("SAVE(Assembly Parameter) " & DocumentObjectIn.FullFileName & vbCrLf & vbCrLf & ex.ToString(), "NIA")
                End Try
            End If

            Dim oPartDocument As Inventor.PartDocument
            Dim oPartDefinition As Inventor.PartComponentDefinition
            Dim iSketchCount, iSketch, iPartViewCount, iPartView As Integer
            If DocumentObjectIn.DocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
                Try
                    oPartDocument = CType(DocumentObjectIn, Inventor.PartDocument)
                    oPartDefinition = oPartDocument.ComponentDefinition
                    sUserParameter = GetUserParameter(oPartDefinition.Parameters)
                    sParameterFiles = GetParameterFiles(oPartDefinition.Parameters)
                    GetMassProperties(oPartDefinition.MassProperties, sMass, sCenterOfGravity, sVolume)
                    GetTightRangeBox(oPartDefinition, sRangeBoxA, sRangeBoxB)
                    iFeatures = oPartDefinition.Features.Count
                    iComponents = oPartDefinition.Occurrences.Count
                    sWorkElements = CStr(oPartDefinition.UserCoordinateSystems.Count) & ":" & CStr(oPartDefinition.WorkAxes.Count) & ":" & CStr(oPartDefinition.WorkPlanes.Count) & ":" & CStr(oPartDefinition.WorkPoints.Count) & ":" & CStr(oPartDefinition.WorkSurfaces.Count)
                    iSketchCount = oPartDefinition.Sketches3D.Count
                    ' The loop runs backwards because Delete removes an item and shifts the later
                    ' indices, which a forward loop would skip over. It removes every 3D sketch
                    ' whose name starts with csBoundindBoxSketchesStart.
                    For iSketch = iSketchCount To 1 Step -1
                        If oPartDefinition.Sketches3D.Item(iSketch).Name.StartsWith(csBoundindBoxSketchesStart) Then oPartDefinition.Sketches3D.Item(iSketch).Delete()
                    Next
                    ' Line feeds are stripped from the internal material name, which is then
                    ' joined to the display name with "|".
                    sInternalMaterialName = oPartDefinition.Material.InternalName.Replace(vbLf, "") & "|" & oPartDefinition.Material.Name
                    sColor = oPartDocument.ActiveAppearance.DisplayName
                    iPartViewCount = oPartDefinition.RepresentationsManager.DesignViewRepresentations.Count
                    ' Parts add only empty design-info segments, so the segment count still equals
                    ' the view count.
                    For iPartView = 1 To iPartViewCount
                        sViews += oPartDefinition.RepresentationsManager.DesignViewRepresentations.Item(iPartView).Name
                        sViews += ";"
                        sDesignInfos += "|"
                    Next
                Catch ex As Exception
                    cad44instance.ExecptionMesageBox("SAVE(Part Parameter) " & DocumentObjectIn.FullFileName & vbCrLf & vbCrLf & ex.ToString(), "NIA")
                End Try
            End If

            Try
                cad44instance.sDebugPlace = "FileSaveCounter"
                ' Both branches yield FileSaveCounter + 1: 0 gives 1 and 4 gives 5. If the read
                ' throws, iFileSaves stays 0, so writeCAD44id's first-save test fails.
                If DocumentObjectIn.FileSaveCounter = 0 Then
                    iFileSaves = 1
                Else
                    iFileSaves = DocumentObjectIn.FileSaveCounter + 1
                End If
            Catch ex As Exception
                cad44instance.ExecptionMesageBox("SAVE(Determine data," & cad44instance.sDebugPlace & ") " & DocumentObjectIn.FullFileName & vbCrLf & vbCrLf & ex.ToString(), "NIA")
            End Try

            sDesignParameterValue = GetValueDesignParameter()
            sDesignParameter = ""
            ' The design parameter is recorded as "name:value" only when its value is non-empty
            ' and differs from the startup value; otherwise it is blank.
            If cad44instance.isNotEmpty(sDesignParameterValue) And cad44instance.areNotEqual(sDesignParameterValue, cad44instance.sDesignParameterStartupValue) Then sDesignParameter = cad44instance.sDesignParameter & ":" & sDesignParameterValue
            cad44instance.sDebugPlace = "Try"
            ' Gesamtzeit is set to 0 when blank, so the time arithmetic below has a number to add
            ' to.
            If cad44instance.isEmpty(CStr(oCAD44Props.Item("Gesamtzeit").Value)) Then oCAD44Props.Item("Gesamtzeit").Value = 0

            ' For a STEP-derived file, the supplier comes from the Company field, the origin from
            ' the title, and the template name is fixed.
            If isStepGeneratedFile(DocumentObjectIn) Then
                oCAD44Props.Item("Lieferant").Value = DocumentObjectIn.PropertySets.Item("Inventor Document Summary Information").Item("Company").Value.ToString()
                oCAD44Props.Item("Geometriefehler").Value = ""
                oCAD44Props.Item("Ursprung").Value = oSummaryIn.Item("Title").Value.ToString()
                oCAD44Props.Item("Vorlagenname").Value = "default44.ipt"
            End If

            ' This runs after the STEP block, so a document matching both ends with the Content
            ' Center supplier and template. Each CourseID call receives empty arguments, and the
            ' fingerprint is computed from InternalName together with a CourseID value.
            If isContentCenterFile(DocumentObjectIn) Then
                oCAD44Props.Item("Lieferant").Value = "ContentCenter"
                oCAD44Props.Item("Geometriefehler").Value = ""
                oCAD44Props.Item("CAD44ID").Value = cad44instance.CourseID("", "", "", "", "")
                oCAD44Props.Item("Fingerabdruck Datei").Value = cad44instance.CalcFingerPrint(DocumentObjectIn.InternalName, cad44instance.CourseID("", "", "", "", ""))
                oCAD44Props.Item("Vorlagenname").Value = "default44.ipt"
                oCAD44Props.Item("Kennung").Value = System.Environment.UserName
                oCAD44Props.Item("Ursprung").Value = oDesignTrackingIn.Item("Part Number").Value.ToString()
            End If

            ' In the admin project the ID is forced to "default" unless it is already "alterel". The
            ' fingerprint is always recomputed from InternalName and the resulting ID.
            If cad44instance.isCAD44AdminProject(GetActualProject()) Then
                If Not cad44instance.areEqual(CStr(oCAD44Props.Item("CAD44ID").Value.Tolower()), "alterel") Then
                    oCAD44Props.Item("CAD44ID").Value = "default"
                    oCAD44Props.Item("Fingerabdruck Datei").Value = cad44instance.CalcFingerPrint(DocumentObjectIn.InternalName, "default")
                Else
                    oCAD44Props.Item("Fingerabdruck Datei").Value = cad44instance.CalcFingerPrint(DocumentObjectIn.InternalName, "alterel")
                End If
                If Not cad44instance.areEqual(CStr(oCAD44Props.Item("Lieferant").Value.ToLower()), "alterel") And Not cad44instance.areEqual(CStr(oCAD44Props.Item("Lieferant").Value.ToLower()), "ContentCenter".ToLower()) Then
                    oCAD44Props.Item("Lieferant").Value = "default"
                    oCAD44Props.Item("Lieferant").Value = "alterel"
                End If
                ' The admin project clears Kennung, while the other branch stores the current
                ' Windows user name.
                oCAD44Props.Item("Kennung").Value = ""
            Else
                ' Outside the admin project, an ID that is empty or "default" is replaced only
                ' when writeCAD44id allows it, and the fingerprint is then recomputed to match. An
                ' empty or "default" supplier is replaced in the same case.
                If writeCAD44id(iFileSaves, oCAD44Props) Then
                    If cad44instance.isEmpty(CStr(oCAD44Props.Item("CAD44ID").Value)) Or cad44instance.areEqual(CStr(oCAD44Props.Item("CAD44ID").Value), "default") Then
                        oCAD44Props.Item("CAD44ID").Value = cad44instance.CourseID("", "", "", "", "")
                        cad44instance.sDebugPlace = "CalcFingerPrint "
                        oCAD44Props.Item("Fingerabdruck Datei").Value = cad44instance.CalcFingerPrint(DocumentObjectIn.InternalName, cad44instance.CourseID("", "", "", "", ""))
                    End If
                    If cad44instance.areEqual(CStr(oCAD44Props.Item("Lieferant").Value), "default") Or cad44instance.isEmpty(CStr(oCAD44Props.Item("Lieferant").Value)) Then oCAD44Props.Item("Lieferant").Value = cad44instance.CourseID("", "", "", "", "")
                End If
                oCAD44Props.Item("Kennung").Value = System.Environment.UserName
            End If

            cad44instance.sDebugPlace = "boolRecentChangesMade"
            Dim lTotalTime As Long
            ' Elapsed seconds since the Unix epoch, minus Startzeit, are added to Gesamtzeit, and
            ' Startzeit moves to now. Example: Gesamtzeit 600, Startzeit 1000, now 1300 gives 900.
            ' Once either is set to -1, the > -1 test keeps both at -1 on later saves, until a
            ' copy resets them.
            If bRecentChangesMade Then
                If cad44instance.bRecordingData And oCAD44Props.Item("Gesamtzeit").Value > -1 Then
                    lTotalTime = CLng(oCAD44Props.Item("Gesamtzeit").Value + (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds - iStartTime)
                    oCAD44Props.Item("Gesamtzeit").Value = lTotalTime.ToString()
                    oCAD44Props.Item("Startzeit").Value = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds
                Else
                    oCAD44Props.Item("Gesamtzeit").Value = -1
                    oCAD44Props.Item("Startzeit").Value = -1
                End If
            End If

            If cad44instance.areEqual(CStr(oCAD44Props.Item("Lieferant").Value), "ContentCenter") Then
                oCAD44Props.Item("Benutzerparameter").Value = sUserParameter
                oCAD44Props.Item("Parameterdateien").Value = sParameterFiles
                oCAD44Props.Item("Letztes Projekt").Value = m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name
                oCAD44Props.Item("Generator").Value = cad44instance.GetCAD44ProgramVersion("", "")
                oCAD44Props.Item("Farbe").Value = sColor
            End If

            cad44instance.sDebugPlace = "Set"
            ' Aenderungen stores the running total computed above.
            oCAD44Props.Item("Aenderungen").Value = iChanges.ToString()
            oCAD44Props.Item("Schwerpunkt").Value = sCenterOfGravity
            ' Startzahl becomes 0, and is the baseline subtracted from RecentChanges on the next
            ' save.
            oCAD44Props.Item("Startzahl").Value = 0
            oCAD44Props.Item("Masse").Value = sMass
            oCAD44Props.Item("Volumen").Value = sVolume
            oCAD44Props.Item("BegrenzungspunktB").Value = sRangeBoxB
            oCAD44Props.Item("BegrenzungspunktA").Value = sRangeBoxA
            oCAD44Props.Item("Speicherungen").Value = iFileSaves
            oCAD44Props.Item("Benutzerparameter").Value = sUserParameter
            oCAD44Props.Item("Parameterdateien").Value = sParameterFiles
            oCAD44Props.Item("Letztes Projekt").Value = m_inventorApplication.DesignProjectManager.ActiveDesignProject.Name
            oCAD44Props.Item("Interner Materialname").Value = sInternalMaterialName
            ' Material and density are copied straight from the input document's design tracking
            ' set.
            oCAD44Props.Item("Zugew. Material").Value = oTrackingIn.Item("Material").Value
            oCAD44Props.Item("Dichte").Value = oTrackingIn.Item("Density").Value
            oCAD44Props.Item("Arbeitsschritte").Value = iFeatures
            oCAD44Props.Item("Komponenten").Value = iComponents
            oCAD44Props.Item("Arbeitselemente").Value = sWorkElements
            oCAD44Props.Item("Generator").Value = cad44instance.GetCAD44ProgramVersion("", "")
            oCAD44Props.Item("Farbe").Value = sColor
            oCAD44Props.Item("Sprache").Value = m_inventorApplication.LanguageCode
            oCAD44Props.Item("Ansichten").Value = sViews
            oCAD44Props.Item("Designinfos").Value = sDesignInfos
            oCAD44Props.Item("Designparameter").Value = sDesignParameter

            cad44instance.sDebugPlace = "IF"
            sTargetFile = ""
            Dim sTemplatesPath, sSourceFile As String
            ' This is the copy path: either input and output differ, or the command is SaveCopyAs.
            ' The target is psNewFile unless that is empty. The counters and time are reset so the
            ' copy starts from zero, with Startzeit set to now.
            If cad44instance.areNotEqual(DocumentObjectOut.FullFileName, DocumentObjectIn.FullFileName) Or cad44instance.areEqual(psCommand, "SaveCopyAsFileName") Then
                If cad44instance.isEmpty(psNewFile) Then
                    sTargetFile = DocumentObjectOut.FullFileName
                Else
                    sTargetFile = psNewFile
                End If
                cad44instance.sDebugPlace = "Aenderungen"
                oCAD44Props.Item("Aenderungen").Value = 0
                cad44instance.sDebugPlace = "Gesamtzeit"
                oCAD44Props.Item("Gesamtzeit").Value = 0
                cad44instance.sDebugPlace = "Startzeit"
                oCAD44Props.Item("Startzeit").Value = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds
                cad44instance.sDebugPlace = "Startzahl"
                oCAD44Props.Item("Startzahl").Value = 0
                cad44instance.sDebugPlace = "Speicherungen"
                oCAD44Props.Item("Speicherungen").Value = 0
                sTemplatesPath = m_inventorApplication.DesignProjectManager.ActiveDesignProject.TemplatesPath
                sSourceFile = DocumentObjectIn.FullFileName
                ' StartsWith is a case-sensitive prefix test. The template name is the target with
                ' the templates path removed, so templates "C:\T\" and target "C:\T\s\a.ipt" give
                ' "s\a.ipt". SetPropertyWithBackup gets the source file, the property name, the
                ' new value and the current property value.
                If sTargetFile.StartsWith(sTemplatesPath) Then
                    cad44instance.sDebugPlace = "Vorlagenname"
                    SetPropertyWithBackup(sSourceFile, "Vorlagenname", sTargetFile.Replace(sTemplatesPath, ""), oCAD44Props.Item("Vorlagenname").Value)
                    cad44instance.sDebugPlace = "CAD44ID"
                    SetPropertyWithBackup(sSourceFile, "CAD44ID", "default", oCAD44Props.Item("CAD44ID").Value)
                    cad44instance.sDebugPlace = "Lieferant"
                    SetPropertyWithBackup(sSourceFile, "Lieferant", cad44instance.CourseID("", "", "", "", ""), oCAD44Props.Item("Lieferant").Value)
                    cad44instance.sDebugPlace = "Ursprung"
                    SetPropertyWithBackup(sSourceFile, "Ursprung", "", oCAD44Props.Item("Ursprung").Value)
                    cad44instance.sDebugPlace = "Fingerabdruck Datei"
                    SetPropertyWithBackup(sSourceFile, "Fingerabdruck Datei", "", oCAD44Props.Item("Fingerabdruck Datei").Value)
                    oCAD44Props.Item("Kennung").Value = ""
                    oCAD44Props.Item("Letztes Projekt").Value = ""
                    bTemplateSaved = True
                ElseIf sTargetFile.StartsWith(cad44instance.sCompleteGroupPathTransfer) Then
                    cad44instance.sDebugPlace = "CAD44ID"
                    SetPropertyWithBackup(sSourceFile, "CAD44ID", "default", oCAD44Props.Item("CAD44ID").Value)
                    cad44instance.sDebugPlace = "Lieferant"
                    SetPropertyWithBackup(sSourceFile, "Lieferant", cad44instance.CourseID("", "", "", "", ""), oCAD44Props.Item("Lieferant").Value)
                    cad44instance.sDebugPlace = "Ursprung"
                    SetPropertyWithBackup(sSourceFile, "Ursprung", "", oCAD44Props.Item("Ursprung").Value)
                    cad44instance.sDebugPlace = "Fingerabdruck Datei"
                    SetPropertyWithBackup(sSourceFile, "Fingerabdruck Datei", "", oCAD44Props.Item("Fingerabdruck Datei").Value)
                    oCAD44Props.Item("Kennung").Value = ""
                    oCAD44Props.Item("Letztes Projekt").Value = ""
                    bTransferSaved = True
                Else
                    ' The source's current Ursprung is cached once under the source path. Ursprung
                    ' then becomes the source path relative to the workspace: with workspace
                    ' "C:\W", "C:\W\p\a.ipt" becomes "p\a.ipt". The target is made relative in the
                    ' same way before the derivate check.
                    SetOrigins(sSourceFile, "Ursprung", CStr(oCAD44Props.Item("Ursprung").Value))
                    oCAD44Props.Item("Ursprung").Value = sSourceFile.Replace(m_inventorApplication.DesignProjectManager.ActiveDesignProject.WorkspacePath & "\", "")
                    sTargetFile = sTargetFile.Replace(m_inventorApplication.DesignProjectManager.ActiveDesignProject.WorkspacePath & "\", "")
                    If cad44instance.isDerivatedFile(sTargetFile) Then sDerivateChar = cad44instance.DetermineDerivateChar(sTargetFile, "?", "")
                End If
            End If

            If cad44instance.areEqual(psCommand, "SaveFileName") Then
                ' Origin restores are keyed by psNewFile, so only values cached under the new
                ' file's path apply, and an absent key leaves the property as it is. VB passes a
                ' property ByRef by copying the value in and writing it back after the call.
                GetOrigins(psNewFile, "Ursprung", oCAD44Props.Item("Ursprung").Value)
            End If
            ' On a save that is neither a template nor a transfer save, both blocks run, so the
            ' four shared keys are looked up twice.
            If Not bTemplateSaved Then
                GetOrigins(psNewFile, "Vorlagenname", oCAD44Props.Item("Vorlagenname").Value)
                GetOrigins(psNewFile, "CAD44ID", oCAD44Props.Item("CAD44ID").Value)
                GetOrigins(psNewFile, "Lieferant", oCAD44Props.Item("Lieferant").Value)
                GetOrigins(psNewFile, "Fingerabdruck Datei", oCAD44Props.Item("Fingerabdruck Datei").Value)
                GetOrigins(psNewFile, "Ursprung", oCAD44Props.Item("Ursprung").Value)
            End If
            If Not bTransferSaved Then
                GetOrigins(psNewFile, "CAD44ID", oCAD44Props.Item("CAD44ID").Value)
                GetOrigins(psNewFile, "Lieferant", oCAD44Props.Item("Lieferant").Value)
                GetOrigins(psNewFile, "Fingerabdruck Datei", oCAD44Props.Item("Fingerabdruck Datei").Value)
                GetOrigins(psNewFile, "Ursprung", oCAD44Props.Item("Ursprung").Value)
            End If

            ' sGeometryErrors is a shared field. It is cleared before CheckAll_OnSave runs, and
            ' whatever it holds afterwards is stored in Geometriefehler. Documents without a file
            ' name skip the check.
            If Not cad44instance.isEmpty(DocumentObjectOut.FullFileName) Then
                sGeometryErrors = ""
                CheckAll_OnSave(DocumentObjectOut, sTargetFile, sDerivateChar)
                oCAD44Props.Item("Geometriefehler").Value = sGeometryErrors
            End If

            cad44instance.sDebugPlace = "END IF"
            bAddID = True
            ' The user-defined set is scanned for ALTEREL-ID. If none is found, the property is
            ' added with the current user name as its value.
            For Each oProperty In oUserDefinedOut
                If cad44instance.areEqual("ALTEREL-ID", oProperty.Name) Then bAddID = False
            Next
            cad44instance.sDebugPlace = "Determine ALTEREL-ID " & CStr(bAddID)
            If bAddID Then
                oUserDefinedOut.Add(System.Environment.UserName, "ALTEREL-ID")
            Else
                ' A present but blank ALTEREL-ID is filled only when the ALTEREL set is not itself the
                ' user-defined set.
                If cad44instance.isEmpty(oUserDefinedOut.Item("ALTEREL-ID").Value.ToString().TrimStart(" "c)) Then
                    If cad44instance.areNotEqual(cad44instance.sCAD44PropertySet, "Inventor User Defined Properties") Then oUserDefinedOut.Item("ALTEREL-ID").Value = System.Environment.UserName
                End If
            End If

            ' iStep records which of the three writes was reached, so the error message can name
            ' it. Only a value equal to "default" after trimming leading spaces is changed, and
            ' Replace then swaps every occurrence of "default" for the user name. An empty Vendor
            ' gets the user name.
            iStep = 0
            Try
                If cad44instance.areEqual(oTrackingIn.Item("Catalog Web Link").Value.ToString().TrimStart(" "c), "default") Then oTrackingOut.Item("Catalog Web Link").Value = Replace(CStr(oTrackingIn.Item("Catalog Web Link").Value), "default", System.Environment.UserName)
                iStep = 1
                If cad44instance.areEqual(oTrackingIn.Item("Cost Center").Value.ToString().TrimStart(" "c), "default") Then oTrackingOut.Item("Cost Center").Value = Replace(CStr(oTrackingIn.Item("Cost Center").Value), "default", System.Environment.UserName)
                iStep = 2
                If cad44instance.isEmpty(oTrackingIn.Item("Vendor").Value.ToString().TrimStart(" "c)) Then oTrackingOut.Item("Vendor").Value = System.Environment.UserName
                cad44instance.sDebugPlace = "END"
            Catch ex As Exception
                cad44instance.ExecptionMesageBox("SAVE(Write visible data " & CStr(iStep) & ") " & DocumentObjectIn.FullFileName & vbCrLf & vbCrLf & ex.ToString(), "NIA")
            End Try
        End Sub

        Private Sub SetOrigins(psFile As String, psProperty As String, psValue As String)
            ' The first value stored for a key wins, and later calls for the same key are ignored.
            ' Keys join the file path, a hyphen and the property name, as in "C:\a.ipt-Ursprung".
            If Not cOrigins.Contains(psFile & "-" & psProperty) Then cOrigins.Add(psValue, psFile & "-" & psProperty)
        End Sub

        Private Sub GetOrigins(psFile As String, psProperty As String, ByRef psValue As String)
            ' psValue is replaced only when the key exists; otherwise the caller's value stays
            ' untouched.
            If cOrigins.Contains(psFile & "-" & psProperty) Then psValue = CStr(cOrigins(psFile & "-" & psProperty))
        End Sub
    End Class
End Namespace
