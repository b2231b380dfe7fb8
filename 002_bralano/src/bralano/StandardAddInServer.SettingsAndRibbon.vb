' Checks that a document and the active design project meet the rules configured in cad44instance,
' and builds the add-in's ribbon and classic toolbar entries. TemplateSettingsOK inspects the
' document's property sets and template name, and calls isTemplateWithElements to compare
' browser-tree counts against fixed expectations. ApplicationAndProjectSettingsOK verifies the
' user name, project, paths, libraries and workgroup paths. When a forced rule fails, either check
' closes the document through StopThis or StopThisAfterMsgbox and returns False; a soft failure
' only shows a message or appends a code to sGeometryErrors. Project results are cached in
' sLastProject, bActualProjectOK and bExtendedProjectChecksPassed, so repeated calls for the same
' project skip most of the work.
Imports Inventor
Imports System.Windows.Forms
Imports System.Drawing

Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

#Region "AssemblyFunctions"
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can react to its events. The same definition
    ''' object can sit on several panels: CheckConstElems below is added to both the assembly panel
    ''' and the part panel.
    ''' </summary>
    Private WithEvents m_CAD44buttonCheckAll As ButtonDefinition
    Private WithEvents m_CAD44buttonCheckConstElems As ButtonDefinition
#End Region


#Region "PartFunctions"
#End Region

#Region "DrawingFunctions"
    ''' <summary>
    ''' This button is placed only on the ZeroDoc panel, and only in admin mode.
    ''' </summary>
    Private WithEvents m_CAD44buttonConvertFiles As ButtonDefinition
