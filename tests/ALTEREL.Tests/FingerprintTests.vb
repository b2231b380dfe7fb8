Public Class FingerprintTests

    ''' <summary>
    ''' Fingerabdrücke und Prüfzahlen: der Datei-Fingerabdruck hängt am internen Namen und an der
    ''' CAD44ID der Datei, die Magic Number an den Schlüsseln von [Erteilte] der Teilnehmer-INI und
    ''' der Kurs-ID, der INI-Fingerabdruck am Inhalt der INI-Datei; jede Änderung daran fällt auf.
    ''' </summary>
    <Fact>
    Public Sub FingerprintsAndMagicNumbersRevealChanges()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start(False, "CAD44tool")
            Dim sInternalName As String = "{4D29B490-49B2-11D0-93C3-7E0706000000}"

            Dim sFingerPrint As String = oAlterel.CalcFingerPrint(sInternalName, "A:07:1:Hubwagen44")
            Assert.Matches("^\{4D29B490-49B2-11D0-93C3-7E0706000000-\d+\}$", sFingerPrint)
            Assert.True(oAlterel.isCalcFingerPrintOK(sInternalName, "a:07:1:hubwagen44", sFingerPrint))
            Assert.False(oAlterel.isCalcFingerPrintOK(sInternalName, "A:07:2:Hubwagen44", sFingerPrint))

            ' In der Datei: Fingerabdruck zur CAD44ID der Datei
            Dim sFile As String = Path.Combine(oSettings.sRoot, "rahmen.ipt")
            Call New Inventor.PartDocument With {.FullFileName = sFile}.Save()
            Assert.True(oAlterel.SetProp(sFile, "CAD44ID", oAlterel.CourseID()))
            oAlterel.WriteFingerPrint(sFile)
            oAlterel.CloseActualPropFile()
            Assert.True(oAlterel.isFileFingerPrintValid(sFile))
            Assert.True(oAlterel.isCalcFingerPrintFromFileOK(sFile, oAlterel.CourseID(), oAlterel.GetProp(sFile, "Fingerabdruck Datei")))
            oAlterel.SetProp(sFile, "CAD44ID", "A:07:2:Hubwagen44")
            oAlterel.CloseActualPropFile()
            Assert.False(oAlterel.isFileFingerPrintValid(sFile))

            Assert.NotEqual(oAlterel.CalcPasswordHash("geheim"), oAlterel.CalcPasswordHash("geheimer"))

            ' Magic Number über [Erteilte]: nur die geschützten Schreiber halten sie aktuell
            Assert.False(oAlterel.CheckMagicNumber())
            oAlterel.INI_WriteValue_Protected("Erteilte", "Hubwagen44:rahmen.ipt", "998")
            Assert.Equal(oAlterel.CalcMagicNumberSection("Erteilte", oSettings.sUserIni, "A:07:1:Hubwagen44"), CInt(oAlterel.INI_ReadValue("Intern", "Magic_Number", "0", oSettings.sUserIni)))
            Assert.True(oAlterel.CheckMagicNumber())
            oAlterel.INI_WriteValue("Erteilte", "Hubwagen.I", "OK", oSettings.sUserIni)
            Assert.False(oAlterel.CheckMagicNumber())
            oAlterel.INI_DeleteValue_Protected("Erteilte", "Hubwagen44:rahmen.ipt")
            Assert.True(oAlterel.CheckMagicNumber())
            Assert.NotEqual(oAlterel.CalcMagicNumber(), oAlterel.CalcMagicNumber("A:07:2:Hubwagen44"))

            ' INI-Fingerabdruck
            oAlterel.SetINIFingerPrint(oSettings.sGeneralIni)
            Assert.Equal(oAlterel.CalcINIFingerPrint(oSettings.sGeneralIni), CInt(oAlterel.INI_ReadValue("Intern", "FingerPrint", "0", oSettings.sGeneralIni)))
            Assert.True(oAlterel.isINIFingerPrintUpToDate(oSettings.sGeneralIni))
            oAlterel.INI_WriteValue("Kurs", "Aktiv", "N", oSettings.sGeneralIni)
            Assert.False(oAlterel.isINIFingerPrintUpToDate(oSettings.sGeneralIni))
        End Using
    End Sub

End Class
