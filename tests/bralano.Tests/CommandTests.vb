Imports Inventor

''' <summary>
''' The add-in's other commands from their buttons through the stand-in's Execute on the fixture's
''' assembly Platten.iam (List/Required constraints, Check folders, the three Write commands,
''' Bounding box, Convert files, Help), then the rules they rest on. Each test starts the add-in
''' from copies of the shipped settings in the fixture's folder (the Write commands write there).
''' The admin commands sit behind bAdminMode: a test sets it after the start (Admin()).
''' </summary>
Public Class CommandTests
    Inherits AssemblyTests

    ''' <summary>Start with the folder home\Service44 made first.</summary>
    Protected Overrides Sub Start()
        ' Made before MyBase.Start so the folder exists during the start; CreateDirectory leaves
        ' an existing folder as it is.
        IO.Directory.CreateDirectory(oHost.sRoot & "/home/Service44")
        MyBase.Start()
    End Sub

    ''' <summary>
    ''' Admin mode stays in force: nothing in the settings or the stand-in makes it true. The admin
    ''' commands are tested from behind the check: after the start, cad44instance.bAdminMode is set
    ''' on the add-in's library instance, reached by reflection (its private field) in Start.
    ''' </summary>
    Private Sub Admin()
        oCad44.bAdminMode = True
    End Sub

    ''' <summary>The entries of a section of the (copied) ALTEREL.ini, "key=value" (INI_ReadSection keeps each one's closing NUL).</summary>
    Private Function Section(psSection As String) As String()
        ' Empty entries are dropped and each trailing NUL is cut. For example,
        ' "Component002=platte#2;part;;;;" followed by NUL becomes the plain string. The section's
        ' order is kept, so callers compare ordered arrays.
        Return oCad44.INI_ReadSection(psSection, oCad44.sGeneralIniFile).Where(Function(s) s <> "").Select(Function(s) s.TrimEnd(ChrW(0))).ToArray()
    End Function

    ''' <summary>The tab titles of the open list dialog titled psTitle, which is then closed.</summary>
    Private Function ListTabs(psTitle As String) As String()
        ' Single fails unless exactly one open form has this title, so the list dialog must still
        ' be open from the preceding Click.
        Dim oForm As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = psTitle)
        Dim asTabs As String() = CType(oForm.Controls.Find("ConstraintsTabControl", True).Single(), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()
        ' Closing it means a later ListTabs with the same title again finds exactly one form.
        oForm.Close()
        Return asTabs
    End Function

    <Fact>
    Public Sub ListConstraintsShowsTheUnsuppressedConstraintsOrSaysThereAreNone()
        Start()
        ' With constraints present the command opens the list form instead of a message, so Click
        ' reports nothing and the form is left for ListTabs.
        Assert.Empty(Click("UIRibbonCAD44LC"))
        Assert.Equal({"Passend:1"}, ListTabs("Liste bestehender Beziehungen"))

        ' Two empty cases give different messages: every constraint suppressed, then no constraint
        ' at all.
        oAssembly.ComponentDefinition.Constraints(1).Suppressed = True
        Assert.Equal({"Es existieren keine nicht unterdrückten Beziehungen"}, Click("UIRibbonCAD44LC"))
        oAssembly.ComponentDefinition.Constraints.Items.Clear()
        Assert.Equal({"Es existieren keine Beziehungen"}, Click("UIRibbonCAD44LC"))
    End Sub

    <Fact>
    Public Sub RequiredConstraintsShowsTheExpectedConstraintsOrSaysNoneAreRequired()
        Start()
        ' Adds a second expected flush constraint beside the entry already in the copied section,
        ' so the expected list shows two tabs numbered by position.
        oCad44.INI_WriteValue("Beziehungen:Platten.iam", "Constraint002", "fluchtend;platte#1:yz-ebene;platte#2:yz-ebene;Flush:;False;False;False;", oCad44.sGeneralIniFile)
        Assert.Empty(Click("UIRibbonCAD44RC"))
        Assert.Equal({"Beziehung 1", "Beziehung 2"}, ListTabs("Liste erwarteter Beziehungen"))

        ' An empty section counts as no required constraints.
        oCad44.INI_EmptySection("Beziehungen:Platten.iam", oCad44.sGeneralIniFile)
        Assert.Equal({"Es sind keine Beziehungen gefordert"}, Click("UIRibbonCAD44RC"))
    End Sub

    <Fact>
    Public Sub CheckFoldersSaysAllFilesBelongToTheProjectOrListsTheOthersOnly()
        Start()
        ' At first every component of the fixture's assembly lies in the project.
        Assert.Equal({"Alle Dateien gehören zum Projekt"}, Click("UIRibbonCAD44CF"))

        ' Wrapped so that dialogs raised by adding, saving or reopening are answered; Fremd.ipt is
        ' saved in sRoot, outside the workspace.
        HostFixture.AnswerDialogs(Sub()
                                      Dim oOther As Document = oHost.oApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject)
                                      oOther.FullFileName = oHost.sRoot & "\Fremd.ipt"
                                      oOther.Save()
                                      oAssembly.ComponentDefinition.Occurrences.Add(New ComponentOccurrence(oOther, "Fremd:1"))
                                      ' Reopening the assembly makes it the active document again
                                      ' for the command.
                                      oHost.oApp.Documents.Open(oAssembly.FullFileName)
                                  End Sub)
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CF")
        ' The list of outside files replaces the all-in-project message, so exactly one text is
        ' shown.
        Assert.Equal(1, asShown.Count)   'no "all OK" after the list
        Assert.Matches("(?s)nicht im Projektpfad.*Fremd\.ipt", asShown(0))

        ' With the part active the command refuses, as it handles assemblies only.
        oHost.oApp.Documents.Open(oHost.sWorkspace & "Platte.ipt")
        Assert.Equal({"Es werden nur Baugruppen behandelt."}, Click("UIRibbonCAD44CF"))
    End Sub

    <Fact>
    Public Sub WriteComponentsAndConstraintsWriteTheAssemblysReferenceDataInAdminModeOnly()
        Start()
        ' Emptied first so the check below shows that the refused commands wrote nothing.
        oCad44.INI_EmptySection("Komponenten:Platten.iam", oCad44.sGeneralIniFile)
        oCad44.INI_EmptySection("Beziehungen:Platten.iam", oCad44.sGeneralIniFile)
        Assert.Equal({"Diese Funktion steht nur im Admin-Mode zur Verfügung"}, Click("UIRibbonCAD44WCO"))
        Assert.Equal({"Diese Funktion steht nur im Admin-Mode zur Verfügung"}, Click("UIRibbonCAD44WC"))
        Assert.Empty(Section("Komponenten:Platten.iam"))

        Admin()
        ' Occurrence names are written in lower case with ':' turned into '#', so Platte:1 becomes
        ' platte#1, under keys numbered from 001.
        Assert.Equal({"Befehl erfolgreich ausgeführt"}, Click("UIRibbonCAD44WCO"))
        Assert.Equal({"Component001=platte#1;part;Grounded@(0|0|0);;;", "Component002=platte#2;part;;;;"}, Section("Komponenten:Platten.iam"))
        ' The one mate is written with both entities as component#n:plane in lower case, and with
        ' its type Mate:Opposed.
        Assert.Equal({"Befehl erfolgreich ausgeführt"}, Click("UIRibbonCAD44WC"))
        Assert.Equal({"Constraint001=passend;platte#1:xy-ebene;platte#2:xy-ebene;Mate:Opposed:;False;False;False;"}, Section("Beziehungen:Platten.iam"))
    End Sub

    ''' <summary>A saved, active document of the type with the file name in the project folder, built by pSetUp.</summary>
    Private Function NewDocument(peType As DocumentTypeEnum, psFile As String, Optional pSetUp As Action(Of Document) = Nothing) As Document
        ' oDoc is assigned inside the lambda so the document made there can be returned.
        Dim oDoc As Document = Nothing
        HostFixture.AnswerDialogs(Sub()
                                      oDoc = oHost.oApp.Documents.Add(peType)
                                      ' pSetUp runs before the name is set and the file saved, so
                                      ' its content is part of the saved document.
                                      If pSetUp IsNot Nothing Then pSetUp(oDoc)
                                      oDoc.FullFileName = oHost.sWorkspace & psFile
                                      oDoc.Save()
                                  End Sub)
        Return oDoc
    End Function

    <Fact>
    Public Sub WriteConstElemsWritesUCSWorkFeaturesAndFeatureCountOfAPartAndStopsAtADrawing()
        Start()
        Admin()
        ' Welle.ipt gets two UCS, one work point, two axes (of which Achse is owned by a feature),
        ' one plane and three features, one of them with the default name Extrusion2.
        NewDocument(DocumentTypeEnum.kPartDocumentObject, "Welle.ipt",
                    Sub(oDoc)
                        With oDoc.ComponentDefinition
                            .UserCoordinateSystems.Add(New UserCoordinateSystem With {.Name = "BKS1"})
                            .UserCoordinateSystems.Add(New UserCoordinateSystem With {.Name = "BKS2"})
                            .WorkPoints.Add(New WorkPoint With {.Name = "Mitte"})
                            .WorkAxes.Add(New WorkAxis With {.Name = "Achse", .IsOwnedByFeature = True})
                            .WorkAxes.Add(New WorkAxis With {.Name = "Drehachse"})
                            .WorkPlanes.Add(New WorkPlane With {.Name = "Schnitt"})
                            .Features.Add(New PartFeature With {.Name = "Schaft", .Type = ObjectTypeEnum.kExtrudeFeatureObject})
                            .Features.Add(New PartFeature With {.Name = "Extrusion2", .Type = ObjectTypeEnum.kExtrudeFeatureObject})
                            .Features.Add(New PartFeature With {.Name = "Fase", .Type = ObjectTypeEnum.kChamferFeatureObject})
                        End With
                    End Sub)
        Assert.Equal({"Befehl erfolgreich ausgeführt"}, Click("UIRibbonCAD44WConstElem"))
        ' UCS by position; work elements numbered over those with an identifier (points from the
        ' second, axes and planes from the fourth); features numbered over those with one, their
        ' count including all
        Assert.Equal({"UCS001=bks1;;;;;;;", "UCS002=bks2;;;;;;;", "Work001=mitte;arbeitspunkt;", "Work002=drehachse;arbeitsachse;", "Work003=schnitt;arbeitsebene;",
                      "Feat001=schaft;ExtrudeFeature;", "Feat002=fase;ChamferFeature;"}, Section("Konstruktionselemente:Welle.ipt"))
        ' The plain key Welle.ipt holds the feature count. Schaft, Extrusion2 and Fase give 3,
        ' though Extrusion2 has no entry of its own; the owned axis Achse gets no entry either.
        Assert.Equal("3", oCad44.INI_ReadValue("Konstruktionselemente", "Welle.ipt", "", oCad44.sGeneralIniFile))

        NewDocument(DocumentTypeEnum.kDrawingDocumentObject, "Welle.idw")
        ' A drawing is refused with a message.
        Assert.Equal({"Es werden nur Bauteile und -gruppen behandelt."}, Click("UIRibbonCAD44WConstElem"))
    End Sub

    <Fact>
    Public Sub WriteConstElemsWritesTheWeldsOfAWeldment()
        Start()
        Admin()
        NewDocument(DocumentTypeEnum.kAssemblyDocumentObject, "Gestell.iam",
                    Sub(oDoc)
                        ' Replacing the component definition turns the new assembly into a
                        ' weldment, whose welds are then written as lower-case Weld entries.
                        oDoc.ComponentDefinition = New WeldmentComponentDefinition(oDoc)
                        oDoc.ComponentDefinition.Welds.Add(New Weld With {.Name = "Kehlnaht"})
                        oDoc.ComponentDefinition.Welds.Add(New Weld With {.Name = "Stumpfnaht"})
                    End Sub)
        Click("UIRibbonCAD44WConstElem")
        Assert.Equal({"Weld001=kehlnaht;", "Weld002=stumpfnaht;"}, Section("Konstruktionselemente:Gestell.iam"))
    End Sub

    ''' <summary>A body whose facet nodes are the given points (x, y, z each), facets at tolerance 0.1.</summary>
    Private Shared Function Body(ParamArray padCoordinates() As Double) As SurfaceBody
        ' VertexIndices {0, 1, 2} join the three given points into one facet, and FacetTolerances
        ' lists 0.1 as the tolerance at which facets already exist.
        Return New SurfaceBody With {.VertexCoordinates = padCoordinates, .VertexIndices = {0, 1, 2}, .FacetTolerances = New List(Of Double) From {0.1}}
    End Function

    <Fact>
    Public Sub BoundingBoxDrawsTheTightBoxOverAllBodiesAsTwelveLinesOrSaysThereIsNoBody()
        Start()
        Dim oPart As Document = NewDocument(DocumentTypeEnum.kPartDocumentObject, "Block.ipt")
        ' The new part has no body yet, so the command reports that and draws nothing.
        Assert.Equal({"Kein Körper vorhanden"}, Click("UIRibbonCAD44BB"))
        ' The box over both bodies, traced: x runs from -5 (second body) to 10, y from 0 to 25
        ' (both limits from the second body), and z from 0 (second body's third point) to 30
        ' (first body's third point).
        oPart.ComponentDefinition.SurfaceBodies.Add(Body(1, 2, 3, 10, 20, 3, 5, 5, 30))
        oPart.ComponentDefinition.SurfaceBodies.Add(Body(-5, 0, 4, 2, 25, 6, 0, 0, 0))
        Assert.Empty(Click("UIRibbonCAD44BB"))

        Dim oSketch As Sketch3D = oPart.ComponentDefinition.Sketches3D.Items.Single()
        Assert.Equal("ALTEREL-BBSketch 1", oSketch.Name)
        Assert.Equal(12, oSketch.SketchLines3D.Count)
        ' Twelve edges give 24 end points, which Distinct folds to the box's 8 corners; ordinal
        ' sorting fixes the order for the comparison.
        Dim aoEnds = oSketch.SketchLines3D.Items.SelectMany(Function(l) {l.StartPoint, l.EndPoint}).Select(Function(p) $"({p.X}|{p.Y}|{p.Z})").Distinct().OrderBy(Function(t) t, StringComparer.Ordinal)
        Assert.Equal({"(-5|0|0)", "(-5|0|30)", "(-5|25|0)", "(-5|25|30)", "(10|0|0)", "(10|0|30)", "(10|25|0)", "(10|25|30)"}, aoEnds)

        oHost.oApp.Documents.Open(oAssembly.FullFileName)
        ' An assembly is refused with an English message.
        Assert.Equal({"Only Parts handled"}, Click("UIRibbonCAD44BB"))
    End Sub

    <Fact>
    Public Sub CalculateTightBoundingBoxTakesTheFinestExistingFacetsOrCalculatesThemAtTheTolerance()
        Start()
        Dim oBody As SurfaceBody = Body(1, 2, 3, -4, 5, 6, 7, -8, 9)
        oBody.FacetTolerances.Add(0.01)
        ' Tolerance 0.0 uses the facets already there: the three points give the minimum (-4|-8|3)
        ' and the maximum (7|5|9).
        Dim oBox As Box = oServer.CalculateTightBoundingBox(oBody, 0.0)
        Assert.Equal({-4.0, -8, 3, 7, 5, 9}, {oBox.MinPoint.X, oBox.MinPoint.Y, oBox.MinPoint.Z, oBox.MaxPoint.X, oBox.MaxPoint.Y, oBox.MaxPoint.Z})
        Assert.Equal({0.1, 0.01}, oBody.FacetTolerances)   'existing facets: nothing calculated
        ' A tolerance not yet in the list makes new facets, so 0.005 is appended.
        oServer.CalculateTightBoundingBox(oBody, 0.005)
        Assert.Equal({0.1, 0.01, 0.005}, oBody.FacetTolerances)
        ' no facets at all: no box
        Assert.Null(oServer.CalculateTightBoundingBox(New SurfaceBody, 0.0))
    End Sub

    <Fact>
    Public Sub ConvertFilesOpensSavesAndClosesEachFileOfTheWorkspaceWritesItsDataWhenAskedAndLogsTheLast()
        Start()
        Admin()
        Dim oPart As Document = oHost.oApp.Documents.ItemByName(oHost.sWorkspace & "Platte.ipt")
        Dim oDrawing As Document = NewDocument(DocumentTypeEnum.kDrawingDocumentObject, "Platte.idw")
        ' Empty files under OldVersions and with a year suffix are placed in the workspace so the
        ' conversion meets files it must skip.
        For Each sSkipped As String In {"OldVersions\Platte.0001.ipt", "Platte_2022.ipt"}
            IO.Directory.CreateDirectory(Path.GetDirectoryName(oHost.sWorkspace & sSkipped))
            IO.File.WriteAllText(oHost.sWorkspace & sSkipped, "")
        Next
        Dim asViewed As New List(Of String)
        ' The conversion runs the isometric view command on the files it opens, so asViewed
        ' records the active file's name in processing order.
        AddHandler CType(oHost.oApp.CommandManager.ControlDefinitions("AppIsometricViewCmd"), ButtonDefinition).OnExecute,
            Sub(c) asViewed.Add(Path.GetFileName(oHost.oApp.ActiveDocument.FullFileName))
        ' The save counters before the runs are compared after the confirmed run to show one save
        ' per file.
        Dim aiSaved As Integer() = {oPart.FileSaveCounter, oDrawing.FileSaveCounter, oAssembly.FileSaveCounter}

        ' Answering the data question with Abbrechen cancels before any file is opened.
        Assert.Equal({"Sollen die Elementdaten gesichert werden.", "Der Befehl wurde abgebrochen."}, Click("UIRibbonCAD44CONV", "Abbrechen"))
        Assert.Empty(asViewed)

        ' Emptied so that the confirmed run's write of element data shows: afterwards the section
        ' holds two entries again.
        oCad44.INI_EmptySection("Komponenten:Platten.iam", oCad44.sGeneralIniFile)
        Assert.Equal({"Sollen die Elementdaten gesichert werden.", "Befehl erfolgreich ausgeführt"}, Click("UIRibbonCAD44CONV", "Ja"))
        ' parts and drawings, then assemblies; each saved once and closed
        Assert.Equal({"Platte.idw", "Platte.ipt"}, asViewed.Take(2).OrderBy(Function(s) s, StringComparer.Ordinal))
        Assert.Equal("Platten.iam", asViewed.Last())
        Assert.Equal({aiSaved(0) + 1, aiSaved(1) + 1, aiSaved(2) + 1}, {oPart.FileSaveCounter, oDrawing.FileSaveCounter, oAssembly.FileSaveCounter})
        ' Each document is closed after its save, leaving none open.
        Assert.Equal(0, oHost.oApp.Documents.Count)
        Assert.Equal(2, Section("Komponenten:Platten.iam").Length)
        ' The LOG section of the error log file keeps the last converted file, which is the
        ' assembly, processed after parts and drawings.
        Assert.EndsWith("Platten.iam", oCad44.INI_ReadValue("LOG", "LastConvertedFile", "", oCad44.sCAD44ErrorLogfile))
    End Sub

    <Fact>
    Public Sub ConvertFilesSkipsOldVersionsAndFilesNamedAfterAnInventorRelease()
        Start()
        Assert.True(CBool(oServer.isFileToConvert(oHost.sWorkspace & "Welle.ipt")))
        ' Teil20 passes, because a number in the name alone does not exclude a file, unlike a
        ' _2024 suffix or a 2023 folder; OldVersions matches in either letter case.
        Assert.True(CBool(oServer.isFileToConvert(oHost.sWorkspace & "Teil20.ipt")))
        Assert.False(CBool(oServer.isFileToConvert(oHost.sWorkspace & "oldversions\Welle.0001.ipt")))
        Assert.False(CBool(oServer.isFileToConvert(oHost.sWorkspace & "OldVersions\Welle.0001.ipt")))
        Assert.False(CBool(oServer.isFileToConvert(oHost.sWorkspace & "Rolle_2024.ipt")))
        Assert.False(CBool(oServer.isFileToConvert(oHost.sWorkspace & "2023\Welle.ipt")))
    End Sub

    <Fact>
    Public Sub CreateDocMakesANewDocumentOfTheGivenTypeFromTheFileAsTemplate()
        Start()
        ' The assembly serves as the template; the new document is active and unsaved, so its
        ' FullFileName is empty.
        HostFixture.AnswerDialogs(Sub() oServer.CreateDoc(oAssembly.FullFileName, DocumentTypeEnum.kAssemblyDocumentObject))
        Assert.IsType(Of AssemblyDocument)(oHost.oApp.ActiveDocument)
        Assert.Equal("", oHost.oApp.ActiveDocument.FullFileName)
    End Sub

    <Fact>
    Public Sub HelpShowsTheHelpTextsTheAddinsStateAndOrigin()
        Start()
        ' The help text ends with the add-in's state and the year it comes from.
        Assert.Matches("(?s)^Hilfe.*Hier erscheint ein Hilfetext.*Das Addin ist aktiv.*Das Addin stammt aus 2024\.", Click("UIRibbonCAD44HELP").Single())
        ' Setting the inactive flag turns the state line to inactive.
        oCad44.bBralaNoIsInactive = True
        Assert.Contains("Das Addin ist inaktiv", Click("UIRibbonCAD44HELP").Single())
    End Sub

End Class
