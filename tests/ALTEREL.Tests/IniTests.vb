Public Class IniTests

    ''' <summary>
    ''' ALTEREL's INI access on a file of its own: write, read back, read a section and the section
    ''' names, delete a key, empty a section and delete a section.
    ''' </summary>
    <Fact>
    Public Sub IniFileIsWrittenReadAndPruned()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Dim sFile As String = Path.Combine(oSettings.sRoot, "Neu.ini")

            ' Der erste Schreibzugriff legt die Datei an; Abschnitte und Schlüssel ohne Groß-/Kleinschreibung
            Assert.True(oAlterel.INI_WriteValue("Kurs", "Aktiv", "Y", sFile))
            Assert.True(oAlterel.INI_WriteValue("Kurs", "Name", " ""Gruppe 7"" ", sFile))
            Assert.True(oAlterel.INI_WriteValue("Intern", "FingerPrint", "42", sFile))
            Assert.True(oAlterel.INI_WriteValue("KURS", "aktiv", "N", sFile))
            Assert.Equal("N", oAlterel.INI_ReadValue("kurs", "AKTIV", "", sFile))
            Assert.Equal("Gruppe 7", oAlterel.INI_ReadValue("Kurs", "Name", "", sFile))
            Assert.Equal("fehlt", oAlterel.INI_ReadValue("Kurs", "Fehlt", "fehlt", sFile))

            ' Abschnitt: je Eintrag "Schlüssel=Wert" mit seinem Nullzeichen, dahinter ein leerer Platz
            Assert.Equal(New String() {"Aktiv=N" & vbNullChar, "Name=""Gruppe 7""" & vbNullChar, Nothing}, oAlterel.INI_ReadSection("Kurs", sFile))
            Assert.Equal(New String() {"Kurs", "Intern", ""}, oAlterel.INI_ReadSections(sFile))

            Assert.True(oAlterel.INI_DeleteValue("Kurs", "Aktiv", sFile))
            Assert.Equal("weg", oAlterel.INI_ReadValue("Kurs", "Aktiv", "weg", sFile))

            ' Geleerter Abschnitt: keine Schlüssel mehr, der Abschnitt selbst bleibt
            Assert.True(oAlterel.INI_EmptySection("Intern", sFile))
            Assert.Empty(oAlterel.INI_ReadSectionKeys("Intern", sFile))
            Assert.Equal("", oAlterel.INI_ReadValue("Intern", "FingerPrint", "", sFile))

            Assert.True(oAlterel.INI_DeleteSection("Kurs", sFile))
            Assert.Equal(New String() {"Intern", ""}, oAlterel.INI_ReadSections(sFile))
        End Using
    End Sub

End Class
