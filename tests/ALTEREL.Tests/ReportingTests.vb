Public Class ReportingTests

    ''' <summary>
    ''' Gruppen- und Partner-INI unter der Kurs-ID und die Berichtsdatei (ReportTransferMode=0:
    ''' Report-A071-Hubwagen44.ini in AdminDataPath, keine Übertragung): Einträge werden
    ''' unterschrieben; ein Eintrag an der Unterschrift vorbei macht die Datei ungültig, und das
    ''' nächste Löschen baut den Abschnitt aus den Teilnehmerdaten neu auf.
    ''' </summary>
    <Fact>
    Public Sub GroupPartnerAndReportingFilesAreWrittenAndSigned()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Dim sCourseID As String = oAlterel.CourseID()

            ' Gruppen-INI: Abschnitt ist die Kurs-ID
            Assert.True(oAlterel.GROUPINI_WriteValue("Stand", "3"))
            Assert.Equal("3", oAlterel.INI_ReadValue(sCourseID, "Stand", "", Path.Combine(oSettings.sRoot, "gruppe", "Service44", "Testat.ini")))
            Assert.Equal("3", oAlterel.GROUPINI_ReadValue("Stand", ""))
            Assert.Equal({"Stand=3" & vbNullChar, Nothing}, oAlterel.GROUPINI_ReadSection())
            Assert.True(oAlterel.GROUPINI_DeleteValue("Stand"))
            Assert.Equal("weg", oAlterel.GROUPINI_ReadValue("Stand", "weg"))
            oAlterel.GROUPINI_WriteValue("Stand", "4")
            oAlterel.GROUPINI_DeleteSection()
            Assert.Equal("weg", oAlterel.GROUPINI_ReadValue("Stand", "weg"))
            Assert.True(oAlterel.PARTNERINI_WriteValue("Projekt", "Hubwagen45"))
            Assert.Equal("Hubwagen45", oAlterel.INI_ReadValue("Partner", "Projekt", "", Path.Combine(oSettings.sRoot, "gruppe", "Service44", "Partner1.ini")))

            ' Berichtsdatei
            Dim sReport As String = oAlterel.sReportingFile
            Assert.Equal(oSettings.sRoot & "\home\Service44\Report-A071-Hubwagen44.ini", sReport)
            Assert.True(oAlterel.REPORTING_WriteValue("Hubwagen.I", "OK", True))
            Assert.True(oAlterel.REPORTING_WriteValue("Notiz", "ohne Unterschrift", True, "Betreuer"))
            Assert.Equal("OK", oAlterel.REPORTING_ReadValue("Hubwagen.I", ""))
            Assert.Equal({"Hubwagen.I"}, oAlterel.REPORTING_ReadSectionKeys())
            Assert.Equal({"Notiz=ohne Unterschrift" & vbNullChar, Nothing}, oAlterel.REPORTING_ReadSection("Betreuer"))
            Assert.True(oAlterel.isReportingFile(sReport, sCourseID))
            Assert.True(oAlterel.isValidReportingFile(sReport, sCourseID))

            ' Ein Testat an der Unterschrift vorbei: ungültig, das Löschen baut den Abschnitt aus den
            ' Teilnehmerdaten und [Erteilte] der Teilnehmer-INI (gültige Magic Number) neu auf
            oAlterel.INI_WriteValue_Protected("Erteilte", "Hubwagen.I", "OK")
            oAlterel.INI_WriteValue(sCourseID, "Hubwagen.II", "OK", sReport)
            Assert.False(oAlterel.isValidReportingFile(sReport, sCourseID))
            Assert.True(oAlterel.REPORTING_DeleteValue("Notiz"))
            Assert.Equal({"Kennung", "Vorname", "Level", "DatenProtokollieren", "DatenTeilen", "IsTutor", "Hubwagen.I"}, oAlterel.REPORTING_ReadSectionKeys())
            Assert.Equal({"amuster", "OK"}, {oAlterel.REPORTING_ReadValue("Kennung", ""), oAlterel.REPORTING_ReadValue("Hubwagen.I", "")})
            Assert.True(oAlterel.isValidReportingFile(sReport, sCourseID))

            ' Unterschreiben (Übertragung ist aus) und Abschnitte löschen
            oAlterel.REPORTING_WriteValue("Hubwagen.II", "OK")
            Assert.False(oAlterel.isValidReportingFile(sReport, sCourseID))
            oAlterel.SignReportingFileWithTransfer("Hubwagen.II")
            Assert.True(oAlterel.isValidReportingFile(sReport, sCourseID))
            ' Löschen unter einer anderen Kurs-ID trifft deren Abschnitt
            oAlterel.REPORTING_WriteValue("Hubwagen.I", "OK", False, "", "", "A:07:2:Hubwagen44")
            Assert.True(oAlterel.REPORTING_DeleteValue("Hubwagen.I", False, "", "", "A:07:2:Hubwagen44", False))
            Assert.Equal({"weg", "OK"}, {oAlterel.REPORTING_ReadValue("Hubwagen.I", "weg", "A:07:2:Hubwagen44"), oAlterel.REPORTING_ReadValue("Hubwagen.I", "")})
            Assert.True(oAlterel.REPORTING_DeleteSection(True, "Betreuer"))
            Assert.Equal("weg", oAlterel.REPORTING_ReadValue("Notiz", "weg", "Betreuer"))
            Assert.True(oAlterel.REPORTING_DeleteSection())
            Assert.Empty(oAlterel.REPORTING_ReadSectionKeys())
            Assert.True(oAlterel.isValidReportingFile(sReport, sCourseID))

            ' ReportTransferMode=2: Berichte in die Gruppen-INI; ein Start braucht Gruppen- und
            ' Partner-INI (Partner%Partner%.ini), beide gibt es seit dem ersten Start
            File.WriteAllText(oSettings.sGeneralIni, File.ReadAllText(oSettings.sGeneralIni).Replace("ReportTransferMode=0", "ReportTransferMode=2"))
            Using oDialogs As New DialogAnswers()
                oAlterel = oSettings.Start()
                Assert.True(oAlterel.bInitOK)
                Assert.Equal(Path.Combine(oSettings.sRoot, "gruppe", "Service44", "Testat.ini"), oAlterel.sReportingFile.Replace("\", "/"))
                File.Delete(Path.Combine(oSettings.sRoot, "gruppe", "Service44", "Partner1.ini"))
                Assert.False(oSettings.Start().bInitOK)
                Assert.Contains("Partner1.ini", oDialogs.asShown.Single())
            End Using
        End Using
    End Sub

End Class
