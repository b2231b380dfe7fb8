Imports Inventor

''' <summary>
''' The add-in's document events (save, new, open) as the stand-in raises them, then the rules behind
''' them: the counters and times and the IDs WriteExportDocument writes, the settings gate's project
''' checks. Each test starts the add-in from copies of the shipped settings in the fixture's folder
''' (the jobs write into the participant INI), with the flags it names changed.
''' </summary>
Public Class EventTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new test class instance for each test, so every test gets its own fixture,
    ''' folder and environment. That is why the tests can rewrite settings and projects without
    ''' affecting each other.
    ''' </summary>
    Private ReadOnly oHost As New HostFixture
    ''' <summary>
    ''' Nothing until Start runs. Start fills it with the library instance that StartOnCopies reads
    ''' from the add-in's private field, so every test calls Start before using it.
    ''' </summary>
    Private oCad44 As Global.ALTEREL.ALTEREL

    ''' <summary>
    ''' xUnit calls this after each test. HostFixture.Dispose deactivates the add-in if it was
    ''' activated, then restores the environment and deletes the folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        oHost.Dispose()
    End Sub

    ''' <summary>Starts the add-in on copies of ALTEREL.ini and Testat.ini with the lines "Key=..." of pasSettings replaced.</summary>
    Private Sub Start(ParamArray pasSettings() As String)
        ' Each "Key=Value" replaces the whole line beginning with "Key=" in both copies. For
        ' example, Start("ForceTemplates=Y") turns any "ForceTemplates=..." line into
        ' "ForceTemplates=Y". A key that matches no line leaves the text unchanged.
        oCad44 = oHost.StartOnCopies(pasSettings)
    End Sub

    Private ReadOnly Property oDocs As Documents
        Get
            Return oHost.oApp.Documents
        End Get
    End Property

    ''' <summary>A part file written by the stand-in without events, with the ALTEREL properties given ("Name=Value").</summary>
    Private Function PartFile(psFile As String, ParamArray pasProperties() As String) As String
        ' Backslashes are turned into slashes so that GetDirectoryName splits off the folder with
        ' either separator. The folder must exist before the file is written.
        Directory.CreateDirectory(Path.GetDirectoryName(psFile.Replace("\", "/")))
        ' The part is built directly rather than through Documents.Add, so the add-in sees no new
        ' or open event for it.
        Dim oPart As New PartDocument With {.FullFileName = psFile}
        Dim oSet As PropertySet = oPart.PropertySets.Add("ALTEREL")
        For Each sProperty As String In pasProperties
            ' The text after the first "=" is the value and the text before it is the name, and
            ' Add takes the value first. For example, "Startzahl=-1" becomes Add("-1",
            ' "Startzahl"). A value that itself contains "=" would be cut at that second "=".
            oSet.Add(sProperty.Split("="c)(1), sProperty.Split("="c)(0))
        Next
        ' Writes the set into the file so that a later Open or ApprenticeServer read finds the
        ' properties.
        oPart.PropertySets.FlushToFile()
        Return psFile
    End Function

    ''' <summary>
    ''' Reads from the "ALTEREL" set as text, so every assertion compares strings, including numeric
    ''' properties such as Startzeit.
    ''' </summary>
    Private Shared Function Prop(poDoc As _Document, psName As String) As String
        Return CStr(poDoc.PropertySets("ALTEREL")(psName).Value)
    End Function

    <Fact>
    Public Sub SaveWritesTheExportPropertiesAndTheBatchCheckResult()
        Start()
        ' Registers Bohrung1 as an expected construction element for platte.ipt in the general
        ' INI. The part below only has Extrusion1, so this entry is reported as "ConstElem1;" in
        ' Geometriefehler.
        oCad44.INI_WriteValue("Konstruktionselemente:platte.ipt", "ConstElem001", "Bohrung1", oCad44.sGeneralIniFile)
        ' DialogAnswers records every shown dialog text in asShown, which lets the test count
        ' dialogs before and after a save.
        Using oDialogs As New DialogAnswers()
            Dim oPart As PartDocument = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            With oPart.ComponentDefinition
                .MassProperties.Mass = 2.5
                .MassProperties.Volume = 0.32
                .MassProperties.CenterOfMass = New Point With {.X = 1, .Y = 2, .Z = 0}
                .Parameters.Add(New Parameter With {.Name = "Hubhoehe", .ParameterType = ParameterTypeEnum.kUserParameter, .Value = 175.0})   'not among 100|150|200
                .Parameters.Add(New Parameter With {.Name = "Breite", .ParameterType = ParameterTypeEnum.kUserParameter, .Units = "mm", .Expression = "40 mm", .Value = 4.0})
                .Features.Add(New PartFeature With {.Name = "Extrusion1"})
                .Sketches.Add(New PlanarSketch With {.Name = "Skizze1", .ConstraintStatus = ConstraintStatusEnum.kUnderConstrainedConstraintStatus})
            End With
            oPart.FullFileName = oHost.sWorkspace & "Platte.ipt"
            Dim iShown As Integer = oDialogs.asShown.Count
            oPart.Save()
            Assert.Equal(iShown, oDialogs.asShown.Count)   'the checks on save run without dialogs
            ' With Hubhoehe at 175, Designparameter stays empty. After changing it to 150, the
            ' second save writes "Hubhoehe:150".
            Assert.Equal("", Prop(oPart, "Designparameter"))
            ' Parameters is indexed from 1, so this is Hubhoehe, the first parameter added.
            oPart.ComponentDefinition.Parameters(1).Value = 150.0
            oPart.Save()
            Assert.Equal("Hubhoehe:150", Prop(oPart, "Designparameter"))
        End Using

        ' Read back from the file
        Dim oSaved As Document = New ApprenticeServerComponent().Open(oHost.sWorkspace & "Platte.ipt")
        ' The file is read through a separate ApprenticeServer, which proves the values were saved
        ' to disk and not only held in the open document. Mass and volume come back with six
        ' decimals and a comma.
        Assert.Equal("2,500000", Prop(oSaved, "Masse"))
        Assert.Equal("0,320000", Prop(oSaved, "Volumen"))
        Assert.Equal("(1|2|0)", Prop(oSaved, "Schwerpunkt"))
        ' Only the start, name and units, is fixed for Benutzerparameter; the rest of the entry is
        ' not checked.
        Assert.StartsWith("Breite:mm:", Prop(oSaved, "Benutzerparameter"))
        Assert.Equal("1", Prop(oSaved, "Arbeitsschritte"))
        ' Two saves were made above, and Speicherungen shows both.
        Assert.Equal("2", Prop(oSaved, "Speicherungen"))
        Assert.Equal("Hubwagen44", Prop(oSaved, "Letztes Projekt"))
        Assert.Equal("S1;ConstElem1;", Prop(oSaved, "Geometriefehler"))   'underdetermined sketch, expected hole missing
        ' ALTEREL-ID goes into Inventor's user-defined set, not the ALTEREL set, and holds the
        ' Windows user name.
        Assert.Equal(System.Environment.UserName, CStr(oSaved.PropertySets("Inventor User Defined Properties")("ALTEREL-ID").Value))
    End Sub

    <Fact>
    Public Sub ContentCenterPartIsSavedAgainForItsNewPropertySetAndACopyOfItIsStamped()
        Start()
        ' The library path lies under the project's content center folder, so the add-in treats a
        ' part saved there as a content center part.
        Dim sLibraryPart As String = oHost.oApp.DesignProjectManager.ActiveDesignProject.ContentCenterPath & "Schraube.ipt"
        Dim sCopy As String = oHost.sWorkspace & "Schraube-Kopie.ipt"
        ' The "Content Library Component Properties" set is what makes documents built from this
        ' template library parts. Its Part Number later reappears as Ursprung on the copy.
        Dim oTemplate As New PartDocument With {.FullFileName = oHost.sRoot & "\Normteil.ipt"}
        oTemplate.PropertySets.Add("Content Library Component Properties")
        oTemplate.PropertySets("Design Tracking Properties")("Part Number").Value = "ISO 4762 M6x20"
        oTemplate.PropertySets.FlushToFile()
        Directory.CreateDirectory(Path.GetDirectoryName(sLibraryPart.Replace("\", "/")))
        Using oDialogs As New DialogAnswers()
            Dim oPart As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject, oTemplate.FullFileName)
            oPart.FullFileName = sLibraryPart
            oPart.Save()
            ' One Save call but a counter of 2: the add-in saved the part a second time, as the
            ' test name says.
            Assert.Equal(2, oPart.FileSaveCounter)
            Assert.Equal("", Prop(oPart, "Geometriefehler"))

            ' Save Copy As: the target is remembered before, opened and stamped after
            Dim oContext As New NameValueMap
            oContext.Add("SaveCopyAsFileName", sCopy)
            ' The before event carries the copy's target name, and the add-in remembers it. The
            ' test copies the file itself between the two raised events.
            oHost.oApp.ApplicationEvents.RaiseOnSaveDocument(oPart, EventTimingEnum.kBefore, oContext)
            IO.File.Copy(sLibraryPart, sCopy)
            oHost.oApp.ApplicationEvents.RaiseOnSaveDocument(oPart, EventTimingEnum.kAfter, oContext)
        End Using
        Dim oStamped As Document = New ApprenticeServerComponent().Open(sCopy)
        ' Lieferant, CAD44ID and Ursprung are read from the copy on disk, stamped with the course
        ' ID and the template's part number.
        Assert.Equal({"ContentCenter", oCad44.CourseID(), "ISO 4762 M6x20"}, {"Lieferant", "CAD44ID", "Ursprung"}.Select(Function(s) Prop(oStamped, s)))
        ' Only the library part is still open, so the copy opened for stamping was closed again.
        Assert.Equal(1, oDocs.Count)
    End Sub

    <Fact>
    Public Sub NewDocumentFromAWrongTemplateIsRefusedWhenForced()
        Start("ForceTemplates=Y")
        Dim sTemplates As String = oHost.oApp.DesignProjectManager.ActiveDesignProject.TemplatesPath
        ' Each template names itself in Vorlagenname, which the forced check compares against.
        PartFile(sTemplates & "norm44.ipt", "Vorlagenname=norm44.ipt")
        PartFile(sTemplates & "fremd.ipt", "Vorlagenname=fremd.ipt")
        Using oDialogs As New DialogAnswers()
            oDocs.Add(DocumentTypeEnum.kPartDocumentObject, sTemplates & "norm44.ipt")   'the first document of a session is not checked against templates
            Dim iShown As Integer = oDialogs.asShown.Count
            Dim oRight As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject, sTemplates & "norm44.ipt")
            ' Skip(iShown) leaves only the dialogs raised by the second Add. None of them may
            ' mention a template.
            Assert.DoesNotContain(oDialogs.asShown.Skip(iShown), Function(sText) sText.Contains("Vorlage"))
            Dim oWrong As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject, sTemplates & "fremd.ipt")
            ' The refusal dialog names the refused template, and the document is removed from
            ' Documents.
            Assert.Contains("fremd.ipt", oDialogs.asShown.Last())
            Assert.DoesNotContain(oWrong, oDocs.Items)

            ' Start values of the accepted document (recording off)
            Assert.Contains(oRight, oDocs.Items)
            ' With recording off, both times are -1 and Aenderungen is 0. Startzahl is the
            ' document's RecentChanges at creation, and the ID starts as "default".
            Assert.Equal({"-1", "-1", "0", CStr(oRight.RecentChanges), "default"}, {"Startzeit", "Gesamtzeit", "Aenderungen", "Startzahl", "CAD44ID"}.Select(Function(s) Prop(oRight, s)))
        End Using
    End Sub

    <Fact>
    Public Sub OpenOutsideTheProjectIsRefusedWhenForced()
        Start("ForceFileInProjectPath=Y")
        ' The file lies under the root but outside the project folder. Its ID properties are
        ' proper, so only the path check can refuse it.
        Dim sOutside As String = PartFile(oHost.sRoot & "\fremd\Teil.ipt", "CAD44ID=A:07:1:Hubwagen44", "Lieferant=A:07:1:Hubwagen44")
        Using oDialogs As New DialogAnswers()
            Dim oDoc As Document = oDocs.Open(sOutside)
            ' Single requires exactly one dialog: the path refusal.
            Assert.Contains("Teil.ipt liegt nicht im Projektpfad", oDialogs.asShown.Single())
            Assert.DoesNotContain(oDoc, oDocs.Items)
        End Using
        ' The open counter is back at 0 after the refused open.
        Assert.Equal(0, oCad44.iAddinOpenSemaphore)
    End Sub

    <Fact>
    Public Sub OpenChecksTheAuthorIdRecreatesAMarkedFileAndOpensTheCurrentCertificateFiles()
        Start("ForceAuthorIDDefault=Y")
        Dim sProper As String = "CAD44ID=A:07:1:Hubwagen44"
        ' This file has no CAD44ID, which the forced author ID check refuses.
        Dim sWithoutId As String = PartFile(oHost.sWorkspace & "OhneKennung.ipt", "Lieferant=default")
        Dim sMarked As String = PartFile(oHost.sWorkspace & "Umgewandelt.ipt", sProper, "Lieferant=alterel", "Startzahl=-1")
        Dim sFirst As String = PartFile(oHost.sWorkspace & "Testat1.ipt", sProper, "Lieferant=alterel")
        Dim sSecond As String = PartFile(oHost.sWorkspace & "Testat2.ipt", sProper, "Lieferant=alterel")
        ' Two certificate files are listed in the user INI under File001 and File002.
        oCad44.INI_WriteValue("AktuelleTestatDateien", "File001", sFirst, oCad44.sUserIniFile)
        oCad44.INI_WriteValue("AktuelleTestatDateien", "File002", sSecond, oCad44.sUserIniFile)
        Using oDialogs As New DialogAnswers()
            ' Default author ID, forced: refused
            Dim oDoc As Document = oDocs.Open(sWithoutId)
            Assert.DoesNotContain(oDoc, oDocs.Items)
            Assert.Contains("nicht richtige initialisiert", oDialogs.asShown(0))
            Assert.Equal(0, oCad44.iAddinOpenSemaphore)

            ' Startzahl -1 (converted again): closed and made anew from itself as template
            oDoc = oDocs.Open(sMarked)
            Assert.DoesNotContain(oDoc, oDocs.Items)
            Dim oNew As Document = oDocs.Items.Single()
            ' The recreated document is unsaved (empty FullFileName) but carries over the ID of
            ' the marked file.
            Assert.Equal({"", "A:07:1:Hubwagen44"}, {oNew.FullFileName, Prop(oNew, "CAD44ID")})
            Assert.Equal(0, oCad44.iAddinOpenSemaphore)

            ' The first certificate file brings the others along; the list is used up
            oDocs.Open(sFirst)
            ' The order is the recreated document first, then both certificate files, opened by
            ' the single Open of the first.
            Assert.Equal({"", sFirst, sSecond}, oDocs.Items.Select(Function(d) d.FullFileName))
        End Using
        ' File001 is gone, so the read falls back to the default "None", and StartAskFor is set to
        ' Y.
        Assert.Equal("None", oCad44.INI_ReadValue("AktuelleTestatDateien", "File001", "None", oCad44.sUserIniFile))
        Assert.Equal("Y", oCad44.INI_ReadValue("AktuelleTestatDateien", "StartAskFor", "", oCad44.sUserIniFile))
        Assert.Equal(0, oCad44.iAddinOpenSemaphore)
    End Sub

    <Fact>
    Public Sub WriteExportDocumentCountsChangesAndTimeSinceTheLastSave()
        ' Recording needs the participant's consent (the system side comes from doDataCollect)
        Start("DatenProtokollieren=Y")
        Assert.True(oCad44.bRecordingData)
        Dim oPart As Document
        Using oDialogs As New DialogAnswers()
            ' Through the events: new (Startzeit now), one change, save: Gesamtzeit is the seconds since
            oPart = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            oPart.FullFileName = oHost.sWorkspace & "Zeit.ipt"
            oPart.Changed()
            oPart.Save()
        End Using
        ' Gesamtzeit counts seconds since the Add, allowing up to 60 seconds for a slow run.
        Assert.InRange(CLng(Prop(oPart, "Gesamtzeit")), 0, 60)
        ' A second save counts only the changes since the first one
        Dim iChanges As Integer = CInt(Prop(oPart, "Aenderungen"))
        oPart.Changed()
        oPart.Save()
        Assert.Equal(CStr(iChanges + 1), Prop(oPart, "Aenderungen"))

        ' The rule: Aenderungen + RecentChanges - Startzahl, Gesamtzeit + now - Startzeit, Startzahl back to 0
        Dim dNow As Double = (DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds
        Dim oSet As PropertySet = oPart.PropertySets("ALTEREL")
        ' Worked example: Aenderungen becomes 5 + 12 − 3 = 14, and Gesamtzeit becomes 100 + about
        ' 500 = about 600. The range 600–660 allows for a slow run.
        oSet("Aenderungen").Value = 5 : oSet("Startzahl").Value = 3 : oSet("Gesamtzeit").Value = 100 : oSet("Startzeit").Value = CInt(dNow) - 500
        oPart.RecentChanges = 12
        ' With a counter of 4, the assertion below expects Speicherungen to be 5.
        oPart.FileSaveCounter = 4
        ' WriteExportDocument is not part of ApplicationAddInServer, so it is reached by late
        ' binding through CObj. The document is passed in both arguments.
        CObj(oHost.oAddIn).WriteExportDocument(oPart, oPart)
        Assert.Equal({"14", "0", "5"}, {Prop(oPart, "Aenderungen"), Prop(oPart, "Startzahl"), Prop(oPart, "Speicherungen")})
        Assert.InRange(CLng(Prop(oPart, "Gesamtzeit")), 600, 660)
        Assert.InRange(CDbl(Prop(oPart, "Startzeit")), dNow, dNow + 60)

        ' No change since Startzahl: the time stays; with recording off it is marked -1
        oPart.RecentChanges = 0
        CObj(oHost.oAddIn).WriteExportDocument(oPart, oPart)
        Assert.InRange(CLng(Prop(oPart, "Gesamtzeit")), 600, 660)
        oCad44.bRecordingData = False
        oPart.RecentChanges = 1
        CObj(oHost.oAddIn).WriteExportDocument(oPart, oPart)
        Assert.Equal({"-1", "-1"}, {Prop(oPart, "Gesamtzeit"), Prop(oPart, "Startzeit")})
    End Sub

    <Fact>
    Public Sub FirstSaveStampsTheCourseIdAndTheFingerprintAnExistingIdStays()
        Start()
        Dim oFresh, oOther, oAdmin As Document
        Using oDialogs As New DialogAnswers()
            oFresh = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            oFresh.FullFileName = oHost.sWorkspace & "Neu.ipt"
            oFresh.Save()
            ' This file already carries another course's ID and the fingerprint {X}. Both stay
            ' unchanged after the save.
            oOther = oDocs.Open(PartFile(oHost.sWorkspace & "Fremd.ipt", "CAD44ID=B:03:2:Hubwagen44", "Lieferant=B:03:2:Hubwagen44", "Fingerabdruck Datei={X}"))
            oOther.Save()
            ' In the admin project an ID becomes "default"
            oHost.oApp.DesignProjectManager.ActiveDesignProject.Name = "ALTEREL"
            oAdmin = oDocs.Open(PartFile(oHost.sWorkspace & "Admin.ipt", "CAD44ID=A:07:1:Hubwagen44", "Lieferant=A:07:1:Hubwagen44"))
            oAdmin.Save()
        End Using
        Dim sCourseId As String = oCad44.CourseID()
        Assert.Equal("A:07:1:Hubwagen44", sCourseId)
        ' A fresh document gets the course ID as CAD44ID and Lieferant, a fingerprint computed
        ' from its InternalName and that ID, and the user name as Kennung.
        Assert.Equal({sCourseId, sCourseId, oCad44.CalcFingerPrint(oFresh.InternalName, sCourseId), System.Environment.UserName},
                     {"CAD44ID", "Lieferant", "Fingerabdruck Datei", "Kennung"}.Select(Function(s) Prop(oFresh, s)))
        Assert.Equal({"B:03:2:Hubwagen44", "{X}"}, {Prop(oOther, "CAD44ID"), Prop(oOther, "Fingerabdruck Datei")})
        Assert.Equal({"default", oCad44.CalcFingerPrint(oAdmin.InternalName, "default"), ""},
                     {"CAD44ID", "Fingerabdruck Datei", "Kennung"}.Select(Function(s) Prop(oAdmin, s)))
    End Sub

    <Fact>
    Public Sub SettingsGateChecksTheProjectAndRefusesWhenForcedOrCancelled()
        Start("ForceProjectPath=Y")
        Dim oProject As DesignProject = oHost.oApp.DesignProjectManager.ActiveDesignProject
        ' This library path is the same one BuildAssembly sets, matching the project as the
        ' settings describe it.
        Dim oLibrary As New AssetLibrary With {.LibraryFilename = oHost.sRoot & "\home\Vorlagen44\Farben44.adsklib"}
        oProject.AppearanceLibraries.Add(oLibrary)
        oProject.ActiveAppearanceLibrary = oLibrary
        IO.File.WriteAllText(oHost.sWorkspace & "Hubwagen44.ipj", "")
        oProject.WorkgroupPaths.Add(New ProjectPath With {.Name = "Normteile", .Path = ".\normteile"})
        ' The three answers are given for the dialogs of the following Adds. The name question
        ' comes up once for oKept and once for oCancelled.
        Using oDialogs As New DialogAnswers("OK", "OK", "Abbrechen")
            ' The project as the settings describe it: no question
            Dim oPassed As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            Assert.Empty(oDialogs.asShown)

            ' A project the settings do not know: kept on OK (then the template question), closed on Cancel
            oProject.Name = "Fremd"
            Dim oKept As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            Dim oCancelled As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            Assert.Equal(2, oDialogs.asShown.Where(Function(sText) sText = "Der Projektname Fremd ist in ALTEREL nicht vorgesehen").Count())

            ' Hubwagen44 in another folder: closed although answered OK, the check is forced
            oProject.Name = "Hubwagen44"
            oProject.WorkspacePath = oHost.sRoot & "\anderswo\"
            Dim oForced As Document = oDocs.Add(DocumentTypeEnum.kPartDocumentObject)
            Assert.Contains(oDialogs.asShown, Function(sText) sText.StartsWith("Der Projektpfad"))
            ' Only oPassed and oKept remain, so both the cancelled document and the one in the
            ' wrong folder were closed.
            Assert.Equal({oPassed, oKept}, oDocs.Items)
        End Using
    End Sub

End Class
