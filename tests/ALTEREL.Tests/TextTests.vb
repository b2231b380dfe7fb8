''' <summary>
''' Checks text lookup with placeholder replacement and the message, input and error dialogs of an
''' ALTEREL started from copies of the shipped settings. DialogAnswers gives each message or input
''' box the next queued answer as it opens, so the queue must follow the call order. asShown keeps
''' the texts in that order for the positional checks at the end.
''' </summary>
Public Class TextTests

    ''' <summary>
    ''' Texte aus [Texte] der allgemeinen bzw. der Teilnehmer-INI oder der Vorgabe, mit Ersetzungen
    ''' (%Replace1%, %LineFeed%, %KursID%, Benutzerplatzhalter), und die Fenster für Meldung,
    ''' Eingabe und Fehler (Einzelheiten ins Fehlerprotokoll); die Antwort ist die Position der
    ''' gewählten Schaltfläche.
    ''' </summary>
    <Fact>
    Public Sub TextsAndDialogsAnswer()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()

            ' The key Fehlt yields the default text here, with %Replace1% taken from the third
            ' argument and %LineFeed% becoming vbCrLf.
            Assert.Equal("Datei a.ipt von Anna" & vbCrLf & "A071", oAlterel.GetText("Fehlt", "Datei %Replace1% von %Vorname%%LineFeed%%KursID%", "a.ipt"))
            Assert.Equal("Datei:" & vbCrLf & vbCrLf & "a.ipt" & vbCrLf & vbCrLf & "fehlt", oAlterel.GetTextReplace("Datei:%Display%%Replace1%fehlt", "a.ipt", "", ""))
            Assert.Equal("Hallo Anna", oAlterel.GetTextUser("Gruss", "Hallo %Vorname%"))
            oAlterel.INI_WriteValue("Texte", "Gruss", "Servus %Vorname%", oSettings.sUserIni)
            ' The value just written to the user INI now wins over the default passed in.
            Assert.Equal("Servus Anna", oAlterel.GetTextUser("Gruss", "Hallo %Vorname%"))
            Assert.Equal("Zeile 1" & vbCrLf & "Zeile 2", oAlterel.AppendText("Zeile 1", "Fehlt", "Zeile 2"))
            Assert.Equal("Zeile 2", oAlterel.AppendText("*", "Fehlt", "Zeile 2"))

            Dim sInput As String = ""
            ' The answers pair with the dialogs in turn: Nein, Drei, typed Anna, an empty OK, then
            ' Abbrechen for the required-input message, and OK for the four boxes after it.
            Using oDialogs As New DialogAnswers("Nein", "Drei", "Anna=>OK", "=>OK", "Abbrechen", "OK", "OK", "OK", "OK")
                Assert.Equal(2, oAlterel.CAD44MessageBox("Weiter?", 4))
                Assert.Equal(3, oAlterel.CAD44MessageBox("Welche?", 0, 0, "top", "left", 10, 10, "block", 3, "Eins", "Zwei", "Drei", 1, "Bitte warten"))
                Assert.Equal(1, oAlterel.CAD44InputBox(sInput, "Name?", False))
                Assert.Equal("Anna", sInput)
                Assert.Equal(2, oAlterel.CAD44InputBox(sInput, "Name?", False))
                ' Buttons value 3 is no valid combination for an input box, so an error box
                ' appears and the call returns 0.
                Assert.Equal(0, oAlterel.CAD44InputBox(sInput, "Name?", 3))
                oAlterel.ExecptionMesageBox("Fehler bei Zeile 3", "Test")
                oAlterel.InitNotOKStopMessage()
                Assert.Equal({"Weiter?", "Welche?", "Name?", "Name?", "Eine Eingabe ist erforderlich", "Wrong button combination for CAD44InputBox"}, oDialogs.asShown.Take(6))
                Assert.StartsWith("Interner BralaNo-Fehler:", oDialogs.asShown(6))
                Assert.Contains("(Test)", oDialogs.asShown(6))
                Assert.Contains("Fehlertext: %LineFeed%Fehler bei%LineFeed% Zeile 3", File.ReadAllText(oAlterel.sCAD44ErrorLogfile))
                Assert.StartsWith("Initialisation Error", oDialogs.asShown(7))
                oAlterel.CAD44InputBox(sInput, "Kurzname?", "", "Mein Titel", True)
                Assert.Equal("Mein Titel", oDialogs.asTitles.Last())
            End Using
        End Using
    End Sub

End Class
