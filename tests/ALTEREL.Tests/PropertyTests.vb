''' <summary>
''' Checks property access on part files through an instance started with False and "CAD44tool". A
''' plain Start() at the end reads nothing. Each group of SetProp calls ends with
''' CloseActualPropFile before GetProp reads the values back. rahmen.ipt starts empty, while
''' fremd.ipt carries an older "ALTEREL" set (Version 1.07, Startzahl 5, Alt) to show what reading
''' and writing do to an existing set. The same file then fills a list view and a combo box, and a
''' bare PartDocument at iDebugLevel 3 shows the set being added to its user properties.
''' </summary>
Public Class PropertyTests

    ''' <summary>
    ''' Eigenschaften einer Inventor-Datei über den Apprentice-Server (für Werkzeuge, nicht fürs
    ''' Addin): ALTEREL-Eigenschaften legen den Satz "ALTEREL" (Version 1.08) an, die versteckte ID
    ''' steht mit 64 Leerzeichen in "Catalog Web Link" und fällt ohne sie auf, unbekannte Namen
    ''' kommen in die Benutzereigenschaften; Listenansicht und Auswahlliste zeigen die Eigenschaften.
    ''' </summary>
    <Fact>
    Public Sub PropertiesAreWrittenAndReadThroughApprentice()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start(False, "CAD44tool")
            Dim sFile As String = Path.Combine(oSettings.sRoot, "rahmen.ipt")
            Dim sOther As String = Path.Combine(oSettings.sRoot, "fremd.ipt")
            ' rahmen.ipt is saved first so SetProp has a file to open; "fehlt.ipt", never saved,
            ' reads "@FEHLER@".
            Call New Inventor.PartDocument With {.FullFileName = sFile}.Save()
            Dim oOld As New Inventor.PartDocument With {.FullFileName = sOther}
            With oOld.PropertySets.Add("ALTEREL")
                .Add("1.07", "Version")
                .Add("5", "Startzahl")
                .Add("x", "Alt")
            End With
            oOld.Save()
            Dim sResult As String = ""

            Assert.True(oAlterel.SetProp(sFile, "Generator", "bralano 44.1"))
            Assert.True(oAlterel.SetProp(sFile, "Part Number", "4711, alt"))
            Assert.True(oAlterel.SetProp(sFile, "Versteckte-ID", "amuster"))
            Assert.True(oAlterel.SetProp(sFile, "Versteckte-Vendor-ID", "ALTEREL"))
            Assert.True(oAlterel.SetProp(sFile, "Sichtbare-Vendor-ID", "default"))
            ' SetProp returns False for "Zusatz" yet GetProp later reads "neu", so False does not
            ' mean nothing was stored; FullFileName is refused and still reads the path.
            Assert.False(oAlterel.SetProp(sFile, "Zusatz", "neu"))
            Assert.False(oAlterel.SetProp(sFile, "FullFileName", "anders.ipt"))
            oAlterel.CloseActualPropFile()

            ' Version "1.08" and Geometriefehler "NEW" appear without being written; with
            ' "numeric", the unset Startzahl and Masse read "0".
            Assert.Equal({"bralano 44.1", "1.08", "NEW", "0", "0"}, {"Generator", "Version", "Geometriefehler", "Startzahl", "Masse"}.Select(Function(s) oAlterel.GetProp(sFile, s, "numeric")))
            ' TruncateProp and TruncatePropReadOnly both cut "4711, alt" at the comma.
            Assert.Equal({"4711, alt", "4711", "4711", "neu", sFile}, {oAlterel.GetProp(sFile, "Part Number"), oAlterel.TruncateProp(sFile, "Part Number"), oAlterel.TruncatePropReadOnly(sFile, "Part Number"), oAlterel.GetProp(sFile, "Zusatz"), oAlterel.GetProp(sFile, "FullFileName")})
            Assert.Equal(Space(64) & "amuster", oAlterel.GetProp(sFile, "Catalog Web Link"))
            Assert.Equal("", oAlterel.GetProp(sFile, "Sichtbare-Vendor-ID"))
            ' With the spaces present, CorrectHiddenValue returns True and puts the bare ID in
            ' sResult.
            Assert.True(oAlterel.CorrectHiddenValue(sFile, sResult, "Versteckte-ID"))
            Assert.Equal("amuster", sResult)
            Assert.True(oAlterel.CorrectHiddenValue(sFile, sResult, "Versteckte-Vendor-ID"))
            ' SetNewProp only writes a property that is not there yet, so the second call returns
            ' False.
            Assert.True(oAlterel.SetNewProp(sFile, "Pruefer", "mbetreuer"))
            Assert.False(oAlterel.SetNewProp(sFile, "Pruefer", "anders"))
            Assert.Equal("@FEHLER@", oAlterel.GetProp(Path.Combine(oSettings.sRoot, "fehlt.ipt"), "Generator"))

            ' Alter ALTEREL-Satz: nur lesend bleibt er, wie er ist; versteckte ID ohne ihre Leerzeichen
            Assert.Equal("", oAlterel.GetPropReadOnly(sOther, "Generator"))
            ' Writing Catalog Web Link directly stores the value without the 64 spaces; GetProp
            ' then shows the ID in parentheses and CorrectHiddenValue returns False.
            oAlterel.SetProp(sOther, "Catalog Web Link", "bmuster")
            oAlterel.CloseActualPropFile()
            Assert.Equal("(bmuster)", oAlterel.GetProp(sOther, "Versteckte-ID"))
            Assert.False(oAlterel.CorrectHiddenValue(sOther, sResult, "Versteckte-ID"))
            ' Schreiben einer ALTEREL-Eigenschaft bringt den Satz auf 1.08; Zähler bleiben
            oAlterel.SetProp(sOther, "Generator", "bralano 44.2")
            oAlterel.CloseActualPropFile()
            ' After Generator is written, Version reads 1.08, Startzahl keeps 5 and Alt reads
            ' "@FEHLER@".
            Assert.Equal({"1.08", "5", "@FEHLER@"}, {"Version", "Startzahl", "Alt"}.Select(Function(s) oAlterel.GetProp(sOther, s)))

            Dim oListView As New ListView
            oAlterel.iPropertiesFillListView(oListView, sFile, "ALTEREL")
            ' The list view has one row per entry of asCAD44PropertySetItems, with the value in
            ' subitem 1.
            Assert.Equal(oAlterel.asCAD44PropertySetItems.Length, oListView.Items.Count)
            Assert.Equal("bralano 44.1", oListView.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "Generator").SubItems(1).Text)
            Dim oComboBox As New ComboBox
            oAlterel.FilliPropertiesComboBox(oComboBox, sFile)
            ' The combo box must hold at least these three names, among them the Pruefer property
            ' added by SetNewProp.
            Assert.Subset(New HashSet(Of Object)(oComboBox.Items.Cast(Of Object)), New HashSet(Of Object)({"Part Number", "Generator", "Pruefer"}))

            ' Debug-Stufe über 2: die ALTEREL-Eigenschaften kommen zu den Benutzereigenschaften, deren eigene bleiben
            Dim oUserDoc As New Inventor.PartDocument
            oUserDoc.PropertySets("Inventor User Defined Properties").Add("Meier", "Kunde")
            ' iDebugLevel is raised before AddCAD44PropertySet; the existing "Kunde" stays and
            ' Version 1.08 joins it.
            oAlterel.iDebugLevel = 3
            oAlterel.AddCAD44PropertySet(oUserDoc.PropertySets)
            Assert.Equal({"Meier", "1.08"}, {"Kunde", "Version"}.Select(Function(s) oUserDoc.PropertySets("Inventor User Defined Properties")(s).Value))

            ' Im Addin liest ALTEREL keine Dateieigenschaften
            Assert.Equal("", oSettings.Start().GetProp(sFile, "Generator"))
        End Using
    End Sub

End Class
