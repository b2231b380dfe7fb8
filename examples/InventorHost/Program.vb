Imports Inventor

Module Program

    ''' <summary>
    ''' Übernimmt Inventors Teil für das Addin bralano: legt die Anwendung (Stand-in) an, setzt das
    ''' Projekt der mitgelieferten Einstellungen aktiv, erzeugt das Addin über seine ProgId wie
    ''' Inventor, aktiviert es, baut eine kleine Baugruppe im Projektordner, führt den Button aus,
    ''' dessen interner Name auf der Befehlszeile steht (ohne Angabe die Hilfe), öffnet eine Kopie
    ''' der Platte außerhalb des Projektordners und deaktiviert das Addin wieder.
    ''' </summary>
    Function Main(asArgs As String()) As Integer
        Dim sButton As String = If(asArgs.Length > 0, asArgs(0), "UIRibbonCAD44HELP")
        Dim bFaulty As Boolean = asArgs.Length > 1 AndAlso asArgs(1) = "fehlerhaft"   'zweites Argument: Modell mit Fehlern
        Dim oApp As New InventorApplication With {.UserName = "Anna"}   'Vorname in Testat.ini

        ' Projekt Hubwagen44 aus ALTEREL.ini ([Projekte], Typ T: im Heimordner unter %CAD44ROOT%,
        ' Vorlagen im Unterordner Vorlagen, Darstellungsbibliothek Farben44.adsklib in Vorlagen44)
        Dim sHome As String = System.Environment.GetEnvironmentVariable("CAD44ROOT") & "\home\"
        Dim sWorkspace As String = sHome & "Hubwagen44\"
        IO.Directory.CreateDirectory(sWorkspace)
        With oApp.DesignProjectManager.ActiveDesignProject
            .Name = "Hubwagen44"
            .FullFileName = sWorkspace & "Hubwagen44.ipj"
            .WorkspacePath = sWorkspace
            .ContentCenterPath = sWorkspace & "I_Inhaltscenterdateien\"
            .TemplatesPath = New IO.DirectoryInfo(sWorkspace & "Vorlagen\").FullName    'voller Pfad wie in ALTEREL
            .TemplatesPathOverridden = True
            .StylesLibraryAccess = StylesLibraryAccessEnum.kReadWriteStylesLibraryAccess
            .ActiveAppearanceLibrary = .AppearanceLibraries.Add(New AssetLibrary With {.DisplayName = "Farben44", .LibraryFilename = sHome & "Vorlagen44\Farben44.adsklib"})
        End With

        Dim oAddIn As ApplicationAddInServer = CreateObject("bralano.StandardAddInServer")
        oAddIn.Activate(New ApplicationAddInSite(oApp), True)
        BuildAssembly(oApp, sWorkspace)
        If bFaulty Then
            ' Fehler wie bei einem Teilnehmer: ein umbenanntes Vorkommen, eine Beziehung an der falschen Ebene, ein zusätzliches BKS
            Dim oDefinition As ComponentDefinition = oApp.ActiveDocument.ComponentDefinition
            oDefinition.Occurrences(2).Name = "Platte:3"
            oDefinition.Constraints(1).EntityTwo.Name = "YZ Plane"
            oDefinition.UserCoordinateSystems.Add(New UserCoordinateSystem With {.Name = "BKS1"})
        End If

        Console.WriteLine("Button " & sButton)
        oApp.CommandManager.ControlDefinitions(sButton).Execute()     'auf der aktiven Baugruppe Platten.iam
        OpenOutsideTheProject(oApp, sWorkspace)
        oAddIn.Deactivate()
        Return 0
    End Function

    ''' <summary>
    ''' Bauteil Platte.ipt und Baugruppe Platten.iam mit zwei Vorkommen der Platte und einer
    ''' Passend-Beziehung zwischen ihren XY-Ebenen, beide im Projektordner gespeichert.
    ''' </summary>
    Private Sub BuildAssembly(poApp As InventorApplication, psWorkspace As String)
        Dim oPart As Document = poApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject)
        oPart.FullFileName = psWorkspace & "Platte.ipt"
        oPart.Save()

        Dim oAssembly As Document = poApp.Documents.Add(DocumentTypeEnum.kAssemblyDocumentObject)
        Dim oOccurrences As ComponentOccurrences = oAssembly.ComponentDefinition.Occurrences
        Dim oOne As ComponentOccurrence = oOccurrences.Add(New ComponentOccurrence(oPart, "Platte:1") With {.Grounded = True})
        Dim oTwo As ComponentOccurrence = oOccurrences.Add(New ComponentOccurrence(oPart, "Platte:2"))
        oAssembly.ComponentDefinition.Constraints.Add(New AssemblyConstraint With {
            .Name = "Passend:1", .IsDefaultName = True, .Type = ObjectTypeEnum.kMateConstraintObject,
            .OccurrenceOne = oOne, .OccurrenceTwo = oTwo,
            .EntityOne = New WorkPlane With {.Name = "XY Plane", .ContainingOccurrence = oOne},
            .EntityTwo = New WorkPlane With {.Name = "XY Plane", .ContainingOccurrence = oTwo},
            .SolutionType = MateConstraintSolutionTypeEnum.kOpposedSolutionType})
        oAssembly.FullFileName = psWorkspace & "Platten.iam"
        oAssembly.Save()
    End Sub

    ''' <summary>
    ''' Öffnet eine Kopie der Platte außerhalb des Projektordners (das Addin fragt nach dem
    ''' Projektpfad) und zeigt einige ALTEREL-Eigenschaften der Baugruppe und der Kopie, so wie das
    ''' Speichern sie geschrieben hat.
    ''' </summary>
    Private Sub OpenOutsideTheProject(poApp As InventorApplication, psWorkspace As String)
        Dim sOutside As String = System.Environment.GetEnvironmentVariable("CAD44ROOT") & "\Ablage\Platte.ipt"
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sOutside.Replace("\", "/")))
        IO.File.Copy(psWorkspace & "Platte.ipt", sOutside, True)
        For Each oDoc As Document In {poApp.Documents.ItemByName(psWorkspace & "Platten.iam"), poApp.Documents.Open(sOutside)}
            For Each sName As String In {"CAD44ID", "Fingerabdruck Datei", "Speicherungen", "Aenderungen", "Startzahl", "Komponenten", "Geometriefehler"}
                Console.WriteLine(oDoc.FullFileName & ": " & sName & " = " & CStr(oDoc.PropertySets("ALTEREL")(sName).Value))
            Next
        Next
    End Sub

End Module
