Public Class ParticipantTests

    ''' <summary>
    ''' Teilnehmer und Testate: Testatstand je Stufe (Hubwagen.I ab Stufe 1, Hubwagen.II ab Stufe 2)
    ''' aus [Erteilte] oder einer Ergebnisdatei, Teilnehmerlisten nach Raum oder Klasse, Abgleich
    ''' von Kurs-, Daten- und Teilnehmerdatei, erlaubte Fehler, Projekt eines Testats, Kursstopp,
    ''' Vorgabe für das Zeigen übereinstimmender Daten.
    ''' </summary>
    <Fact>
    Public Sub ParticipantCertificatesListsAndCourseFiles()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Dim iScore As Integer

            oAlterel.INI_WriteValue("Erteilte", "Hubwagen.I", "OK", oSettings.sUserIni)
            Assert.Equal("1:     | ■", oAlterel.ParticipantLevel("1", 1, 1, iScore, ""))
            Assert.Equal(2, iScore)
            Assert.Equal("1:     | ■○", oAlterel.ParticipantLevel("1", 2, 4, iScore, ""))
            Assert.Equal(3, iScore)
            Dim sResults As String = Path.Combine(oSettings.sRoot, "Ergebnisse.ini")
            oAlterel.INI_WriteValue("A:07:2:Hubwagen44", "Hubwagen.I", "OK", sResults)
            oAlterel.INI_WriteValue("A:07:2:Hubwagen44", "Hubwagen.II", "OK", sResults)
            Assert.Equal("2:     | ■■", oAlterel.ParticipantLevel("2", 2, 0, iScore, sResults, "A:07:2:Hubwagen44"))
            Assert.Equal(1, iScore)

            ' Ohne Klassen zählt der Raum (erstes Feld), mit Klassen alle in Raum 0; die ersten beiden Einträge sind Kopfzeilen
            Dim asRooms As String() = {"Kopf", "Kopf", "r2:b:3:Hubwagen44", "x9:a:1:Hubwagen44", "r1:a:1:Hubwagen44", ""}
            Dim abRooms(2, 25, 4) As Boolean
            Assert.True(oAlterel.FilterEmptyAndSortParticipants(asRooms, abRooms, {"", "r1", "r2"}, "False"))
            Assert.Equal({"r1:a:1:Hubwagen44", "r2:b:3:Hubwagen44"}, asRooms)
            Assert.True(abRooms(2, 1, 2) And abRooms(1, 0, 0) And Not abRooms(0, 0, 0))
            Dim asClass As String() = {"Kopf", "Kopf", "A:7:1:Hubwagen44", "A:b:2:Hubwagen44"}
            Dim abClass(0, 25, 4) As Boolean
            Assert.True(CBool(oAlterel.FilterEmptyAndSortParticipants(asClass, abClass, {""})))
            Assert.Equal({"A:b:2:Hubwagen44"}, asClass)
            Assert.True(abClass(0, 1, 1))

            ' Kurs-, Daten- und Teilnehmerdatei nennen denselben Kurs
            Dim sIni As String = Path.Combine(oSettings.sRoot, "Kurs.ini")
            Dim sData As String = Path.Combine(oSettings.sRoot, "Daten.ini")
            Dim sParticipants As String = Path.Combine(oSettings.sRoot, "Teilnehmer.ini")
            oAlterel.INI_WriteValue("Kurs", "Kurs", "Hubwagen44", sIni)
            oAlterel.INI_WriteValue("Kurs", "Kurstyp", "Hubwagen", sIni)
            oAlterel.INI_WriteValue("Kursresultate", "Kurs", "Hubwagen44", sData)
            oAlterel.INI_WriteValue("Kursteilnehmer", "Kurs", "Hubwagen44", sParticipants)
            Assert.False(oAlterel.FilesInconsistent(sData, sIni, sParticipants))
            oAlterel.INI_WriteValue("Kursteilnehmer", "Kurs", "Hubwagen45", sParticipants)
            Using oDialogs As New DialogAnswers()
                Assert.True(oAlterel.FilesInconsistent(sData, sIni, sParticipants))
                Assert.Equal({"Participiants and data file are inconsistent"}, oDialogs.asShown)
            End Using

            ' Erlaubte Fehler je Projektdatei: eigener Code, 998 alle, 000 keiner
            Dim sLabel As String = "E12"
            oAlterel.INI_WriteValue("Erteilte", "Hubwagen44:rahmen.ipt", "E12;Betreuer", oSettings.sUserIni)
            Assert.True(CBool(oAlterel.isFaultPermitted("rahmen.ipt", "Hubwagen44", sLabel)))
            sLabel = "E13"
            Assert.False(CBool(oAlterel.isFaultPermitted("rahmen.ipt", "Hubwagen44", sLabel)))
            oAlterel.INI_WriteValue("Erteilte", "Hubwagen44:rahmen.ipt", "998", oSettings.sUserIni)
            Assert.True(CBool(oAlterel.isFaultPermitted("rahmen.ipt", "Hubwagen44", sLabel)))
            Assert.Equal("998", sLabel)
            oAlterel.INI_WriteValue("Erteilte", "Hubwagen44:rahmen.ipt", "000", oSettings.sUserIni)
            Assert.False(CBool(oAlterel.isFaultPermitted("rahmen.ipt", "Hubwagen44", sLabel)))
            Assert.Equal("000", sLabel)

            ' Projekt eines Testats: eingetragen, oder nach dem Typ aus dem Vornamen gebildet
            oAlterel.INI_WriteValue("Hubwagen.V", "Type", "V", oSettings.sGeneralIni)
            Assert.Equal("Hubwagen44", oAlterel.GetProject("Hubwagen.I"))
            Assert.Equal("Anna_I", oAlterel.GetProject("Hubwagen.V"))
            Assert.Equal("", oAlterel.GetProject("Hubwagen.X"))

            Assert.False(oAlterel.isCourseOnHalt())
            oAlterel.INI_WriteValue("Kurs", "Aktiv", "N", oSettings.sGeneralIni)
            Assert.True(oAlterel.isCourseOnHalt())

            ' Ohne MatchedDataShown in der Teilnehmer-INI gilt die Vorgabe: übereinstimmende Daten zeigen
            oAlterel.INI_DeleteValue("Allgemein", "MatchedDataShown", oSettings.sUserIni)
            Assert.True(oSettings.Start().bMatchedDataShown)
        End Using
    End Sub

    ''' <summary>
    ''' Anderer Partner: ein Projekt aus [AndererPartner-Kurstyp] wird mit dem Partner (und Pfad)
    ''' aus [Teilnehmer] Project:&lt;Projekt&gt; bearbeitet, die übrigen mit dem eigenen Partner.
    ''' </summary>
    <Fact>
    Public Sub OtherPartnerForListedProjects()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Assert.True(oAlterel.isOtherPartnerPossible("Hubwagen45"))      'mitgeliefert: [AndererPartner-Hubwagen] Projekt01=Hubwagen45
            Assert.Equal("1", oAlterel.OtherPartner("Hubwagen45"))
            oAlterel.INI_WriteValue("Teilnehmer", "Project:Hubwagen45", "3;" & oSettings.sRoot & "\partner3", oSettings.sUserIni)
            oAlterel = oSettings.Start()
            Assert.True(oAlterel.isOtherPartnerPossible("Hubwagen45"))
            Assert.Equal("3", oAlterel.OtherPartner("Hubwagen45"))
            Assert.Equal(oSettings.sRoot & "\partner3\", oAlterel.OtherPartnerPath("x\", "Hubwagen45"))
            Assert.False(oAlterel.isOtherPartnerPossible("Hubwagen44"))
            Assert.Equal("1", oAlterel.OtherPartner("Hubwagen44"))
        End Using
    End Sub

End Class