#End Region

    ''' <summary>
    ''' Returns True when the active document's model browser holds more top-level nodes, or more
    ''' nodes in a named folder, than an empty template of that document type would. It returns
    ''' False for any document that is not the active one, because all browser data is read from
    ''' ActiveDocument.
    ''' </summary>
    Private Function isTemplateWithElements(ByRef DocumentObject As _Document) As Boolean
        cad44instance.sDebugPlace = "isTemplateWithElements"

        Dim oDesignTrackingProperties As PropertySet = DocumentObject.PropertySets("Design Tracking Properties")
        ' The pane name comes from GetText, so the comparison below follows the configured
        ' language.
        Dim sBrowserName As String = cad44instance.GetText("Model", "Modell", "", "", "")

        Dim iMaxCount, iMaxBrowserNodes As Integer
        Dim sFolder2Check As String = ""
        cad44instance.sDebugPlace = "isTemplateWithElements 1"
        ' Documents other than the active one are never judged, since the browser panes read below
        ' belong to the active document.
        If m_inventorApplication.ActiveDocument.FullFileName <> DocumentObject.FullFileName Then
            cad44instance.sDebugPlace = "isTemplateWithElements 1 Return"
            Return False
        End If
        cad44instance.sDebugPlace = "isTemplateWithElements 2"
        Select Case m_inventorApplication.ActiveDocument.DocumentType

            Case DocumentTypeEnum.kPartDocumentObject
                cad44instance.sDebugPlace = "isTemplateWithElements 3"
                ' Only the two listed part subtypes are checked; any other part subtype counts as
                ' "not a filled template" and returns False.
                Select Case m_inventorApplication.ActiveDocument.DocumentSubType.DocumentSubTypeID

                    Case "{4D29B490-49B2-11D0-93C3-7E0706000000}"
                        ' iMaxCount is the expected number of top-level browser nodes.
                        ' iMaxBrowserNodes is the expected child count of the folder named
                        ' sFolder2Check, and 0 means the folder is not inspected.
                        iMaxCount = 6
                        iMaxBrowserNodes = 0
                        sFolder2Check = ""
                    Case "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"
                        iMaxCount = 1
                        iMaxBrowserNodes = 6
                        sFolder2Check = cad44instance.GetText("Folded_Model", "Gefaltetes Modell", "", "", "")
                    Case Else
                        Return False
                End Select
            Case DocumentTypeEnum.kAssemblyDocumentObject
                cad44instance.sDebugPlace = "isTemplateWithElements 5"
                'To find a Templatefolder in the assembly Enviroment would only make sance if there is another template than an empty Assembly
                cad44instance.sDebugPlace = "isTemplateWithElements 6"
                cad44instance.sDebugPlace = "isTemplateWithElements 7"
                iMaxCount = 6
                iMaxBrowserNodes = 0
                sFolder2Check = ""
            Case DocumentTypeEnum.kDrawingDocumentObject
                iMaxCount = 2
                iMaxBrowserNodes = 2
                ' For drawings the folder label is a fixed literal rather than a GetText result,
                ' so it only matches that exact sheet label.
                sFolder2Check = "Blatt 1"
            Case DocumentTypeEnum.kPresentationDocumentObject
                ' A presentation is treated as empty only when its model pane has no top-level
                ' nodes at all.
                iMaxCount = 0
                iMaxBrowserNodes = 0
                sFolder2Check = ""
            Case Else
                Return False
        End Select
        Dim iBrowserPanes As Integer = m_inventorApplication.ActiveDocument.BrowserPanes.Count

        ' Browser panes are 1-based collections. Only the pane whose name matches sBrowserName is
        ' examined.
        For iBroPane As Integer = 1 To iBrowserPanes
            If cad44instance.areEqual(m_inventorApplication.ActiveDocument.BrowserPanes(iBroPane).Name, sBrowserName) Then
                ' Any deviation in the top-level node count, more or fewer, is reported as a
                ' template with elements. For example, a drawing whose pane shows 3 top nodes
                ' instead of 2 returns True immediately.
                If Not (m_inventorApplication.ActiveDocument.BrowserPanes(iBroPane).TopNode.BrowserNodes.Count = iMaxCount) Then
                    Return True
                Else
                    ' When the counts match and no folder check is configured, the template is
                    ' taken as empty.
                    If iMaxBrowserNodes = 0 Then
                        Return False
                    End If
                    For Each oBNode As BrowserNode In m_inventorApplication.ActiveDocument.BrowserPanes(iBroPane).TopNode.BrowserNodes
                        If cad44instance.areEqual(oBNode.BrowserNodeDefinition.Label, sFolder2Check) Then
                            ' For example, a drawing with 2 top nodes and a sheet folder holding 3
                            ' children returns True, while exactly 2 children returns False.
                            If oBNode.BrowserNodes.Count = iMaxBrowserNodes Then
                                Return False
                            Else
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' Reached when no pane matches the localized name, or the configured folder label is not
        ' found.
        Return False
    End Function

    ''' <summary>
    ''' Wraps StopThis and first shows an extra "cannot be ignored" message when piOptional is 1, 4,
    ''' 5 or 6. The check functions pass the message-box result as piOptional, so that extra notice
    ''' depends on which button the previous message returned.
    ''' </summary>
    Private Sub StopThisAfterMsgbox(ByVal pDocumentObject As _Document,
                         Optional ByVal piOptional As Integer = 0,
                         Optional ByVal pbQuit As Boolean = False)
        If piOptional = 1 Or piOptional = 4 Or piOptional = 5 Or piOptional = 6 Then cad44instance.CAD44MessageBox(cad44instance.GetText("Last_Checked_Forced", "Der vorangegangene Fehler kann nicht ignoriert werden", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        StopThis(pDocumentObject, pbQuit)
    End Sub

    ''' <summary>
    ''' Closes the document with SkipSave set to True, so its unsaved changes are discarded. Quits
    ''' the host application when bQuit is set.
    ''' </summary>
    Private Sub StopThis(ByVal DocumentObject As _Document, Optional ByVal bQuit As Boolean = False)
        DirectCast(DocumentObject, Document).Close(True)
        If bQuit Then m_inventorApplication.Quit()
    End Sub

    ''' <summary>
    ''' Validates a document's template data and returns False only after closing the document for a
    ''' forced rule. A Nothing document and content-library components pass immediately. Otherwise
    ''' it runs three checks in order: the Startzahl/empty-template check, the templates-path check
    ''' and the template-name check. Soft failures add "ET;" or "WT;" to sGeometryErrors.
    ''' </summary>
    Private Function TemplateSettingsOK(ByVal DocumentObject As _Document) As Boolean
        If DocumentObject Is Nothing Then Return True
        Dim oPropertySets As PropertySets = DocumentObject.PropertySets

        Dim oPropertySet As PropertySet

        cad44instance.sDebugPlace = "CheckProjectSettingsOK sub"

        ' A document that carries the content library component property set is accepted without
        ' any further checks.
        For Each oPropertySet In oPropertySets
            If cad44instance.areEqual(oPropertySet.Name, "Content Library Component Properties") Then Return True
        Next

        ' The add-in's own property set must exist here. Its Startzahl, CAD44ID and Vorlagenname
        ' entries are read or written below.
        Dim oCAD44PropertySet As PropertySet = DocumentObject.PropertySets(cad44instance.sCAD44PropertySet)
        Dim Test As String = oCAD44PropertySet("Startzahl").Value

        ' A Startzahl of "-1" marks the document for the empty-template check. Any other value is
        ' reset to 0, and CAD44ID is set to "default".
        If cad44instance.areEqual(oCAD44PropertySet("Startzahl").Value, "-1") Then
            cad44instance.sDebugPlace = "StartValue <> -2 "
            If cad44instance.bCheckEmptyTemplates Then
                ' The "ET" exception list can exempt this file path from the empty-template check.
                If Not isException(DocumentObject.FullFileName, "ET") Then
                    If isTemplateWithElements(DocumentObject) Then
                        cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template", "Es wurde eine falsche Norm verwendet.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                        If cad44instance.bForceEmptyTemplates Then
                            StopThis(DocumentObject)
                            Return False
                        End If
                        sGeometryErrors &= "ET" & ";"
                    End If
                End If
            End If
        Else
            oCAD44PropertySet("Startzahl").Value = 0
            oCAD44PropertySet("CAD44ID").Value = "default"
        End If

        ' The admin project is exempt. Column 6 of the active project row holds the expected
        ' templates path. When that column is empty, the project's templates path must not be
        ' overridden; otherwise the two paths must match, ignoring case.
        If cad44instance.bCheckTemplatesPath And Not cad44instance.isCAD44AdminProject(GetActualProject) Then
            If cad44instance.iActiveProjectIndex > -1 Then
                Dim bTemp As Boolean = True
                If cad44instance.isEmpty(cad44instance.asProjects(cad44instance.iActiveProjectIndex, 6)) Then
                    If m_inventorApplication.DesignProjectManager.ActiveDesignProject.TemplatesPathOverridden Then bTemp = False
                Else
                    If cad44instance.areNotEqual(cad44instance.asProjects(cad44instance.iActiveProjectIndex, 6).ToLower, m_inventorApplication.DesignProjectManager.ActiveDesignProject.TemplatesPath.ToLower) Then bTemp = False
                End If

                If bTemp = False Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_Path", "Der Pfad zu den Vorlagen wurde im Projekt nicht richtig eingestellt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    If cad44instance.bForceTemplatesPath Then
                        StopThis(DocumentObject)
                        Return False
                    End If
                End If
            End If
        End If

        cad44instance.sDebugPlace = "bCheckTemplates"
        If cad44instance.bCheckTemplates Then
            Dim iTIndex As Integer
            Dim sTemplate As String = ""
            Try
                ' The template name is lowercased before the lookup, so asTemplates is searched
                ' with lowercase text. If reading the property throws, iTIndex becomes -2 to tell
                ' that error apart from "not listed" (-1).
                sTemplate = oCAD44PropertySet("Vorlagenname").Value.ToLower
                iTIndex = Array.IndexOf(cad44instance.asTemplates, sTemplate)
            Catch ex As Exception
                iTIndex = -2
            End Try
            If iTIndex < 0 Then
                ' Template checks are skipped while the command named AliasWireCmd is active, and
                ' for content center files.
                If cad44instance.areNotEqual(m_inventorApplication.CommandManager.ActiveCommand, "AliasWireCmd") And Not (isContentCenterFile(DocumentObject)) Then
                    ' This branch handles a document that is not the active one. It can be
                    ' exempted by its own path under "WT", or by the active document's path under
                    ' "WTO".
                    If m_inventorApplication.ActiveDocument.FullFileName <> DocumentObject.FullFileName Then
                        If Not (isException(DocumentObject.FullFileName, "WT") Or isException(m_inventorApplication.ActiveDocument.FullFileName, "WTO")) Then

                            If cad44instance.isEmpty(sTemplate) Then
                                ' An empty name with index -2 means the property could not be
                                ' read. An empty name with -1 means the identifier is present but
                                ' blank.
                                If iTIndex = -2 Then
                                    cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_Error", "Fehler beim Erkennen der verwendeten Vorlage. Bitte informieren Sie den Betreuer.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                                Else
                                    cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_WithFile_Empty", "Die Kennung der Vorlage fehlt. Bitte erstellen Sie die Vorlage erneut und wiederholen diesen Schritt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                                End If
                            Else
                                cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_WithFile",
                                                        "Es wurde vergessen für " & DocumentObject.FullFileName & " die Vorlage entsprechend ALTEREL auszuwählen. Stattdessen wurde die die Vorlage " & sTemplate & " ausgewählt. Bitte diesen Schritt wiederholen.",
                                                        DocumentObject.FullFileName, sTemplate, ""),
                                                        0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                            End If
                            If cad44instance.bForceTemplates Then
                                StopThis(DocumentObject)
                                Return False
                            End If
                            sGeometryErrors &= "WT" & ";"
                        End If
                    Else
                        ' This branch handles the active document itself; only the "WT" exception
                        ' on its path applies.
                        If Not isException(m_inventorApplication.ActiveDocument.FullFileName, "WT") Then
                            If cad44instance.isEmpty(sTemplate) Then
                                If iTIndex = -2 Then
                                    cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_WithOutFile_Error", "Fehler beim Erkennen der verwendeten Vorlage. Bitte informieren Sie den Betreuer.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                                Else
                                    cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_WithOutFile_Empty", "Die Kennung der Vorlage fehlt. Bitte erstellen Sie die Vorlage erneut.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                                    ' Only in this branch does an empty identifier, combined with
                                    ' bForceAuthorIDDefault, stop the document. Passing 1 makes
                                    ' StopThisAfterMsgbox show the extra "cannot be ignored"
                                    ' message first.
                                    If cad44instance.bForceAuthorIDDefault Then
                                        StopThisAfterMsgbox(DocumentObject, 1)
                                        Return False
                                    End If
                                End If
                            Else
                                cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_WithOutFile", "Es wurde die Vorlage " & sTemplate & " entgegen der ALTEREL-Vorgabe ausgewählt. Bitte Datei schließen und diesen Schritt wiederholen.", sTemplate, "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                            End If
                            If cad44instance.bForceTemplates Then
                                StopThis(DocumentObject)
                                Return False
                            End If
                            sGeometryErrors &= "WT" & ";"
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates the user, the project and the project settings, and returns False only after
    ''' closing the document. The admin project always passes. When the project is unchanged and
    ''' both cached flags are True, it returns at once. A project change reloads the design
    ''' parameters and clears bExtendedProjectChecksPassed. bActualProjectOK starts True on each run
    ''' and is cleared by any failed check.
    ''' </summary>
    Private Function ApplicationAndProjectSettingsOK(ByVal DocumentObject As _Document) As Boolean
        Dim sActualProject As String = GetActualProject()
        Dim sApplicationOptionPath, sProjectWorkSpacePath As String
        Dim iCounter, iTest As Integer
        Dim sTemp1, sTemp2 As String
        'Ist das Projekt das Admin-Projekt, dann keine weiteren Prüfungen
        If cad44instance.isCAD44AdminProject(sActualProject) Then Return True

        ' The workspace path is used as the prefix for the project file, the content center path
        ' and the Service44 folder.
        sApplicationOptionPath = GetWorkSpacePath()

        'Die Prüfungen müssen nicht mehr durchgeführt werden, solange nicht weitergearbeitet wird.
        If cad44instance.areEqual(sLastProject, sActualProject) Then
            If bActualProjectOK And bExtendedProjectChecksPassed Then
                Return True
            End If
        Else
            sLastProject = sActualProject
            cad44instance.GetDesignParameterValues(sActualProject)
            bExtendedProjectChecksPassed = False
        End If

        bActualProjectOK = True

        If cad44instance.bCheckInventorUser Then
            If Not cad44instance.areEqual(cad44instance.sFirstName.ToLower, m_inventorApplication.UserName.ToLower) Then
                bActualProjectOK = False
                ' The release is compared as text, so the user-name message is shown only for
                ' releases that sort before "2020"; in other cases only bActualProjectOK is
                ' cleared.
                If cad44instance.sInventorRelease < "2020" Then
                    iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Inventor_User",
                                             "Der Benutzername " & m_inventorApplication.UserName & " in den Anwendungsoptionen ist falsch.",
                                            m_inventorApplication.UserName, "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                    ' A forced rule stops the document, and so does a message-box result of 2.
                    ' That result is also passed on as piOptional.
                    If cad44instance.bForceInventorUser Or iTest = 2 Then
                        StopThisAfterMsgbox(DocumentObject, iTest)
                        Return False
                    End If
                End If
            End If
        End If

        If cad44instance.isNotCAD44Project(sActualProject) Then
            bActualProjectOK = False
            iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Choose_Right_Project",
                                     "Der Projektname " & GetActualProject() & " ist in ALTEREL nicht vorgesehen",
                                     GetActualProject(), "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
            If cad44instance.bForceProject Or iTest = 2 Then
                StopThisAfterMsgbox(DocumentObject, iTest)
                Return False
            End If
        Else
            ' The project path is checked only when the project name itself is known.
            If Not isCAD44ProjectPath() Then
                bActualProjectOK = False
                iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Choose_Right_Project_Path",
                                 "Der Projektpfad  " & GetWorkSpacePath() & " ist für " & GetActualProject() & " in ALTEREL nicht vorgesehen",
                                 GetWorkSpacePath(), GetActualProject(), ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                If cad44instance.bForceProjectPath Or iTest = 2 Then
                    StopThisAfterMsgbox(DocumentObject, iTest)
                    Return False
                End If
            End If
        End If

        If cad44instance.bCheckOldversions Then
            Try
                ' Any value other than -1 fails this check. The Try with an empty Catch treats an
                ' API error as a pass.
                If Not m_inventorApplication.DesignProjectManager.ActiveDesignProject.OldVersionsToKeep = -1 Then
                    bActualProjectOK = False
                    iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Not_All_Oldversions", "Es werden nicht alle alten Versionen behalten.", "", "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                    If cad44instance.bForceOldversions Or iTest = 2 Then
                        StopThisAfterMsgbox(DocumentObject, iTest)
                        Return False
                    End If
                End If
            Catch
            End Try
        End If

        If cad44instance.bCheckStyles Then
            Try
                If m_inventorApplication.DesignProjectManager.ActiveDesignProject.StylesLibraryAccess = StylesLibraryAccessEnum.kReadOnlyStylesLibraryAccess Then
                    bActualProjectOK = False
                    iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Style_Library_Not_Writable", "Einstellung der Verwendung der Stilbibliothek steht auf 'Schreibgeschützt'", "", "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                    If cad44instance.bForceStyles Or iTest = 2 Then
                        StopThisAfterMsgbox(DocumentObject, iTest)
                        Return False
                    End If
                End If
            Catch
            End Try

            If cad44instance.iActiveProjectIndex > -1 Then
                ' Column 4 of the active project row names the required appearance library;
                ' "none", in any case, disables this check.
                sTemp1 = cad44instance.asProjects(cad44instance.iActiveProjectIndex, 4).ToLower
                If cad44instance.areNotEqual(sTemp1, "None".ToLower) Then
                    Try
                        ' bEntryFound starts True and is cleared once a configured library
                        ' matches, so it stays True only when none of the project's appearance
                        ' libraries matches.
                        Dim bEntryFound As Boolean = True
                        For iCounter = 1 To m_inventorApplication.DesignProjectManager.ActiveDesignProject.AppearanceLibraries.Count
                            ' The expected file is column 4 of the project table, which ALTEREL's
                            ' loader has already made a full path; compared in lowercase.
                            If cad44instance.areEqual(m_inventorApplication.DesignProjectManager.ActiveDesignProject.AppearanceLibraries(iCounter).LibraryFilename.ToLower, sTemp1) Then
                                bEntryFound = False
                                If Not cad44instance.areEqual(m_inventorApplication.DesignProjectManager.ActiveDesignProject.ActiveAppearanceLibrary.LibraryFilename.ToLower, sTemp1) Then
                                    bActualProjectOK = False
                                    iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Style_Library_Not_Active_IV",
                                                   "Die Darstellungsbibliothek " & sTemp1 & " ist nicht aktiv", sTemp1, "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                                    If cad44instance.bForceStyles Or iTest = 2 Then
                                        StopThisAfterMsgbox(DocumentObject, iTest)
                                        Return False
                                    End If
                                End If
                                ' Only the first matching library is examined.
                                Exit For
                            End If
                        Next
                        If bEntryFound Then
                            bActualProjectOK = False
                            iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Style_Library_Not_Found_IV",
                                           "Die Darstellungsbibliothek " & sTemp1 & " wurde für das Projekt nicht eingetragen.", sTemp1, "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                            If cad44instance.bForceStyles Or iTest = 2 Then
                                StopThisAfterMsgbox(DocumentObject, iTest)
                                Return False
                            End If
                        End If
                    Catch
                    End Try
                End If
            End If
        End If

        If cad44instance.bCheckTemplatesPath Then
            Dim bTemp As Boolean = True
            ' This repeats the templates-path rule from TemplateSettingsOK for the project, and
            ' also clears bActualProjectOK. Without an active project row, bTemp stays True and no
            ' message appears.
            If cad44instance.iActiveProjectIndex > -1 AndAlso cad44instance.isEmpty(cad44instance.asProjects(cad44instance.iActiveProjectIndex, 6)) Then
                If m_inventorApplication.DesignProjectManager.ActiveDesignProject.TemplatesPathOverridden Then bTemp = False : bActualProjectOK = False
            Else
                If cad44instance.iActiveProjectIndex > -1 Then
                    If cad44instance.areNotEqual(cad44instance.asProjects(cad44instance.iActiveProjectIndex, 6).ToLower, m_inventorApplication.DesignProjectManager.ActiveDesignProject.TemplatesPath.ToLower) Then
                        bActualProjectOK = False
                        bTemp = False
                    End If
                End If
            End If

            If bTemp = False Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_Template_Path", "Der Pfad zu den Vorlagen wurde im Projekt nicht richtig eingestellt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                If cad44instance.bForceTemplatesPath Then
                    StopThis(DocumentObject)
                    Return False
                End If
            End If
        End If

        ' The checks below run only once per project until one of them fails, because they set
        ' bExtendedProjectChecksPassed to True before starting.
        If bExtendedProjectChecksPassed Then Return True
        sProjectWorkSpacePath = cad44instance.GetProjectWorkGroupPaths(sActualProject)
        bExtendedProjectChecksPassed = True
        If cad44instance.isNotEmpty(sProjectWorkSpacePath) Then
            ' Entries are separated by ":". Entry 0 is a file that must exist under the workspace
            ' path; later entries are workgroup paths written as "name$path" or just "name". For
            ' example, "p.ipj:lib$.\x:std" yields the pairs ("lib", ".\x") and ("std", ".\std").
            Dim CAD44Entries() As String = sProjectWorkSpacePath.Split(":")
            If My.Computer.FileSystem.FileExists(sApplicationOptionPath & CAD44Entries(0)) Then
                If cad44instance.bCheckContentCenterPath Then
                    ' The expected path is the workspace path plus sContentCenterPath with ".\"
                    ' removed and a trailing backslash added. For example, the prefix "W\" and
                    ' ".\cc" give "W\cc\", which is compared with the project's path ignoring
                    ' case.
                    Dim sExpectedContentCenterPath As String = sApplicationOptionPath & cad44instance.sContentCenterPath.Replace(".\", "")
                    If Not sExpectedContentCenterPath.EndsWith("\") Then sExpectedContentCenterPath &= "\"
                    If Not cad44instance.areEqual(sExpectedContentCenterPath.ToLower, m_inventorApplication.DesignProjectManager.ActiveDesignProject.ContentCenterPath.ToLower) Then
                        bActualProjectOK = False
                        ' Clearing this flag makes the extended checks run again on the next call.
                        bExtendedProjectChecksPassed = False
                        iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Wrong_ContenCenter_Path", "Der Pfad für die Speicherung von Dateien aus dem ContentCenter wurde im Projekt nicht richtig eingestellt.", "", "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                        If cad44instance.bForceContentCenterPath Or iTest = 2 Then
                            StopThisAfterMsgbox(DocumentObject, iTest)
                            Return False
                        End If
                    End If
                End If
                If cad44instance.bCheckWorkGroupPaths Then
                    For iCounter = 1 To CAD44Entries.GetUpperBound(0)
                        Dim CAD44SubEntries() As String = CAD44Entries(iCounter).Split("$")
                        sTemp1 = CAD44SubEntries(0).ToLower
                        If CAD44SubEntries.GetUpperBound(0) > 0 Then
                            sTemp2 = CAD44SubEntries(1).ToLower
                        Else
                            ' An entry without "$" defaults its path to ".\" followed by its name.
                            sTemp2 = ".\" & sTemp1
                        End If
                        If WorkgroupPathMissing(m_inventorApplication.DesignProjectManager.ActiveDesignProject.WorkgroupPaths, sTemp1, sTemp2) Then
                            bActualProjectOK = False
                            bExtendedProjectChecksPassed = False
                            iTest = cad44instance.CAD44MessageBox(cad44instance.GetText("Missing_Workgroup_Path", "Der Arbeitsgruppen-Suchpfad " & CAD44SubEntries(0) & " fehlt oder ist falsch", CAD44SubEntries(0), "", ""), 0, 0, "center", "center", 0, 0, "block", 1, "", "", "", -1, "")
                            If cad44instance.bForceWorkGroupPaths Or iTest = 2 Then
                                StopThisAfterMsgbox(DocumentObject, iTest)
                                Return False
                            End If
                        End If
                    Next
                End If
            End If
        End If


        ' Runs on every call that gets this far, whatever the earlier results. It records this
        ' user as a partner in Service44\Partner<number>.ini under the workspace, creating the
        ' folder when missing.
        If cad44instance.isOtherPartnerPossible(sActualProject) Then
            Dim sPartnerNumber As String = cad44instance.OtherPartner(sActualProject)
            Dim sServicePath As String = sApplicationOptionPath & "Service44" & "\"
            If Not My.Computer.FileSystem.DirectoryExists(sServicePath) Then My.Computer.FileSystem.CreateDirectory(sServicePath)
            Dim sPartnerFile As String = sServicePath & "Partner" & sPartnerNumber & ".ini"
            cad44instance.INI_WriteValue("Partner", "Partner", cad44instance.CourseID("", "", "", "", ""), sPartnerFile)
            cad44instance.INI_WriteValue("Partner", "PartnerNumber", sPartnerNumber, sPartnerFile)
            cad44instance.INI_WriteValue("Partner", "Vorname", cad44instance.sFirstName, sPartnerFile)
            '15.04.13 added
            Dim sGroupFile As String = sServicePath & "Group.ini"
            ' Group.ini keeps the display version written by the first member. A later mismatch
            ' only shows a warning and never stops the document.
            Dim sGroupInventorVersion As String = cad44instance.INI_ReadValue("Group", "GroupInventorVersion", "", sGroupFile)
            If cad44instance.isEmpty(sGroupInventorVersion) Then
                cad44instance.INI_WriteValue("Group", "GroupInventorVersion", m_inventorApplication.SoftwareVersion.DisplayVersion, sGroupFile)
            Else
                If Not cad44instance.areEqual(sGroupInventorVersion, m_inventorApplication.SoftwareVersion.DisplayVersion) Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("Group_Not_Using_Same_Inventor_Version",
                                   "Nicht alle Mitglieder der Gruppe verwenden die gleiche Inventor-Version" & vbCrLf & vbCrLf &
                                   "Dies ist für eine Durchführung des ALTEREL-Kurses nicht möglich.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End If
            End If
        End If


        Return True
    End Function

    ''' <summary>
    ''' Collects the internal name and description of every control definition into one text and
    ''' shows it in a single message box.
    ''' </summary>
    Public Sub FindCommandByInternalName(ByVal app As Inventor.Application, ByVal CommName As String)

        Dim cdefs As Inventor.ControlDefinitions
        Dim cdef As Inventor.ControlDefinition
        Dim sOutput As String = ""
        cdefs = app.CommandManager.ControlDefinitions

        For Each cdef In cdefs
            sOutput = sOutput &
            "[Internal Name]" & cdef.InternalName &
            " [Description]" & cdef.DescriptionText & vbCrLf
        Next

        cad44instance.CAD44MessageBox(sOutput, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")

    End Sub

    ''' <summary>
    ''' Adds a "CAD44Panel" to the Inspect tab of the Assembly and Part ribbons, and to a start tab
    ''' of the ZeroDoc ribbon. Regular buttons use large icons; admin-only buttons are added with
    ''' small icons.
    ''' </summary>
    Private Sub CreateOrUpdateRibbonUserInterface()
        Dim oUserInterfaceManager As UserInterfaceManager = m_inventorApplication.UserInterfaceManager

        Dim oAssemblyRibbon As Ribbon = oUserInterfaceManager.Ribbons("Assembly")
        Dim oAssemblyInspectTab As RibbonTab = oAssemblyRibbon.RibbonTabs("id_TabInspect")
        Dim oAssemblyPanel As RibbonPanel = oAssemblyInspectTab.RibbonPanels.Add(cad44instance.GetText("CAD_Inspections", "ALTEREL Prüfungen", "", "", ""), "CAD44Panel", m_ClientID, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonCheckAll, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonCheckComponents, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonCheckConstElems, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonCheckConstraints, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonCheckFolders, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonListConstraints, True, True, "", False)
        oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonRequiredConstraints, True, True, "", False)
        If cad44instance.bAdminMode Then
            oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonWriteComponents, False, True, "", False)
            oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonWriteConstElems, False, True, "", False)
            oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonWriteConstraints, False, True, "", False)
            oAssemblyPanel.CommandControls.AddButton(m_CAD44buttonHelp, False, True, "", False)
        End If

        Dim oPartRibbon As Ribbon = oUserInterfaceManager.Ribbons("Part")
        Dim oPartInspectTab As RibbonTab = oPartRibbon.RibbonTabs("id_TabInspect")
        Dim oPartPanel As RibbonPanel = oPartInspectTab.RibbonPanels.Add(cad44instance.GetText("CAD_Inspections", "ALTEREL Prüfungen", "", "", ""), "CAD44Panel", m_ClientID, "", False)
        oPartPanel.CommandControls.AddButton(m_CAD44buttonCheckConstElems, True, True, "", False)
        If cad44instance.bAdminMode Then
            oPartPanel.CommandControls.AddButton(m_CAD44buttonWriteConstElems, False, True, "", False)
            oPartPanel.CommandControls.AddButton(m_CAD44buttonBoundingBox, False, True, "", False)
            oPartPanel.CommandControls.AddButton(m_CAD44buttonHelp, False, True, "", False)
        End If

        Dim oZeroDocRibbon As Ribbon = oUserInterfaceManager.Ribbons("ZeroDoc")
        Dim oZeroDocTab As RibbonTab
        Dim sTabName As String = ""
        ' The first tab is the fallback; "id_TabTools" replaces it, and "id_GetStarted" wins at
        ' once and ends the search. The message below appears only when the ribbon has no tabs.
        For iTab As Integer = 1 To oZeroDocRibbon.RibbonTabs.Count
            If cad44instance.isEmpty(sTabName) Then sTabName = oZeroDocRibbon.RibbonTabs(iTab).InternalName
            If cad44instance.areEqual("id_GetStarted", oZeroDocRibbon.RibbonTabs(iTab).InternalName) Then
                sTabName = oZeroDocRibbon.RibbonTabs(iTab).InternalName
                Exit For
            End If
            If cad44instance.areEqual("id_TabTools", oZeroDocRibbon.RibbonTabs(iTab).InternalName) Then sTabName = oZeroDocRibbon.RibbonTabs(iTab).InternalName
        Next
        If cad44instance.isEmpty(sTabName) Then
            cad44instance.CAD44MessageBox(cad44instance.GetText("No_Start_TAB_Found", "No startup ribbob tab found. No Help-Page available", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        Else
            oZeroDocTab = oZeroDocRibbon.RibbonTabs(sTabName)
            Dim oZeroDocPanel As RibbonPanel = oZeroDocTab.RibbonPanels.Add(cad44instance.GetText("CAD_Inspections", "ALTEREL Prüfungen", "", "", ""), "CAD44Panel", m_ClientID, "", False)
            oZeroDocPanel.CommandControls.AddButton(m_CAD44buttonHelp, True, True, "", False)
            If cad44instance.bAdminMode Then oZeroDocPanel.CommandControls.AddButton(m_CAD44buttonConvertFiles, True, True, "", False)
        End If
        cad44instance.DebugMsgBox("End of CreateOrUpdateRibbonUserInterface", 7)
    End Sub

    ''' <summary>
    ''' Puts the constraint and folder check buttons on the assembly environment's default panel
    ''' bar, plus the write-constraints button in admin mode.
    ''' </summary>
    Private Sub CreateClassicInterface()
        Dim oUserInterfaceManager As UserInterfaceManager = m_inventorApplication.UserInterfaceManager
        Dim oAssemblyEnvironment As Inventor.Environment = oUserInterfaceManager.Environments("AMxAssemblyEnvironment")
        Dim oPanelBar As CommandBar = oAssemblyEnvironment.PanelBar.DefaultCommandBar
        oPanelBar.Controls.AddButton(m_CAD44buttonCheckConstraints, 0)
        oPanelBar.Controls.AddButton(m_CAD44buttonCheckFolders, 0)
        If cad44instance.bAdminMode Then oPanelBar.Controls.AddButton(m_CAD44buttonWriteConstraints, 0)
    End Sub

    ''' <summary>
    ''' Builds "name:units:expression:value:exposed" entries for user parameters and renamed model
    ''' parameters, joined by ";". Each new entry is put in front, so the result is in reverse
    ''' order: parameters A then B give "B...;A...".
    ''' </summary>
    Private Function GetUserParameter(ByVal poParameters As Parameters) As String
        Dim sResult As String = ""
        For iParameter As Integer = 1 To poParameters.Count
            If poParameters(iParameter).ParameterType = ParameterTypeEnum.kUserParameter Or isNamedParameter(poParameters(iParameter)) Then
                If Not cad44instance.isEmpty(sResult) Then sResult = ";" & sResult
                sResult = poParameters(iParameter).Name & ":" & poParameters(iParameter).Units & ":" & cad44instance.ReduceExpression(poParameters(iParameter).Expression) & ":" & poParameters(iParameter).Value & ":" & poParameters(iParameter).ExposedAsProperty & sResult
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' A model parameter counts as named unless its name is "d" followed by text that
    ''' Integer.TryParse accepts. So "d12" returns False, while "depth" and a bare "d" return True.
    ''' Any other parameter type returns False.
    ''' </summary>
    Private Function isNamedParameter(ByVal poParameter As Parameter) As Boolean
        If Not poParameter.ParameterType = ParameterTypeEnum.kModelParameter Then Return False
        If poParameter.Name.StartsWith("d") Then
            Dim iNumber As Integer
            If Integer.TryParse(Mid(poParameter.Name, 2), iNumber) Then Return False
        End If
        Return True
    End Function
End Class
End Namespace
