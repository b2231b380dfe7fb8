Option Strict Off

Namespace bralano
Partial Public Class StandardAddInServer

    ''' <summary>
    ''' Abschnitt der Teilnehmer-INI (Testat.ini) mit den Ergebnissen der Elementprüfungen. Schlüssel
    ''' "Projekt:Datei" (wie in [Erteilte]), Wert "Komponenten;Konstruktionselemente;Beziehungen;Bemerkung",
    ''' vollständig geprüft ist "OK;OK;OK;" (csAllOKCheckString), ungeprüft ";;;" (csDefaultCheckString).
    ''' </summary>
    Private Const csItemCheckIniSection As String = "Ueberpruefungen"
    ''' <summary>
    ''' Präfix der Ausnahmelisten in ALTEREL.ini: [Ausnahmen-&lt;Code&gt;], z.B. [Ausnahmen-S1] oder
    ''' [Ausnahmen-Con]; jeder Wert ist ein Dateiname bzw. eine Elementkennung.
    ''' </summary>
    Private Const csExceptionIniSection As String = "Ausnahmen-"

#Region "Matching dialogs"

    ''' <summary>
    ''' Gegenstück zu NewComponentTab für Konstruktionselemente: links das gefundene Element
    ''' (psAdditionalConstElem), rechts das erwartete (psMissingConstElem). Ein BKS hat die Felder
    ''' Name;X;Y;Z;Drehwinkel X;Y;Z, Arbeitselemente und Features Name;Typ, Schweißnähte nur den Namen.
    ''' Abweichende Werte werden colStop gefärbt, der erwartete Wert erscheint in colGo.
    ''' </summary>
    Sub NewConstElemTab(ByRef MatchingDialog As MatchingConstElemsDialog, psAdditionalConstElem As String, psMissingConstElem As String, piScore As Integer, Optional psMessage As String = "")
        cad44instance.sDebugProcedure = "NewConstElemTab"
        cad44instance.sDebugPlace = "Start NewConstElemTab"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        Dim ConstElemTab As New TabPage()
        Dim ConstElemControl As New ConstElemUserControl()
        Dim asValueConstElem As String() = psAdditionalConstElem.Split(New Char() {";"c})
        Dim asExpectedConstElem As String() = psMissingConstElem.Split(New Char() {";"c})
        ' Nur ein BKS trägt Ursprung und Drehwinkel (Felder 1 bis 6).
        Dim bValueIsUCS As Boolean = asValueConstElem.GetUpperBound(0) >= 6
        Dim bExpectedIsUCS As Boolean = asExpectedConstElem.GetUpperBound(0) >= 6
        Dim aoValueLabels As Label() = {ConstElemControl.ValueNameLabel, ConstElemControl.ValueXLabel, ConstElemControl.ValueYLabel, ConstElemControl.ValueZLabel,
                                        ConstElemControl.ValueXRotatingAngleLabel, ConstElemControl.ValueYRotatingAngleLabel, ConstElemControl.ValueZRotatingAngleLabel}
        Dim aoExpectedLabels As Label() = {ConstElemControl.ExpectedNameLabel, ConstElemControl.ExpectedXLabel, ConstElemControl.ExpectedYLabel, ConstElemControl.ExpectedZLabel,
                                           ConstElemControl.ExpectedXRotatingAngleLabel, ConstElemControl.ExpectedYRotatingAngleLabel, ConstElemControl.ExpectedZRotatingAngleLabel}
        Dim sActualValue As String
        Dim sExpectedValue As String
        Dim bDifferent As Boolean

        'Name: beim BKS der Name allein, sonst Name mit Typ wie in der Meldung (WriteConstElem)
        If bValueIsUCS Then
            sActualValue = cad44instance.PrettifyComponent(asValueConstElem(0), True, "", True)
        Else
            sActualValue = WriteConstElem(psAdditionalConstElem, True).Trim()
            ConstElemControl.ConstElemLabel.Text = cad44instance.GetText("Element", "Element", "", "", "")
        End If
        If bExpectedIsUCS Then
            sExpectedValue = cad44instance.PrettifyComponent(asExpectedConstElem(0), True, "", False)
        Else
            sExpectedValue = WriteConstElem(psMissingConstElem, False).Trim()
        End If
        If bValueIsUCS And bExpectedIsUCS Then
            bDifferent = Not cad44instance.areEqual(asValueConstElem(0), asExpectedConstElem(0))
        Else
            bDifferent = Not cad44instance.areEqual(psAdditionalConstElem, psMissingConstElem)
        End If
        If bDifferent Then
            ConstElemControl.ValueNameLabel.ForeColor = cad44instance.colStop
            ConstElemControl.ExpectedNameLabel.ForeColor = cad44instance.colGo
            ConstElemControl.ExpectedNameLabel.Visible = True
            ConstElemControl.ExpectedNameLabel.Text = sExpectedValue
        End If
        ConstElemControl.ValueNameLabel.Text = sActualValue

        If bValueIsUCS Or bExpectedIsUCS Then
            'Ursprung X|Y|Z und Drehwinkel X|Y|Z; die Seite ohne BKS bleibt leer
            For iIndexConstElemProperty As Integer = 1 To 6
                sActualValue = ""
                sExpectedValue = ""
                If bValueIsUCS Then sActualValue = asValueConstElem(iIndexConstElemProperty)
                If bExpectedIsUCS Then sExpectedValue = asExpectedConstElem(iIndexConstElemProperty)
                If Not cad44instance.areEqual(sActualValue, sExpectedValue) Then
                    aoValueLabels(iIndexConstElemProperty).ForeColor = cad44instance.colStop
                    aoExpectedLabels(iIndexConstElemProperty).ForeColor = cad44instance.colGo
                    aoExpectedLabels(iIndexConstElemProperty).Visible = True
                    aoExpectedLabels(iIndexConstElemProperty).Text = sExpectedValue
                End If
                aoValueLabels(iIndexConstElemProperty).Text = sActualValue
            Next
        Else
            'Kein BKS: keine Koordinaten anzeigen
            For iIndexConstElemProperty As Integer = 1 To 6
                aoValueLabels(iIndexConstElemProperty).Visible = False
            Next
            ConstElemControl.OriginLabel.Visible = False
            ConstElemControl.XLabel.Visible = False
            ConstElemControl.YLabel.Visible = False
            ConstElemControl.ZLabel.Visible = False
            ConstElemControl.RotatingAngleLabel.Visible = False
            ConstElemControl.XRotatingAngleLabel.Visible = False
            ConstElemControl.YRotatingAngleLabel.Visible = False
            ConstElemControl.ZRotatingAngleLabel.Visible = False
        End If

        ' Score -1: reine Anzeige des Elements; sonst Alternativen fortlaufend nummeriert.
        If piScore = -1 Then
            ConstElemTab.Text = cad44instance.GetText("ConstElem_Properties", "Konstruktionselementeigenschaften", "", "", "")
        Else
            ConstElemTab.Text = cad44instance.GetText("Alternative", "Alternative ", "", "", "") & (MatchingDialog.ConstElemsTabControl.TabPages.Count + 1)
        End If

        If Not cad44instance.isEmpty(psMessage) Then
            ConstElemControl.ConstElemErrorLabel.Visible = True
            ConstElemControl.ConstElemErrorLabel.Text = psMessage
        End If

        ConstElemTab.Controls.Add(ConstElemControl)
        MatchingDialog.ConstElemsTabControl.TabPages.Add(ConstElemTab)
    End Sub

    ''' <summary>
    ''' Wie MatchConstElem für Beziehungen: zeigt die fehlenden Beziehungen mit höchstens
    ''' iMatchingThreshold Unterschieden als Vorschläge für die zusätzliche Beziehung
    ''' (psInventorName ist ihr Name in Inventor) und übernimmt bContinue aus dem Dialog.
    ''' </summary>
    Sub MatchConstraints(
        psAdditionalConstraint As String,
        piMissingConstraints As Integer,
        pasMissingConstraints As String(),
        paiScoringConstraints As Integer(),
        paiScoringIndices As Integer(),
        psInventorName As String,
        pbLastMatchingDialog As Boolean
    )
        cad44instance.sDebugProcedure = "MatchConstraints"
        Dim frmConstraint As New MatchingConstraintsDialog
        For iCheckingIndex As Integer = 0 To piMissingConstraints - 1
            If paiScoringConstraints(iCheckingIndex) < (cad44instance.iMatchingThreshold + 1) Then
                NewConstraintTab(frmConstraint, psAdditionalConstraint, pasMissingConstraints(paiScoringIndices(iCheckingIndex)), paiScoringConstraints(iCheckingIndex), psInventorName, "")
            End If
        Next
        If frmConstraint.ConstraintsTabControl.TabPages.Count = 0 Then
            NewConstraintTab(frmConstraint, psAdditionalConstraint, psAdditionalConstraint, -1, psInventorName, cad44instance.GetText("No_Near_Constraint", "Es wurde keine matchende Beziehung mit weniger als " & (cad44instance.iMatchingThreshold + 1) & " Unterschieden gefunden.", (cad44instance.iMatchingThreshold + 1), "", ""))
        End If
        frmConstraint.Icon = iconCCsmall
        frmConstraint.Text = cad44instance.GetText("Title_Constraint_Matching", "Hinweise zur Fehlerbehebung bei Beziehungen", "", "", "")

        If pbLastMatchingDialog Then
            frmConstraint.ExitButton.Text = cad44instance.GetText("CloseLabel", "Beenden", "", "", "")
            frmConstraint.CancelCheckButton.Visible = False
        End If

        frmConstraint.ShowDialog()
        bContinue = frmConstraint.bContinue
    End Sub

    ''' <summary>
    ''' Wie MatchConstElem für Komponenten: zeigt die fehlenden Komponenten mit höchstens
    ''' iMatchingThreshold Unterschieden als Vorschläge und übernimmt bContinue aus dem Dialog.
    ''' </summary>
    Sub MatchComponents(
        psAdditionalComponent As String,
        piMissingComponents As Integer,
        pasMissingComponents As String(),
        paiScoringComponents As Integer(),
        paiScoringIndices As Integer(),
        pbLastMatchingDialog As Boolean
    )
        cad44instance.sDebugProcedure = "MatchComponents"
        Dim frmComponent As New MatchingComponentsDialog
        For iCheckingIndex As Integer = 0 To piMissingComponents - 1
            If paiScoringComponents(iCheckingIndex) < (cad44instance.iMatchingThreshold + 1) Then
                NewComponentTab(frmComponent, psAdditionalComponent, pasMissingComponents(paiScoringIndices(iCheckingIndex)), paiScoringComponents(iCheckingIndex), "")
            End If
        Next
        If frmComponent.ComponentTabControl.TabPages.Count = 0 Then
            NewComponentTab(frmComponent, psAdditionalComponent, psAdditionalComponent, -1, cad44instance.GetText("No_Near_Component", "Es wurde keine matchende Komponente mit weniger als " & (cad44instance.iMatchingThreshold + 1) & " Unterschieden gefunden.", (cad44instance.iMatchingThreshold + 1), "", ""))
        End If
        frmComponent.Icon = iconCComponentsmall
        frmComponent.Text = cad44instance.GetText("Title_Component_Matching", "Hinweise zur Fehlerbehebung bei Komponenten", "", "", "")

        If pbLastMatchingDialog Then
            frmComponent.ExitButton.Text = cad44instance.GetText("CloseLabel", "Beenden", "", "", "")
            frmComponent.CancelCheckButton.Visible = False
        End If

        frmComponent.ShowDialog()
        bContinue = frmComponent.bContinue
    End Sub

