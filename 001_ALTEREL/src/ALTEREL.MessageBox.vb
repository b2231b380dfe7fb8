Partial Public Class ALTEREL

    ''' <summary>
    ''' Kurzform: Text und Schaltflächensatz (0 OK, 1 OK/Abbrechen, 3 Ja/Nein/Abbrechen, 4 Ja/Nein ...),
    ''' Fenster in der Bildschirmmitte. Rückgabe wie die lange Form.
    ''' </summary>
    Public Function CAD44MessageBox(ByVal psMessageText As String, ByVal piButtons As Integer) As Integer
        Return CAD44MessageBox(psMessageText, 0, 0, "center", "center", 0, 0, "center", piButtons, "", "", "", -1, "")
    End Function

    ''' <summary>
    ''' Zeigt psMessageText in einem CAD44MsgBox-Fenster (immer im Vordergrund) und wartet auf die
    ''' Antwort. Höhe/Breite 0 = nach dem Text; Platzierung "top"/"center"/"bottom" und
    ''' "left"/"center"/"right", X/Y als Abstand vom gewählten Rand; Schaltflächen "left"/"center"/
    ''' "right"/"block"; psButton1-3 ersetzen die Beschriftung; piButtonFocus 1-3 (sonst die erste).
    ''' Rückgabe: Position der gewählten Schaltfläche, 1 = OK/Ja/erste, 2 = Abbrechen/Nein/zweite,
    ''' 3 = dritte; Schließen des Fensters gilt als Abbrechen.
    ''' Beginnt der Text mit csNoUrl, werden Adressen im Text nicht als Link angezeigt.
    ''' </summary>
    Public Function CAD44MessageBox(ByVal psMessageText As String,
                                    ByVal piHeight As Integer,
                                    ByVal piWidth As Integer,
                                    ByVal psBoxVerticalPlacement As String,
                                    ByVal psBoxHorizontalPlacement As String,
                                    ByVal piXPosition As Integer,
                                    ByVal piYPosition As Integer,
                                    ByVal psButtonPlacement As String,
                                    ByVal piButtons As Integer,
                                    ByVal psButton1 As String,
                                    ByVal psButton2 As String,
                                    ByVal psButton3 As String,
                                    ByVal piButtonFocus As Integer,
                                    ByVal psWaitMessage As String) As Integer
        Dim oMessageBox As CAD44MsgBox
        Dim bHotLink As Boolean

        If psMessageText Is Nothing Then psMessageText = ""
        bHotLink = Not psMessageText.StartsWith(csNoUrl)
        psMessageText = psMessageText.Replace(csNoUrl, "")
        ' Default Nothing: kein Eingabefeld
        oMessageBox = New CAD44MsgBox(psMessageText, piHeight, piWidth, psBoxVerticalPlacement, psBoxHorizontalPlacement, piXPosition, piYPosition, psButtonPlacement, piButtons, psButton1, psButton2, psButton3, piButtonFocus, psWaitMessage, Nothing, "", bHotLink)
        ' Beschriftungen aus [Texte] erst, wenn die allgemeine INI bekannt ist (Meldungen beim Suchen der INI)
        If Not String.IsNullOrEmpty(sGeneralIniFile) Then
            oMessageBox.sButtonTextOK = GetText(csOK, oMessageBox.sButtonTextOK, "", "", "")
            oMessageBox.sButtonTextCancel = GetText("Cancel", oMessageBox.sButtonTextCancel, "", "", "")
            oMessageBox.sButtonTextRetry = GetText("Retry", oMessageBox.sButtonTextRetry, "", "", "")
            oMessageBox.sButtonTextIgnore = GetText("Ignore", oMessageBox.sButtonTextIgnore, "", "", "")
            oMessageBox.sButtonTextYes = GetText("Yes", oMessageBox.sButtonTextYes, "", "", "")
            oMessageBox.sButtonTextNo = GetText("No", oMessageBox.sButtonTextNo, "", "", "")
        End If
        oMessageBox.TopMost = True                                                        'Nachricht immer vor allen Fenstern
        oMessageBox.sTitle = sCAD44Program
        oMessageBox.ShowDialog()
        CAD44MessageBox = oMessageBox.iResult
        oMessageBox.Dispose()
    End Function

End Class
