Public Class IniTests

    ''' <summary>
    ''' ALTEREL's INI access on a file of its own: write, read back, read a section and the section
    ''' names, delete a key, empty a section and delete a section.
    ''' </summary>
    <Fact>
    Public Sub IniFileIsWrittenReadAndPruned()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "IniTests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Try
            Dim oAlterel As Global.ALTEREL.ALTEREL = NewAlterel()
            Dim sFile As String = Path.Combine(sDir, "Testat.ini")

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
            oAlterel.INI_EmptySection("Intern", sFile)
            Assert.Empty(oAlterel.INI_ReadSectionKeys("Intern", sFile))
            Assert.Equal("", oAlterel.INI_ReadValue("Intern", "FingerPrint", "", sFile))

            Assert.True(oAlterel.INI_DeleteSection("Kurs", sFile))
            Assert.Equal(New String() {"Intern", ""}, oAlterel.INI_ReadSections(sFile))
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Eine Instanz ohne den Start (New(pasArgs, psCaller) sucht und liest die allgemeine INI,
    ''' Netzlaufwerke und die Teilnehmer-INI); die INI-Zugriffe brauchen keinen Zustand der Instanz.
    ''' </summary>
    Private Function NewAlterel() As Global.ALTEREL.ALTEREL
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Global.ALTEREL.ALTEREL)), Global.ALTEREL.ALTEREL)
    End Function

End Class
