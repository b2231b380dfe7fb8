Imports Inventor

Public Class IdentifierTests

    ''' <summary>
    ''' Kennungen der Modellobjekte, wie bralano sie vergleicht: vereinfacht (klein, deutsche Namen,
    ''' "_"/"!"/"+" als "?", ":" in Namen als "#", ungeklärte Geometrie als "@1"/"@2"), für die Anzeige
    ''' zurück in die Schreibweise des Benutzers (PrettifyComponent, LowerToUser).
    ''' </summary>
    <Fact>
    Public Sub ModelObjectsGiveIdentifiers()
        ' oSettings.Start() returns the ALTEREL instance; its German translations show in the
        ' expected strings, e.g. a Face becomes "Flaeche" and "XY Plane" becomes "xy-ebene".
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Dim oPart As New PartDocument
            Dim oAssembly As New AssemblyDocument
            ' The floor's translation (1.5, 0, 1e-9) later appears as "(1,5|0|0)": the tiny Z is
            ' written as 0, with a decimal comma.
            Dim oFloor As New ComponentOccurrence(oPart, "Boden:1") With {.Grounded = True}
            oFloor.Transformation.Translation.X = 1.5
            oFloor.Transformation.Translation.Z = 0.000000001
            Dim oCover As New ComponentOccurrence(oAssembly, "Lukendeckel_Neu:1") With {.Flexible = True}
            ' Mate between an unnamed face of the floor, marked "@1", and the cover's XY work
            ' plane; the identifier reads type "passend", both entities, "Mate:Opposed" with
            ' offset, then three False fields.
            Dim oMate As New AssemblyConstraint With {.Name = "Mate:1", .IsDefaultName = True, .Type = ObjectTypeEnum.kMateConstraintObject,
                .EntityOne = New Face With {.ContainingOccurrence = oFloor}, .GeometryOne = New Plane,
                .EntityTwo = New WorkPlane With {.Name = "XY Plane", .ContainingOccurrence = oCover},
                .SolutionType = MateConstraintSolutionTypeEnum.kOpposedSolutionType}
            ' The identifier uses the expression, not Value: "10.500 mm" becomes "10,5 mm".
            oMate.Offset.Expression = "10.500 mm"
            oMate.Offset.Value = 1.05
            Dim sMate As String = oAlterel.GetConstraintIdentifier(oMate)
            Assert.Equal("passend;boden#1:Flaeche@1;lukendeckel?neu#1:xy-ebene;Mate:Opposed:10,5 mm;False;False;False;", sMate)
            ' PrettifyComponent turns "boden#1" back into "Boden:1", joins component and entity
            ' with ">", and replaces "@1" with the given "~".
            Assert.Equal("Boden:1>Flaeche~", oAlterel.PrettifyComponent("boden#1:Flaeche@1", True, "~"))
            Assert.Equal("Lukendeckel_Neu:1>XY-Ebene", oAlterel.PrettifyComponent("lukendeckel?neu#1:xy-ebene", True, "", True))
            ' LowerToUser restores "_" and case but keeps "#", unlike PrettifyComponent.
            Assert.Equal("Lukendeckel_Neu#1", oAlterel.LowerToUser("lukendeckel?neu#1"))
            ' Once suppressed, the constraint's identifier is "".
            oMate.Suppressed = True
            Assert.Equal("", oAlterel.GetConstraintIdentifier(oMate))

            ' Fields: name, "part" or "assembly", "Grounded@" with the point only when grounded,
            ' "Flexible", then empty fields.
            Assert.Equal("boden#1;part;Grounded@(1,5|0|0);;;", oAlterel.GetComponentIdentifier(oFloor))
            Assert.Equal("lukendeckel?neu#1;assembly;;Flexible;;", oAlterel.GetComponentIdentifier(oCover))
            ' Hole features give their lowercase name; thread features use ExtendedName without
            ' parentheses; an extrusion gives "".
            Assert.Equal("bohrung?a;HoleFeature;", oAlterel.GetFeatureIdentifier(New PartFeature With {.Name = "Bohrung_a", .Type = ObjectTypeEnum.kHoleFeatureObject}))
            Assert.Equal("m10x1.5;ThreadFeature;", oAlterel.GetFeatureIdentifier(New PartFeature With {.ExtendedName = "(M10x1.5)", .Type = ObjectTypeEnum.kThreadFeatureObject}))
            Assert.Equal("", oAlterel.GetFeatureIdentifier(New PartFeature With {.Name = "Extrusion1", .Type = ObjectTypeEnum.kExtrudeFeatureObject}))
            ' UCS1 becomes "bks1"; the six fields follow from the expressions, unset ones stay
            ' empty, and "deg" is written "grd".
            Dim oUCS As New UserCoordinateSystem With {.Name = "UCS1"}
            oUCS.XOffset.Expression = "10 mm"
            oUCS.ZAngle.Expression = "90 deg"
            Assert.Equal("bks1;10 mm;;;;;90 grd;", oAlterel.GetUCSIdentifier(oUCS))
            ' "Work Plane1" gives "arbeitsebene1;arbeitsebene;"; a coordinate system element gives
            ' "".
            Assert.Equal("arbeitsebene1;arbeitsebene;", oAlterel.GetWorkObjectIdentifier(New WorkPlane With {.Name = "Work Plane1"}))
            Assert.Equal("", oAlterel.GetWorkObjectIdentifier(New WorkPlane With {.Name = "XY Plane", .IsCoordinateSystemElement = True}))
            Assert.Equal("kehlnaht 1;", oAlterel.GetWeldIdentifier(New Weld With {.Name = "Kehlnaht 1"}))
        End Using
    End Sub

    ''' <summary>
    ''' Namen und Werte: Übersetzung der Inventor-Namen, Großschreibung nach [Schreibweisen] und
    ''' [Grossschreibung], Ausdrücke und Punkte im Zahlformat der INI-Dateien (Komma), Vergleich
    ''' mit Toleranz ("±") und Alternativen (":" bei Werten, "$" bei Punkten).
    ''' </summary>
    <Fact>
    Public Sub NamesAndValuesAreTranslatedAndMatched()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()

            ' With False the translated name keeps its case; by default it is lowercased.
            Assert.Equal("Arbeitsebene2", oAlterel.TranslateEntityName("Work Plane2", False))
            Assert.Equal("yz-ebene", oAlterel.TranslateEntityName("YZ Plane"))
            ' The ":n" suffix is kept; an already German "Tangential:1" passes unchanged.
            Assert.Equal({"Tangential:2", "Tangential:1", "Einfuegen:1"}, {oAlterel.TranslateConstraintName("Tangent:2"), oAlterel.TranslateConstraintName("Tangential:1"), oAlterel.TranslateConstraintName("Insert:1", True)})
            ' After "-" and "(" words start uppercase; "din" and "rahmen" come out all in
            ' capitals.
            Assert.Equal("DIN-Scheibe_2", oAlterel.ComponentToUpper("din-scheibe_2"))
            Assert.Equal("XY-Ebene", oAlterel.ComponentToUpper("xy-ebene"))
            Assert.Equal("RAHMEN?Links-(Innen)", oAlterel.ComponentToUpper("rahmen?links-(innen)"))

            ' The leading blank goes, trailing zeros drop ("10.500" to "10,5", "2.000" to "2"),
            ' and "deg" becomes "grd".
            Assert.Equal("10,5 mm + 2 grd", oAlterel.ReduceExpression(" 10.500 mm + 2.000 deg"))
            ' -1e-9 is written as 0; a Nothing vector gives "(0|0|0)".
            Assert.Equal("(1,5|0|-200)", oAlterel.WritePoint(New Point With {.X = 1.5, .Y = -0.000000001, .Z = -200}))
            Assert.Equal("(0|0|0)", oAlterel.WritePoint(CType(Nothing, Vector)))

            ' "5:10±2" accepts 5 or 8 to 12, so 11 matches and 13 does not.
            Assert.True(oAlterel.doMatch("5:10±2", "11"))
            Assert.False(oAlterel.doMatch("5:10±2", "13"))
            ' Each "$" alternative is tried with per-coordinate tolerance; (5|5|6) fits neither.
            Assert.True(oAlterel.doPointsMatch("(0|10±2|0)$(5|5|5)", "(0|11|0)"))
            Assert.True(oAlterel.doPointsMatch("(0|10±2|0)$(5|5|5)", "(5|5|5)"))
            Assert.False(oAlterel.doPointsMatch("(0|10±2|0)$(5|5|5)", "(5|5|6)"))
            ' Zahlen mit Dezimalkomma, wie sie geschrieben werden, auch unter einer Kultur mit Punkt
            Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' The Finally block restores the culture so later tests are unaffected; under en-US,
            ' "10,2" still lies within 10±0,5.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                Assert.True(oAlterel.doMatch("10±0,5", "10,2"))
                Assert.True(oAlterel.doPointsMatch("(1,5|0|0)", "(1,50|0|0)"))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = oCulture
            End Try
        End Using
    End Sub

End Class