#End Region

#Region "Item checks"

    ''' <summary>
    ''' Hält das Ergebnis ("OK"/"NotOK") einer Prüfart für die Datei im Projekt fest, ob der
    ''' Benutzer die Prüfung gestartet hat oder das Speichern.
    ''' </summary>
    Sub WriteItemCheck(pbUserCheck As Boolean, psFile As String, psProject As String, psKind As String, psStatus As String, psRemark As String)
        Dim iKindIndex As Integer
        Select Case psKind
            Case ALTEREL.ALTEREL.csCAD44Component
                iKindIndex = 0
            Case ALTEREL.ALTEREL.csCAD44ConstElem
                iKindIndex = 1
            Case ALTEREL.ALTEREL.csCAD44Constraint
                iKindIndex = 2
            Case Else
                Exit Sub
        End Select

        Dim sKey As String = psProject & ALTEREL.ALTEREL.csIniIDSeperator & psFile
        Dim asChecks As String() = cad44instance.INI_ReadValue(csItemCheckIniSection, sKey, ALTEREL.ALTEREL.csDefaultCheckString, cad44instance.sUserIniFile).Split(New Char() {";"c})
        ' Drei Prüfarten und die Bemerkung; mit leerer Bemerkung ergibt Join z.B. "OK;OK;OK;".
        ReDim Preserve asChecks(3)
        asChecks(iKindIndex) = psStatus
        asChecks(3) = psRemark
        cad44instance.INI_WriteValue(csItemCheckIniSection, sKey, Join(asChecks, ";"), cad44instance.sUserIniFile)
    End Sub

    ''' <summary>
    ''' Für Dateien, die nicht geprüft werden (STEP, Inhaltscenter, gelieferte Dateien): gilt für
    ''' alle drei Prüfarten als bestanden.
    ''' </summary>
    Sub WriteItemCheckWithOutTest(pbUserCheck As Boolean, psFile As String, psProject As String)
        cad44instance.INI_WriteValue(csItemCheckIniSection, psProject & ALTEREL.ALTEREL.csIniIDSeperator & psFile, ALTEREL.ALTEREL.csAllOKCheckString, cad44instance.sUserIniFile)
    End Sub

    ''' <summary>
    ''' True, wenn für die Datei alle drei Prüfungen mit OK eingetragen sind. Dateien, die eine
    ''' Prüfung nur ohne Test eintragen würde (STEP, Inhaltscenter, nicht zu prüfende gelieferte
    ''' Dateien), gelten als vollständig geprüft.
    ''' </summary>
    Function CompleteItemCheckOK(psFile As String, psProject As String, poDocument As Inventor.Document) As Boolean
        If isStepGeneratedFile(poDocument) Or isContentCenterFile(poDocument) Then Return True
        If Not isFileToCheck(poDocument) Then Return True
        Dim sChecks As String = cad44instance.INI_ReadValue(csItemCheckIniSection, psProject & ALTEREL.ALTEREL.csIniIDSeperator & psFile, ALTEREL.ALTEREL.csDefaultCheckString, cad44instance.sUserIniFile)
        Return sChecks.StartsWith(ALTEREL.ALTEREL.csAllOKCheckString)
    End Function

    ''' <summary>
    ''' Hängt psItem an das (auch leere) Array an.
    ''' </summary>
    Sub AddItemToStringArray(ByRef pasArray As String(), psItem As String)
        ReDim Preserve pasArray(pasArray.GetUpperBound(0) + 1)
        pasArray(pasArray.GetUpperBound(0)) = psItem
    End Sub

    ''' <summary>
    ''' Vorspann der Ergebnismeldung, wenn gegen eine Version der Datei (Buchstabe a..psEndVersion)
    ''' geprüft wurde. Ohne Version bleibt er leer.
    ''' </summary>
    Function PreviousVersionText(psPreviousVersion As String, psEndVersion As String, psDerivatedFile As String, psCheckFile As String, piFaultItems As Integer) As String
        If cad44instance.isEmpty(psPreviousVersion) Then Return ""
        Dim sVersionText As String
        If cad44instance.areEqual(psPreviousVersion, psEndVersion) Then
            sVersionText = cad44instance.GetText("Checked_Against_End_Version", "Die Datei " & psCheckFile & " wurde mit der Version " & psEndVersion & " verglichen.", psCheckFile, psEndVersion, "")
        Else
            sVersionText = cad44instance.GetText("Checked_Against_Previous_Version", "Die Datei " & psCheckFile & " wurde mit der früheren Version " & psPreviousVersion & " (" & psDerivatedFile & ") verglichen.", psCheckFile, psPreviousVersion, psDerivatedFile)
            If piFaultItems = 0 Then
                sVersionText &= " " & cad44instance.GetText("Previous_Version_Reached", "Diese Version ist erreicht, die letzte Version ist " & psEndVersion & ".", psEndVersion, "", "")
            Else
                sVersionText &= " " & cad44instance.GetText("Previous_Version_Not_Reached", "Diese Version ist noch nicht erreicht, die letzte Version ist " & psEndVersion & ".", psEndVersion, "", "")
            End If
        End If
        Return sVersionText & vbNewLine & vbNewLine
    End Function

    ''' <summary>
    ''' Ausnahmecode einer Prüfart: Component - Comp, ConstElem - ConstE, Constraint - Con.
    ''' </summary>
    Function MapKindToException(psKind As String) As String
        Select Case psKind
            Case ALTEREL.ALTEREL.csCAD44Component
                Return ALTEREL.ALTEREL.csExceptionComponent
            Case ALTEREL.ALTEREL.csCAD44ConstElem
                Return ALTEREL.ALTEREL.csExceptionConstElem
            Case ALTEREL.ALTEREL.csCAD44Constraint
                Return ALTEREL.ALTEREL.csExceptionConstraint
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' True, wenn psName in der Ausnahmeliste [Ausnahmen-psExceptionCode] von ALTEREL.ini steht.
    ''' Groß-/Kleinschreibung zählt nicht. Ein Eintrag gilt für den gleichen Namen, für einen Pfad,
    ''' der mit "\Eintrag" endet, und - wenn er wie eine Elementkennung auf ";" endet - für jede
    ''' Kennung, die mit ihm beginnt. Codes werden ganz verglichen (WT/WTO, Con/ConstE).
    ''' </summary>
    Function isException(psName As String, psExceptionCode As String) As Boolean
        Dim asExceptionEntries As String() = {}
        Dim sName As String = psName.ToLower
        cad44instance.FillArray(csExceptionIniSection & psExceptionCode, asExceptionEntries, cad44instance.sGeneralIniFile, -1, False)
        For Each sEntry As String In asExceptionEntries
            If Not String.IsNullOrEmpty(sEntry) Then
                sEntry = sEntry.ToLower
                If cad44instance.areEqual(sName, sEntry) Or sName.EndsWith("\" & sEntry) Then Return True
                If sEntry.EndsWith(";") And sName.StartsWith(sEntry) Then Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "File names"

    ''' <summary>
    ''' Editierabstand (Levenshtein): kleinste Zahl eingefügter, gelöschter oder ersetzter Zeichen,
    ''' die psString1 in psString2 überführt. Groß-/Kleinschreibung zählt.
    ''' </summary>
    Function LevenshteinDistance(psString1 As String, psString2 As String) As Integer
        Dim aiDistance(psString1.Length, psString2.Length) As Integer
        Dim iCost As Integer
        For i As Integer = 0 To psString1.Length
            aiDistance(i, 0) = i
        Next
        For j As Integer = 0 To psString2.Length
            aiDistance(0, j) = j
        Next
        For i As Integer = 1 To psString1.Length
            For j As Integer = 1 To psString2.Length
                If psString1(i - 1) = psString2(j - 1) Then iCost = 0 Else iCost = 1
                aiDistance(i, j) = Math.Min(Math.Min(aiDistance(i - 1, j) + 1, aiDistance(i, j - 1) + 1), aiDistance(i - 1, j - 1) + iCost)
            Next
        Next
        Return aiDistance(psString1.Length, psString2.Length)
    End Function

    ''' <summary>
    ''' Die Kursdatei aus asCAD44Files mit dem kleinsten Editierabstand zu psFile ("" ohne Kursdateien).
    ''' </summary>
    Function NearestMatchCAD44File(psFile As String) As String
        Dim sFile As String = psFile.ToLower
        Dim sNearestFile As String = ""
        Dim iNearestDistance As Integer = Integer.MaxValue
        Dim iDistance As Integer
        For Each sCAD44File As String In cad44instance.asCAD44Files
            If Not String.IsNullOrEmpty(sCAD44File) Then
                iDistance = LevenshteinDistance(sFile, sCAD44File.ToLower)
                If iDistance < iNearestDistance Then
                    iNearestDistance = iDistance
                    sNearestFile = sCAD44File
                End If
            End If
        Next
        Return sNearestFile
    End Function

    ''' <summary>
    ''' True, wenn psFile (Name relativ zum Arbeitsbereich) eine Kursdatei aus asCAD44Files ist; mit
    ''' pbWithPath muss auch das Verzeichnis stimmen, sonst genügt der Dateiname.
    ''' </summary>
    Function belongsToCAD44Universe(psFile As String, pbWithPath As Boolean) As Boolean
        Dim sFile As String = psFile.ToLower
        For Each sCAD44File As String In cad44instance.asCAD44Files
            If Not String.IsNullOrEmpty(sCAD44File) Then
                If pbWithPath Then
                    If cad44instance.areEqual(sCAD44File.ToLower, sFile) Then Return True
                Else
                    If cad44instance.areEqual(IO.Path.GetFileName(sCAD44File.ToLower), IO.Path.GetFileName(sFile)) Then Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Abschnitt mit den Sollwerten für einen Wert des Designparameters: psSection &amp; ":" &amp;
    ''' Designparameter &amp; ":" &amp; Wert (so wie die Eigenschaft Designparameter "Name:Wert" festhält),
    ''' z.B. "Beziehungen:rahmen.iam:Laenge:600". Nur wenn der Wert gesetzt ist, vom Startwert
    ''' abweicht und dieser Abschnitt Einträge hat; dann wird sDesignParameterTestValue gesetzt.
    ''' Sonst bleibt es bei psSection.
    ''' </summary>
    Function GetDesignParameterINIKey(psSection As String, psDesignParameterValue As String, psProject As String) As String
        If cad44instance.isEmpty(psDesignParameterValue) Or cad44instance.areEqual(psDesignParameterValue, cad44instance.sDesignParameterStartupValue) Then Return psSection
        Dim sDesignParameterSection As String = psSection & ALTEREL.ALTEREL.csIniIDSeperator & cad44instance.sDesignParameter & ALTEREL.ALTEREL.csIniIDSeperator & psDesignParameterValue
        Dim asCompareData As String() = {}
        cad44instance.FillArray(sDesignParameterSection, asCompareData, cad44instance.sGeneralIniFile, -1, False)
        If asCompareData.GetUpperBound(0) = -1 Then Return psSection
        cad44instance.sDesignParameterTestValue = psDesignParameterValue
        Return sDesignParameterSection
    End Function

    ''' <summary>
    ''' Meldung, dass der Befehl auf Wunsch des Benutzers abgebrochen wurde.
    ''' </summary>
    Sub UserTerminationMessage()
        cad44instance.CAD44MessageBox(cad44instance.GetText("User_Termination", "Der Befehl wurde abgebrochen.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
    End Sub

#End Region

End Class
End Namespace
