Imports Inventor

''' <summary>
''' The participant's checks (components, construction elements, constraints, all) from their
''' buttons through the stand-in's Execute on the fixture's assembly Platten.iam, whose expected data
''' the shipped settings hold; then the rules CheckItems rests on. Each test starts the add-in from
''' copies of the shipped settings in the fixture's folder (the checks record into Testat.ini).
''' </summary>
Public Class CheckTests
    Inherits AssemblyTests

    ''' <summary>The check record of Platten.iam: "Komponenten;Konstruktionselemente;Beziehungen;".</summary>
    Private Function Record() As String
        Return oCad44.INI_ReadValue("Ueberpruefungen", "Hubwagen44:Platten.iam", "", oCad44.sUserIniFile)
    End Function

    ''' <summary>Replaces the items of psSection in the copy of ALTEREL.ini.</summary>
    Private Sub Expect(psSection As String, ParamArray pasItems() As String)
        oCad44.INI_EmptySection(psSection, oCad44.sGeneralIniFile)
        For i As Integer = 0 To pasItems.Length - 1
            oCad44.INI_WriteValue(psSection, "Item" & oCad44.LeadingZeroes(i + 1), pasItems(i), oCad44.sGeneralIniFile)
        Next
    End Sub

    Private Const csSuggest As String = "Es folgen Vorschläge für ein Matching"

    ''' <summary>
    ''' The fixture's save has already run the batch checks, which record the correct model as OK;
    ''' the record is then cleared, so each test sees what its button records.
    ''' </summary>
    Protected Overrides Sub Start()
        MyBase.Start()
        Assert.Equal("OK;OK;OK;", Record())
        oCad44.INI_DeleteValue("Ueberpruefungen", "Hubwagen44:Platten.iam", oCad44.sUserIniFile)
    End Sub

    <Fact>
    Public Sub CheckComponentsReportsOKOrTheMissingAndAdditionalComponentWithTheSuggestion()
        Start()
        Assert.Equal("Komponente-Test erfolgreich", Click("UIRibbonCAD44CCO").Last())
        Assert.Equal("OK;;;", Record())

        oAssembly.ComponentDefinition.Occurrences(2).Name = "Platte:3"
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CCO", "", csSuggest)
        Assert.Matches("(?s)Fehlende Komponenten.*Platte:2 \(part\).*Zusaetzliche Komponenten.*Platte:3 \(part\)", asShown(1))
        Assert.Equal("Hinweise zur Fehlerbehebung bei Komponenten" & vbLf & "Alternative 1: Platte:2", asShown(2))
        Assert.Equal("NotOK;;;", Record())
    End Sub

    <Fact>
    Public Sub CheckConstElemsReportsOKOrTheMissingAndAdditionalUCSWithTheSuggestion()
        Start()
        Assert.Equal("Für das Bauteil oder die Baugruppe Platten.iam sind keine BKSe erforderlich", Click("UIRibbonCAD44CConstElem").Single())
        Assert.Equal(";OK;;", Record())

        Expect("Konstruktionselemente:Platten.iam", "bks1;;;;;;;")
        oAssembly.ComponentDefinition.UserCoordinateSystems.Add(New UserCoordinateSystem With {.Name = "BKS2"})
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CConstElem", csSuggest)
        Assert.Matches("(?s)Fehlende Konstruktionselemente.*BKS1.*Zusaetzliche Konstruktionselemente.*BKS2", asShown(0))
        Assert.StartsWith("Hinweise zur Fehlerbehebung bei Konstruktionselementen" & vbLf & "Alternative 1: BKS1", asShown(1))
        Assert.Equal(";NotOK;;", Record())
    End Sub

    <Fact>
    Public Sub CheckConstraintsReportsOKOrTheMissingAndAdditionalConstraintWithTheSuggestion()
        Start()
        Assert.Equal("Beziehung-Test erfolgreich", Click("UIRibbonCAD44CC").Single())
        Assert.Equal(";;OK;", Record())

        oAssembly.ComponentDefinition.Constraints(1).EntityTwo.Name = "YZ Plane"
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CC", csSuggest)
        Assert.Matches("(?s)Fehlende Beziehungen.*Platte:2>XY-Ebene.*Zusaetzliche Beziehungen.*Platte:2>YZ-Ebene", asShown(0))
        Assert.Equal("Hinweise zur Fehlerbehebung bei Beziehungen" & vbLf & "Alternative 1: Platte:2>XY-Ebene", asShown(1))
        Assert.Equal(";;NotOK;", Record())
    End Sub

    <Fact>
    Public Sub CheckAllRunsTheThreeChecksAndStopsWhenASuggestionIsCancelled()
        Start()
        Assert.Equal({"Komponente-Test erfolgreich", "Für das Bauteil oder die Baugruppe Platten.iam sind keine BKSe erforderlich", "Beziehung-Test erfolgreich"},
                     Click("UIRibbonCAD44CA").Skip(1))
        Assert.Equal("OK;OK;OK;", Record())

        oAssembly.ComponentDefinition.Occurrences(2).Name = "Platte:3"
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CA", "", csSuggest, "Durchlauf beenden")
        Assert.Equal(3, asShown.Count)   'no construction element or constraint check after the cancel
        Assert.Equal("NotOK;OK;OK;", Record())
    End Sub

    <Fact>
    Public Sub WhatTheWriteCommandsRecordIsWhatTheChecksRead()
        Start()
        oCad44.bAdminMode = True   'the Write commands lie behind the admin check
        oAssembly.ComponentDefinition.Occurrences(2).Name = "Platte:3"
        oAssembly.ComponentDefinition.UserCoordinateSystems.Add(New UserCoordinateSystem With {.Name = "BKS2"})
        For Each sButton As String In {"UIRibbonCAD44WCO", "UIRibbonCAD44WConstElem", "UIRibbonCAD44WC"}
            Click(sButton)
        Next
        Assert.Equal({"Komponente-Test erfolgreich", "Konstruktionselement-Test erfolgreich", "Beziehung-Test erfolgreich"}, Click("UIRibbonCAD44CA").Skip(1))

        ' A part whose features have default names gives no items, only their number
        Dim oPart As Document = oHost.oApp.Documents.Open(oHost.sWorkspace & "Platte.ipt")
        oPart.ComponentDefinition.Features.Add(New PartFeature With {.Name = "Extrusion1"})
        oCad44.asCAD44Files = {"platte.ipt"}
        Click("UIRibbonCAD44WConstElem")
        Assert.Equal("Alle bei Konstruktionselement-Test geprüften Konstruktioselemente waren korrekt", Click("UIRibbonCAD44CConstElem").Single())
    End Sub

    <Fact>
    Public Sub MatchDataPairsEqualItemsOnceAndCollectsUncertainGeometry()
        Start()
        Dim asExpected As String() = {"a;", "a;", "b;"}
        Dim asFound As String() = {"a;", "a;", "a;", "c;"}
        Dim asMatched As String() = {"x", "x", "x"}
        Dim sUncertain As String = ""
        Assert.Equal("2", CStr(oServer.MatchData("Component", asExpected, asFound, asMatched, sUncertain)))
        Assert.Equal({"", "", "b;"}, asExpected)
        Assert.Equal({"", "", "a;", "c;"}, asFound)
        Assert.Equal({"a;", "a;", ""}, asMatched)
        Assert.Equal("", sUncertain)

        asExpected = {"passend;platte#1:kante@1;platte#2:xy-ebene;Mate:Opposed:;False;False;False;"}
        asFound = CType(asExpected.Clone(), String())
        Assert.Equal("1", CStr(oServer.MatchData("Constraint", asExpected, asFound, asMatched, sUncertain)))
        Assert.Contains("Platte:1", sUncertain)
    End Sub

    ''' <summary>SpecialHandling with the lists given; returns its report, the lists are changed in place.</summary>
    Private Function Special(psKind As String, ByRef piFound As Integer, ByRef pasExpected As String(), ByRef pasFound As String()) As String
        Dim asMatched(pasExpected.Length + pasFound.Length) As String
        Dim asNames(pasFound.Length - 1) As String
        Return oServer.SpecialHandling(psKind, piFound, pasExpected, pasFound, asMatched, asNames, "")
    End Function

    <Fact>
    Public Sub SpecialHandlingCollapsesUCSConstraintsMatchesUndirectedMatesFlexibleAlternativesAndWorkElementsByCount()
        Start()
        Dim iFound As Integer = 0
        ' Three flush constraints between the XY, XZ and YZ planes of two UCS are one UCS constraint
        Dim sFlush As String = "fluchtend;bks1:xy-ebene;platte#1:xy-ebene;Flush:;False;False;False;"
        Dim asExpected As String() = {sFlush, sFlush.Replace("xy-ebene", "xz-ebene"), sFlush.Replace("xy-ebene", "yz-ebene")}
        Dim asFound As String() = {"passend;a;b;Mate:Undirected:;False;False;False;"}
        Special("Constraint", iFound, asExpected, asFound)
        Assert.Equal({"BKS zu BKS;bks1:Ursprung;platte#1:Ursprung;UCS:;False;False;False;", "", ""}, asExpected)

        ' An undirected mate is the mate without solution type
        asExpected = {"passend;a;b;Mate::;False;False;False;"}
        Special("Constraint", iFound, asExpected, asFound)
        Assert.Equal({1, "", ""}, {iFound, asExpected(0), asFound(0)})
        ' An unavailable mate is one bare mate, however many identical ones are expected
        iFound = 0
        asExpected = {"passend;a;b;Mate::;False;False;False;", "passend;a;b;Mate::;False;False;False;"}
        asFound = {"passend;a;b;Mate:Unavailable:;False;False;False;"}
        Special("Constraint", iFound, asExpected, asFound)
        Assert.Equal({1, "passend;a;b;Mate::;False;False;False;", ""}, {iFound, asExpected(0), asExpected(1)})

        ' SomeTimesFlexible accepts flexible or not; otherwise a flexible component is not a rigid one
        iFound = 0
        asExpected = {"welle#1;assembly;;SomeTimesFlexible;;", "welle#2;assembly;;;;"}
        asFound = {"welle#1;assembly;;;;", "welle#2;assembly;;Flexible;;"}
        Special("Component", iFound, asExpected, asFound)
        Assert.Equal({1, "welle#2;assembly;;;;", "welle#2;assembly;;Flexible;;"}, {iFound, asExpected(0), asFound(0)})

        ' Work planes are matched by their number when the numbers differ
        iFound = 0
        asExpected = {"arbeitsebene1;arbeitsebene;", "arbeitsebene2;arbeitsebene;"}
        asFound = {"arbeitsebene4;arbeitsebene;", "arbeitsebene5;arbeitsebene;"}
        Assert.Contains("Matchende Anzahl von Arbeitsebenen", Special("ConstElem", iFound, asExpected, asFound))
        Assert.Equal({2, "", ""}, {iFound, asExpected(0), asFound(0)})
        ' An expected entry without separator is not counted and stays
        asExpected = {"arbeitsebene1;arbeitsebene;", "arbeitsebene3"}
        asFound = {"arbeitsebene4;arbeitsebene;"}
        Assert.Contains("Matchende Anzahl von Arbeitsebenen", Special("ConstElem", iFound, asExpected, asFound))
        Assert.Equal({"arbeitsebene3", ""}, asExpected)
        asExpected = {"arbeitsebene1;arbeitsebene;"}
        asFound = {"arbeitsebene4;arbeitsebene;", "arbeitsebene5;arbeitsebene;"}
        Assert.Equal("", Special("ConstElem", iFound, asExpected, asFound))
    End Sub

    <Fact>
    Public Sub SuggestionsAreTheMissingItemsRankedByScoreWithinTheThreshold()
        Start()
        ' Same number of differing fields: the nearer name ranks first; five differences are beyond the threshold
        Expect("Komponenten:Platten.iam", "welle#1;part;;;;", "platte#1;part;Grounded@(0|0|0);;;", "zahnradgetriebe#12;assembly;Grounded@(1|2|3);Flexible;Adaptive;", "platte#2;part;;;;")
        oAssembly.ComponentDefinition.Occurrences(2).Name = "Platte:3"
        Dim asShown As List(Of String) = Click("UIRibbonCAD44CCO", "", csSuggest)
        Assert.Equal("Hinweise zur Fehlerbehebung bei Komponenten" & vbLf & "Alternative 1: Platte:2" & vbLf & "Alternative 2: Welle:1", asShown(2))
    End Sub

    <Fact>
    Public Sub ExpectedDataIsLookedUpByNameThenFirstNamePlaceholderThenWithoutFirstNameThenByProjectType()
        Start()
        Dim sFile As String = oHost.sWorkspace & "Rahmen_Anna.iam"
        Dim asSections As String() = {"Komponenten:Hubwagen:rahmen_anna.iam", "Komponenten:rahmen.iam", "Komponenten:rahmen_%vorname%.iam", "Komponenten:rahmen_anna.iam"}
        Dim asData As String() = {}
        Assert.False(CBool(oServer.GetExpectedData(sFile, "Component", asData, DocumentTypeEnum.kAssemblyDocumentObject, False)))
        For Each sSection As String In asSections
            Expect(sSection, sSection & ";")
            Assert.True(CBool(oServer.GetExpectedData(sFile, "Component", asData, DocumentTypeEnum.kAssemblyDocumentObject, False)))
            Assert.Equal({sSection & ";"}, asData)
        Next
    End Sub

    <Fact>
    Public Sub FewerMatchesThanTheEndVersionExpectsAreCheckedAgainstTheRecordedEarlierVersion()
        Start()
        oAssembly.FullFileName = oHost.sWorkspace & "Platten_zb.c.iam"
        Expect("Komponenten:Platten_zb.c.iam", "platte#1;part;Grounded@(0|0|0);;;", "platte#2;part;;;;", "platte#3;part;;;;")
        Assert.Matches("(?s)Fehlende Komponenten.*Platte:3", Click("UIRibbonCAD44CCO").Last())

        Expect("Komponenten:Plattena_zb.c.iam", "platte#1;part;Grounded@(0|0|0);;;", "platte#2;part;;;;")
        Assert.Matches("(?s)früheren Version a .*Diese Version ist erreicht, die letzte Version ist c.*Komponente-Test erfolgreich", Click("UIRibbonCAD44CCO").Last())

        ' More matches than the earlier version recorded: the end version is checked
        Expect("Komponenten:Plattena_zb.c.iam", "platte#1;part;Grounded@(0|0|0);;;")
        Assert.Matches("(?s)Fehlende Komponenten.*Platte:3", Click("UIRibbonCAD44CCO").Last())
    End Sub

End Class
