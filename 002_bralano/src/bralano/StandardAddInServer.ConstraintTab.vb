' Builds one tab for the matching dialog that sets a constraint as it stands in the model beside
' an expected constraint, and highlights each detail where they differ. Both constraints come in
' as ';'-separated strings with the same field order: name, two selections, a ':'-separated type
' descriptor, a max limit, a min limit, an offset flag and a status field. The loop walks those
' fields in order, filling the value labels on a ConstraintUserControl and showing an "expected"
' label beside each one that differs. Fields read earlier set flags that later iterations depend
' on. The tab title depends on the score, and the finished tab is appended to the dialog's tab
' control.
Namespace bralano
Partial Public Class StandardAddInServer

    ''' <summary>
    ''' psAdditionalConstraint holds the shown fields and psMissingConstraint the expected fields.
    ''' Each needs at least seven ';'-separated fields, and the shown one needs an eighth status
    ''' field (index 7), or a fifth (index 4) for Symmetry and UCS constraints. Otherwise an index
    ''' is out of range. A piScore of -3, -2 or -1 selects a fixed tab title. Any other score gives
    ''' a numbered "Alternative" title. A non-empty psMessage replaces any status text.
    ''' </summary>
    Public Sub NewConstraintTab(ByRef MatchingDialog As MatchingConstraintsDialog, ByVal psAdditionalConstraint As String, ByVal psMissingConstraint As String, ByVal piScore As Integer, ByVal psInventorName As String, Optional psMessage As String = "")
        ' Records the procedure name and the current step on the shared cad44instance before each
        ' phase, together with a DebugMsgBox call at level 3.
        cad44instance.sDebugProcedure = "NewConstraintTab"
        cad44instance.sDebugPlace = "Start NewConstraintTab"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        cad44instance.sDebugPlace = "Initialize Controls"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' A fresh tab and user control are created on every call, so every suggestion gets its own
        ' independent set of labels.
        Dim newTab As New TabPage
        Dim newConstraintUserControl As New ConstraintUserControl
        cad44instance.sDebugPlace = "Initialize variables"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        Dim sSingleMissingConstraint As String
        Dim sSingleAdditionalConstraint As String
        ' Split(";") keeps empty fields, so "a;;b" still yields three entries and the positions of
        ' later fields stay fixed.
        Dim saAdditionalConstraint() As String = psAdditionalConstraint.Split(";")
        Dim saMissingConstraint() As String = psMissingConstraint.Split(";")
        Dim iMaxIndex As Integer = Math.Min(saAdditionalConstraint.GetUpperBound(0), saMissingConstraint.GetUpperBound(0)) + 1
        Dim iDifference As Integer = 0
        Dim iMissingMax As Integer
        Dim bSameSize As Boolean = (iMaxIndex = saMissingConstraint.GetUpperBound(0) + 1)
        ' Set while the descriptor at index 3 is handled. Once either flag is set, the loop stops
        ' before the limit and offset fields, and the status is read from index 4 instead of 7.
        Dim bSymmetryRecognized As Boolean = False
        Dim bUCSRecognized As Boolean = False
        ' Set only when the expected angle is directed and the shown one is not. Cases 4 to 6 then
        ' leave the limit and offset controls untouched.
        Dim bAngleHasDirection As Boolean = False
        cad44instance.sDebugPlace = "Start Loop"
        cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3)
        ' Filled before the loop because the UCS branch reads this label back and appends a suffix
        ' to it.
        newConstraintUserControl.ValueInventorNameLabel.Text = psInventorName

        ' Index i is the field position in both arrays. Symmetry and UCS constraints have no limit
        ' or offset fields, so the check below leaves the loop at i = 4 for them.
        For i As Integer = 0 To 6
            'Checks break criteria
            If (bSymmetryRecognized Or bUCSRecognized) And i > 3 Then Exit For

            ' Both arrays are indexed directly with i, so each needs an element at every position
            ' the loop reaches.
            sSingleMissingConstraint = saMissingConstraint(i)
            sSingleAdditionalConstraint = saAdditionalConstraint(i)
            cad44instance.sDebugPlace = "Select"
            cad44instance.DebugMsgBox(cad44instance.sDebugPlace & " - " & CStr(i), 3)

            Select Case i
                Case 0 'Name
                    ' A name difference is flagged only when the two names differ and at least one
                    ' of them passes isUserConstraintName. Two differing names that both fail that
                    ' check are not highlighted.
                    If Not cad44instance.areEqual(sSingleAdditionalConstraint, sSingleMissingConstraint) And (isUserConstraintName(sSingleMissingConstraint) Or isUserConstraintName(sSingleAdditionalConstraint)) Then
                        newConstraintUserControl.ValueNameLabel.ForeColor = cad44instance.colStop
                        newConstraintUserControl.ExpectedNameLabel.ForeColor = cad44instance.colGo
                        newConstraintUserControl.ExpectedNameLabel.Visible = True
                        ' The expected side shows the expected name if it passes
                        ' isUserConstraintName. Otherwise it shows a "(kein Name)" text, meaning
                        ' the difference is that a name is present on the shown side only.
                        If isUserConstraintName(sSingleMissingConstraint) Then
                            newConstraintUserControl.ExpectedNameLabel.Text = cad44instance.PrettifyComponent(sSingleMissingConstraint, True, "", False)
                        Else
                            newConstraintUserControl.ExpectedNameLabel.Text = cad44instance.GetText("No_Name", "(kein Name)", "", "", "")
                        End If
                    End If
                    ' The shown name label stays blank unless the shown name passes
                    ' isUserConstraintName.
                    If isUserConstraintName(sSingleAdditionalConstraint) Then
                        newConstraintUserControl.ValueNameLabel.Text = cad44instance.PrettifyComponent(sSingleAdditionalConstraint, True, "", True)
                    Else
                        newConstraintUserControl.ValueNameLabel.Text = ""
                    End If
                Case 1
                    ' Selection 1 is compared as a whole string. On a mismatch the shown label
                    ' gets colStop and the expected label gets colGo, which is the colour pair
                    ' used for every difference below.
                    If Not cad44instance.areEqual(sSingleAdditionalConstraint, sSingleMissingConstraint) Then
                        newConstraintUserControl.ValueSelection1Label.ForeColor = cad44instance.colStop
                        newConstraintUserControl.ExpectedSelection1Label.ForeColor = cad44instance.colGo
                        newConstraintUserControl.ExpectedSelection1Label.Visible = True
                        newConstraintUserControl.ExpectedSelection1Label.Text = cad44instance.PrettifyComponent(sSingleMissingConstraint, True, "", False)
                        ' Entries containing "@" are shown in italics, on the expected and shown
                        ' side alike.
                        If sSingleMissingConstraint.IndexOf("@") > -1 Then
                            newConstraintUserControl.ExpectedSelection1Label.Font = New System.Drawing.Font(newConstraintUserControl.ExpectedSelection1Label.Font, Drawing.FontStyle.Italic)
                        End If
                    End If
                    If sSingleAdditionalConstraint.IndexOf("@") > -1 Then
                        newConstraintUserControl.ValueSelection1Label.Font = New System.Drawing.Font(newConstraintUserControl.ValueSelection1Label.Font, Drawing.FontStyle.Italic)
                    End If
                    ' The last PrettifyComponent argument is True for shown values and False for
                    ' expected ones throughout this method.
                    newConstraintUserControl.ValueSelection1Label.Text = cad44instance.PrettifyComponent(sSingleAdditionalConstraint, True, "", True)
                Case 2
                    If Not cad44instance.areEqual(sSingleAdditionalConstraint, sSingleMissingConstraint) Then
                        newConstraintUserControl.ValueSelection2Label.ForeColor = cad44instance.colStop
                        newConstraintUserControl.ExpectedSelection2Label.ForeColor = cad44instance.colGo
                        newConstraintUserControl.ExpectedSelection2Label.Visible = True
                        newConstraintUserControl.ExpectedSelection2Label.Text = cad44instance.PrettifyComponent(sSingleMissingConstraint, True, "", False)
                        If sSingleMissingConstraint.IndexOf("@") > -1 Then
                            newConstraintUserControl.ExpectedSelection2Label.Font = New System.Drawing.Font(newConstraintUserControl.ExpectedSelection2Label.Font, Drawing.FontStyle.Italic)
                        End If
                    End If
                    If sSingleAdditionalConstraint.IndexOf("@") > -1 Then
                        newConstraintUserControl.ValueSelection2Label.Font = New System.Drawing.Font(newConstraintUserControl.ValueSelection2Label.Font, Drawing.FontStyle.Italic)
                    End If
                    newConstraintUserControl.ValueSelection2Label.Text = cad44instance.PrettifyComponent(sSingleAdditionalConstraint, True, "", True)
                Case 3
                    ' saSingleAdditionalConstraint holds the descriptor of psAdditionalConstraint
                    ' (the shown value), and saSingleMissingConstraint holds the one of
                    ' psMissingConstraint (the expected value). The same holds in the limit cases
                    ' below.
                    Dim saSingleAdditionalConstraint() As String = sSingleAdditionalConstraint.Split(":")
                    Dim saSingleMissingConstraint() As String = sSingleMissingConstraint.Split(":")
                    ' Holds the translated expected type, which is compared against the already
                    ' translated shown type label.
                    Dim sMissingName As String

                    ' The first ':'-part of the descriptor is the type. The positions of the
                    ' following parts differ by type, as the cases show.
                    Select Case saSingleAdditionalConstraint(0)
                        ' Mate layout is type:mode:offset. A mode of Aligned, Opposed or
                        ' Undirected is shown through GetText. Any other mode shows the translated
                        ' type name as the mode.
                        Case "Mate"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            newConstraintUserControl.ValueOffsetLabel.Text = saSingleAdditionalConstraint(2)
                            If cad44instance.areEqual(saSingleAdditionalConstraint(1), "Aligned") Or cad44instance.areEqual(saSingleAdditionalConstraint(1), "Opposed") Or cad44instance.areEqual(saSingleAdditionalConstraint(1), "Undirected") Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText(saSingleAdditionalConstraint(1), saSingleAdditionalConstraint(1), "", "", "")
                            Else
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            End If

                        ' Flush layout is type:offset. The type label shows the translated Mate
                        ' name, so Mate and Flush count as one type and differ only in the mode
                        ' label, which holds the translated Flush name.
                        Case "Flush"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName("Mate", False)
                            newConstraintUserControl.ValueOffsetLabel.Text = saSingleAdditionalConstraint(1)
                            newConstraintUserControl.ValueModusLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                        ' For Angle, the offset caption is relabelled as the angle, and the value
                        ' is read from part 6. Parts 1 and 2 are flags and part 5 is a reference
                        ' vector.
                        Case "Angle"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            newConstraintUserControl.OffsetLabel.Text = cad44instance.GetText("Angle", "Winkel", "", "", "")
                            newConstraintUserControl.ValueOffsetLabel.Text = saSingleAdditionalConstraint(6)

                            ' Part 1 "True" with an empty part 5 is treated as a directed angle.
                            ' Offset usage and both limit checkboxes are then disabled.
                            If cad44instance.areEqual(saSingleAdditionalConstraint(1), "True") And cad44instance.isEmpty(saSingleAdditionalConstraint(5)) Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Directed", "Gerichteter Winkel", "", "", "")
                                newConstraintUserControl.ValueOffsetCheckBox.Enabled = False
                                newConstraintUserControl.UseOffsetLabel.Enabled = False
                                newConstraintUserControl.ValueMinCheckBox.Enabled = False
                                newConstraintUserControl.ValueMaxCheckBox.Enabled = False
                            ElseIf cad44instance.areEqual(saSingleAdditionalConstraint(2), "True") Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Direction_1_Reversed", "Ungeleiteter Winkel", "", "", "")
                            Else
                                ' In the explicit reference vector mode, the third selection row
                                ' is shown with the reference vector from part 5.
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Direction_2_Reversed", "Expliziter Referenzvektor", "", "", "")
                                newConstraintUserControl.Selection3Label.Visible = True
                                newConstraintUserControl.Selection3Label.Text = cad44instance.GetText("ReferenceVector", "Referenzvektor", "", "", "")
                                newConstraintUserControl.ValueSelection3Label.Visible = True
                                newConstraintUserControl.ValueSelection3Label.Text = cad44instance.PrettifyComponent(saSingleAdditionalConstraint(5), True, "", True)
                            End If

                        ' Tangent layout is type:flag:offset. Flag "True" is shown as inside,
                        ' anything else as outside.
                        Case "Tangent"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            newConstraintUserControl.ValueOffsetLabel.Text = saSingleAdditionalConstraint(2)

                            If cad44instance.areEqual(saSingleAdditionalConstraint(1), "True") Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Inside", "Innerhalb", "", "", "")
                            Else
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Outside", "Außerhalb", "", "", "")
                            End If
                        ' Insert layout is type:flag:offset. Flag "True" is shown as opposed axes,
                        ' anything else as aligned.
                        Case "Insert"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            newConstraintUserControl.ValueOffsetLabel.Text = saSingleAdditionalConstraint(2)
                            If cad44instance.areEqual(saSingleAdditionalConstraint(1), "True") Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Axis_Opposed", "Entgegengesetzt", "", "", "")
                            Else
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Axis_Same_Direction", "Ausgerichtet", "", "", "")
                            End If
                        ' Symmetry layout is type:flag:plane. There is no offset, so the offset
                        ' row is hidden and the plane is shown as a third selection.
                        Case "Symmetry"
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.TranslateConstraintName(saSingleAdditionalConstraint(0), False)
                            newConstraintUserControl.OffsetLabel.Visible = False
                            newConstraintUserControl.ValueOffsetLabel.Visible = False
                            newConstraintUserControl.Selection3Label.Visible = True
                            newConstraintUserControl.Selection3Label.Text = cad44instance.GetText("Symmetry_Plane", "Symmetrieebene", "", "", "")
                            newConstraintUserControl.ValueSelection3Label.Visible = True
                            newConstraintUserControl.ValueSelection3Label.Text = cad44instance.PrettifyComponent(saSingleAdditionalConstraint(2), True, "", False)

                            If cad44instance.areEqual(saSingleAdditionalConstraint(1), "True") Then
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Normals_Opposed", "Entgegengesetzt", "", "", "")
                            Else
                                newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Normals_Same_Direction", "Ausgerichtet", "", "", "")
                            End If

                            ' Limit and offset controls are hidden because the loop stops before
                            ' the fields that would fill them.
                            newConstraintUserControl.ValueMaxCheckBox.Visible = False
                            newConstraintUserControl.ValueMaxValueLabel.Visible = False
                            newConstraintUserControl.ValueMinCheckBox.Visible = False
                            newConstraintUserControl.ValueMinValueLabel.Visible = False
                            newConstraintUserControl.ValueOffsetCheckBox.Visible = False
                            newConstraintUserControl.UseOffsetLabel.Visible = False
                            newConstraintUserControl.LimitsLabel.Visible = False
                            newConstraintUserControl.MaxLabel.Visible = False
                            newConstraintUserControl.MinLabel.Visible = False

                            bSymmetryRecognized = True
                        ' For UCS, only the type is shown. Every mode, offset and limit row is
                        ' hidden, and the Inventor name label gets a numeric suffix.
                        Case "UCS" 'User Coordinate System
                            newConstraintUserControl.ValueTypeLabel.Text = cad44instance.GetText("BKS2BKS", "BKS zu BKS", "", "", "")
                            Dim sName As String = newConstraintUserControl.ValueInventorNameLabel.Text
                            Dim iIndex As Integer = 0

                            ' Mid is 1-based while IndexOf is 0-based, so +2 starts just after the
                            ' colon. For "UCS:3", IndexOf gives 3, Mid(s, 5) gives "3", and the
                            ' label becomes "UCS:3-5". CInt fails if the text after the colon is
                            ' not a number.
                            If sName.IndexOf(":") > -1 Then
                                iIndex = CInt(Mid(sName, sName.IndexOf(":") + 2))
                                newConstraintUserControl.ValueInventorNameLabel.Text = sName & "-" & CStr(iIndex + 2)
                            Else
                                ' Without a colon, iIndex stays 0, so "UCS" becomes "UCS(-2)".
                                newConstraintUserControl.ValueInventorNameLabel.Text = sName & "(-" & CStr(iIndex + 2) & ")"
                            End If

                            newConstraintUserControl.ValueMaxCheckBox.Visible = False
                            newConstraintUserControl.ValueMaxValueLabel.Visible = False
                            newConstraintUserControl.ValueMinCheckBox.Visible = False
                            newConstraintUserControl.ValueMinValueLabel.Visible = False
                            newConstraintUserControl.ValueOffsetCheckBox.Visible = False
                            newConstraintUserControl.UseOffsetLabel.Visible = False
                            newConstraintUserControl.LimitsLabel.Visible = False
                            newConstraintUserControl.MaxLabel.Visible = False
                            newConstraintUserControl.MinLabel.Visible = False
                            newConstraintUserControl.ModusLabel.Visible = False
                            newConstraintUserControl.ValueModusLabel.Visible = False
                            newConstraintUserControl.OffsetLabel.Visible = False
                            newConstraintUserControl.ValueOffsetLabel.Visible = False

                            ' This flag makes the loop stop at i = 4 and makes the status lookup
                            ' use index 4.
                            bUCSRecognized = True
                    End Select

                    ' Flush is mapped to Mate here, just as it is for the shown type label, so a
                    ' Flush-versus-Mate pair reaches the detail comparison below.
                    If cad44instance.areEqual(saSingleMissingConstraint(0), "Flush") Then
                        sMissingName = cad44instance.TranslateConstraintName("Mate", False)
                    Else
                        sMissingName = cad44instance.TranslateConstraintName(saSingleMissingConstraint(0), False)
                    End If
                    ' When the translated types differ, only the type is flagged, and no offset,
                    ' mode or selection detail is compared for this descriptor.
                    If Not cad44instance.areEqual(newConstraintUserControl.ValueTypeLabel.Text, sMissingName) Then
                        newConstraintUserControl.ValueTypeLabel.ForeColor = cad44instance.colStop
                        newConstraintUserControl.ExpectedTypeLabel.ForeColor = cad44instance.colGo
                        newConstraintUserControl.ExpectedTypeLabel.Visible = True
                        newConstraintUserControl.ExpectedTypeLabel.Text = sMissingName
                    Else
                        ' Types match here. Each branch reads the expected parts from the same
                        ' positions the display branch above used for the shown parts.
                        Select Case saSingleMissingConstraint(0)
                            Case "Mate"
                                ' sValue is the mode text expected for a Mate. It is compared with
                                ' the mode label as already rendered, not with the raw part.
                                Dim sValue As String = ""
                                If Not cad44instance.isEmpty(saSingleMissingConstraint(1)) Then
                                    If cad44instance.areEqual(saSingleMissingConstraint(1), "Aligned") Or cad44instance.areEqual(saSingleMissingConstraint(1), "Opposed") Or cad44instance.areEqual(saSingleMissingConstraint(1), "Undirected") Then
                                        sValue = cad44instance.GetText(saSingleMissingConstraint(1), saSingleMissingConstraint(1), "", "", "")
                                    ElseIf cad44instance.areEqual(saSingleMissingConstraint(1), "DoesNotMatter") Then
                                        sValue = newConstraintUserControl.ValueModusLabel.Text
                                    Else
                                        sValue = cad44instance.TranslateConstraintName(saSingleMissingConstraint(0), False)
                                    End If
                                Else
                                    ' With no expected mode given, any shown Aligned, Opposed or
                                    ' Undirected mode is expected to read as Undirected. For
                                    ' example, a shown "Aligned" is then flagged against the
                                    ' Undirected text.
                                    If cad44instance.areEqual(saSingleAdditionalConstraint(1), "Aligned") Or cad44instance.areEqual(saSingleAdditionalConstraint(1), "Opposed") Or cad44instance.areEqual(saSingleAdditionalConstraint(1), "Undirected") Then
                                        sValue = cad44instance.GetText("Undirected", "Undirected", "", "", "")
                                    ElseIf cad44instance.areEqual(saSingleMissingConstraint(1), "DoesNotMatter") Then
                                        sValue = newConstraintUserControl.ValueModusLabel.Text
                                    Else
                                        sValue = cad44instance.TranslateConstraintName(saSingleMissingConstraint(0), False)
                                    End If
                                End If
                                ' The offset is compared as text, so "0" and "0.0" count as
                                ' different if areEqual compares strings literally.
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueOffsetLabel.Text, saSingleMissingConstraint(2)) Then
                                    newConstraintUserControl.ValueOffsetLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedOffsetLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedOffsetLabel.Visible = True
                                    newConstraintUserControl.ExpectedOffsetLabel.Text = saSingleMissingConstraint(2)
                                    iDifference += 1
                                End If
                                ' A mode mismatch is flagged with the text built in sValue as the
                                ' expected value.
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueModusLabel.Text, sValue) Then
                                    newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedModusLabel.Visible = True
                                    newConstraintUserControl.ExpectedModusLabel.Text = sValue
                                    iDifference += 1
                                End If
                            ' For Flush, the offset sits at part 1 instead of part 2.
                            Case "Flush"
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueOffsetLabel.Text, saSingleMissingConstraint(1)) Then
                                    newConstraintUserControl.ValueOffsetLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedOffsetLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedOffsetLabel.Visible = True
                                    newConstraintUserControl.ExpectedOffsetLabel.Text = saSingleMissingConstraint(1)
                                    iDifference += 1
                                End If
                                ' Both sides are Flush here, so this compares the shown mode label
                                ' with the same translated Flush name it was set to above.
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueModusLabel.Text, cad44instance.TranslateConstraintName(saSingleMissingConstraint(0), False)) Then
                                    newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedModusLabel.Visible = True
                                    newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.TranslateConstraintName(saSingleMissingConstraint(0), False)
                                    iDifference += 1
                                End If

                            ' The angle value at part 6 is compared first, independent of the
                            ' angle mode.
                            Case "Angle"
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueOffsetLabel.Text, saSingleMissingConstraint(6)) Then
                                    newConstraintUserControl.ValueOffsetLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedOffsetLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedOffsetLabel.Visible = True
                                    newConstraintUserControl.ExpectedOffsetLabel.Text = saSingleMissingConstraint(6)
                                    iDifference += 1
                                End If

                                ' The expected mode is chosen with the same rules the display
                                ' branch used. Only the flag or vector that defines that mode is
                                ' compared with the shown one.
                                If cad44instance.areEqual(saSingleMissingConstraint(1), "True") And cad44instance.isEmpty(saSingleMissingConstraint(5)) Then
                                    If Not cad44instance.areEqual(saSingleAdditionalConstraint(1), saSingleMissingConstraint(1)) Then
                                        newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                        newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                        newConstraintUserControl.ExpectedModusLabel.Visible = True
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Directed", "Gerichteter Winkel", "", "", "")
                                        ' Recorded so that cases 4 to 6 leave the limit and offset
                                        ' controls as they are, since a directed angle disables
                                        ' them in the display branch.
                                        bAngleHasDirection = True
                                        iDifference += 1
                                    End If
                                ElseIf cad44instance.areEqual(saSingleMissingConstraint(2), "True") Then
                                    If Not cad44instance.areEqual(saSingleAdditionalConstraint(2), saSingleMissingConstraint(2)) Then
                                        newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                        newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                        newConstraintUserControl.ExpectedModusLabel.Visible = True
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Direction_1_Reversed", "Ungeleiteter Winkel", "", "", "")
                                        iDifference += 1
                                    End If
                                Else
                                    ' Explicit reference vector mode: the raw part 5 strings are
                                    ' compared. A mismatch shows the expected vector in the third
                                    ' selection row.
                                    If Not cad44instance.areEqual(saSingleAdditionalConstraint(5), saSingleMissingConstraint(5)) Then
                                        newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                        newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                        newConstraintUserControl.ExpectedModusLabel.Visible = True
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Direction_2_Reversed", "Expliziter Referenzvektor", "", "", "")
                                        newConstraintUserControl.Selection3Label.Visible = True
                                        newConstraintUserControl.Selection3Label.Text = cad44instance.GetText("ReferenceVector", "Referenzvektor", "", "", "")
                                        newConstraintUserControl.ValueSelection3Label.ForeColor = cad44instance.colStop
                                        newConstraintUserControl.ExpectedSelection3Label.ForeColor = cad44instance.colGo
                                        newConstraintUserControl.ExpectedSelection3Label.Visible = True
                                        newConstraintUserControl.ExpectedSelection3Label.Text = cad44instance.PrettifyComponent(saSingleMissingConstraint(5), True, "", False)
                                        iDifference += 1
                                    End If
                                End If
                                ' Runs for every angle mode. It compares the third selection label
                                ' as set in the display branch with the prettified expected
                                ' vector, so the expected row may also appear, and be counted,
                                ' after the explicit-vector branch above.
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueSelection3Label.Text, cad44instance.PrettifyComponent(saSingleMissingConstraint(5), True, "", False)) Then
                                    newConstraintUserControl.ValueSelection3Label.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedSelection3Label.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedSelection3Label.Visible = True
                                    newConstraintUserControl.ExpectedSelection3Label.Text = cad44instance.PrettifyComponent(saSingleMissingConstraint(5), True, "", False)
                                    iDifference += 1
                                End If
                                ' Set after the comparison above, so that comparison sees the
                                ' label text left by the display branch.
                                newConstraintUserControl.ValueSelection3Label.Text = cad44instance.PrettifyComponent(saSingleAdditionalConstraint(5), True, "", True)
                            ' For Tangent, the offset at part 2 and the inside flag at part 1 are
                            ' compared separately. The expected mode text is chosen from the
                            ' expected flag.
                            Case "Tangent"
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueOffsetLabel.Text, saSingleMissingConstraint(2)) Then
                                    newConstraintUserControl.ValueOffsetLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedOffsetLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedOffsetLabel.Visible = True
                                    newConstraintUserControl.ExpectedOffsetLabel.Text = saSingleMissingConstraint(2)
                                    iDifference += 1
                                End If

                                If Not cad44instance.areEqual(saSingleAdditionalConstraint(1), saSingleMissingConstraint(1)) Then
                                    newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedModusLabel.Visible = True
                                    If cad44instance.areEqual(saSingleMissingConstraint(1), "True") Then
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Inside", "Innerhalb", "", "", "")
                                    Else
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Outside", "Außerhalb", "", "", "")
                                    End If
                                    iDifference += 1
                                End If
                            ' For Insert, the layout and comparison are the same as for Tangent,
                            ' with the flag choosing between opposed and aligned axes.
                            Case "Insert"
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueOffsetLabel.Text, saSingleMissingConstraint(2)) Then
                                    newConstraintUserControl.ValueOffsetLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedOffsetLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedOffsetLabel.Visible = True
                                    newConstraintUserControl.ExpectedOffsetLabel.Text = saSingleMissingConstraint(2)
                                    iDifference += 1
                                End If

                                If Not cad44instance.areEqual(saSingleAdditionalConstraint(1), saSingleMissingConstraint(1)) Then
                                    newConstraintUserControl.ValueModusLabel.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedModusLabel.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedModusLabel.Visible = True
                                    If cad44instance.areEqual(saSingleMissingConstraint(1), "True") Then
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Axis_Opposed", "Entgegengesetzt", "", "", "")
                                    Else
                                        newConstraintUserControl.ExpectedModusLabel.Text = cad44instance.GetText("Axis_Same_Direction", "Ausgerichtet", "", "", "")
                                    End If
                                    iDifference += 1
                                End If
                            ' The symmetry plane is compared through its prettified text, since
                            ' the display branch stored only the prettified plane in the label.
                            Case "Symmetry"
                                If Not cad44instance.areEqual(newConstraintUserControl.ValueSelection3Label.Text, cad44instance.PrettifyComponent(saSingleMissingConstraint(2), True, "", False)) Then
                                    newConstraintUserControl.ValueSelection3Label.ForeColor = cad44instance.colStop
                                    newConstraintUserControl.ExpectedSelection3Label.ForeColor = cad44instance.colGo
                                    newConstraintUserControl.ExpectedSelection3Label.Visible = True
                                    newConstraintUserControl.ExpectedSelection3Label.Text = cad44instance.PrettifyComponent(saSingleMissingConstraint(2), True, "", False)
                                    iDifference += 1
                                End If

                                ' This rewrites the shown mode text with the same choice the
                                ' display branch made. The expected mode is not compared.
                                If cad44instance.areEqual(saSingleAdditionalConstraint(1), "True") Then
                                    newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Normals_Opposed", "Entgegengesetzt", "", "", "")
                                Else
                                    newConstraintUserControl.ValueModusLabel.Text = cad44instance.GetText("Normals_Same_Direction", "Ausgerichtet", "", "", "")
                                End If

                                bSymmetryRecognized = True
                            ' No comparison happens here: a UCS has no details beyond its type.
                            Case "UCS" 'BKS2BKS already implemented
                        End Select

                    End If
                ' Field 4 is the max limit in "flag:value" form, for example "True:10" or "False".
                ' Only its first part is read when the flag is not "True".
                Case 4
                    Dim saSingleAdditionalConstraint() As String = sSingleAdditionalConstraint.Split(":")
                    Dim saSingleMissingConstraint() As String = sSingleMissingConstraint.Split(":")
                    ' Skipped when the expected angle is directed and the shown one is not,
                    ' because the limit controls were already disabled for directed angles.
                    If Not bAngleHasDirection Then
                        ' A shown flag other than "True" hides the shown value, so a stale value
                        ' is never displayed.
                        If cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            newConstraintUserControl.ValueMaxCheckBox.Checked = True
                            newConstraintUserControl.ValueMaxValueLabel.Text = saSingleAdditionalConstraint(1)
                        Else
                            newConstraintUserControl.ValueMaxCheckBox.Checked = False
                            newConstraintUserControl.ValueMaxValueLabel.Visible = False
                        End If

                        ' Expected on but shown off: the expected checkbox is shown ticked, with
                        ' the expected value.
                        If cad44instance.areEqual(saSingleMissingConstraint(0), "True") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "False") Then
                            newConstraintUserControl.ValueMaxCheckBox.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ValueMaxCheckBox.BackColor = cad44instance.colStop
                            newConstraintUserControl.ExpectedMaxCheckBox.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMaxCheckBox.BackColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMaxCheckBox.Checked = True
                            newConstraintUserControl.ExpectedMaxCheckBox.Visible = True
                            newConstraintUserControl.ExpectedMaxValueLabel.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMaxValueLabel.Visible = True
                            newConstraintUserControl.ExpectedMaxValueLabel.Text = saSingleMissingConstraint(1)
                            iDifference += 1
                        ElseIf cad44instance.areEqual(saSingleMissingConstraint(0), "False") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            newConstraintUserControl.ValueMaxCheckBox.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ValueMaxCheckBox.BackColor = cad44instance.colStop
                            newConstraintUserControl.ValueMaxValueLabel.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ExpectedMaxCheckBox.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMaxCheckBox.BackColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMaxCheckBox.Checked = False
                            newConstraintUserControl.ExpectedMaxCheckBox.Visible = True
                            iDifference += 1
                        ElseIf cad44instance.areEqual(saSingleMissingConstraint(0), "True") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            If Not cad44instance.areEqual(saSingleAdditionalConstraint(1), saSingleMissingConstraint(1)) Then
                                newConstraintUserControl.ValueMaxValueLabel.ForeColor = cad44instance.colStop
                                newConstraintUserControl.ExpectedMaxValueLabel.ForeColor = cad44instance.colGo
                                newConstraintUserControl.ExpectedMaxValueLabel.Visible = True
                                newConstraintUserControl.ExpectedMaxValueLabel.Text = saSingleMissingConstraint(1)
                                iDifference += 1
                            End If
                        End If

                    End If
                Case 5
                    ' The min limit uses the same "True:value" layout and the same array names as
                    ' the max limit.
                    Dim saSingleAdditionalConstraint() As String = sSingleAdditionalConstraint.Split(":")
                    Dim saSingleMissingConstraint() As String = sSingleMissingConstraint.Split(":")
                    ' The checks run before the shown values are written, in the reverse order of
                    ' case 4. Neither step reads what the other writes, so the result is the same.
                    If Not bAngleHasDirection Then
                        If cad44instance.areEqual(saSingleMissingConstraint(0), "True") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "False") Then
                            newConstraintUserControl.ValueMinCheckBox.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ValueMinCheckBox.BackColor = cad44instance.colStop
                            newConstraintUserControl.ExpectedMinCheckBox.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMinCheckBox.BackColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMinCheckBox.Checked = True
                            newConstraintUserControl.ExpectedMinCheckBox.Visible = True
                            newConstraintUserControl.ExpectedMinValueLabel.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMinValueLabel.Visible = True
                            newConstraintUserControl.ExpectedMinValueLabel.Text = saSingleMissingConstraint(1)
                            iDifference += 1
                        ElseIf cad44instance.areEqual(saSingleMissingConstraint(0), "False") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            newConstraintUserControl.ValueMinCheckBox.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ValueMinCheckBox.BackColor = cad44instance.colStop
                            newConstraintUserControl.ValueMinValueLabel.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ExpectedMinCheckBox.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMinCheckBox.BackColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedMinCheckBox.Checked = False
                            newConstraintUserControl.ExpectedMinCheckBox.Visible = True
                            iDifference += 1
                        ElseIf cad44instance.areEqual(saSingleMissingConstraint(0), "True") And cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            If Not cad44instance.areEqual(saSingleAdditionalConstraint(1), saSingleMissingConstraint(1)) Then
                                newConstraintUserControl.ValueMinValueLabel.ForeColor = cad44instance.colStop
                                newConstraintUserControl.ExpectedMinValueLabel.ForeColor = cad44instance.colGo
                                newConstraintUserControl.ExpectedMinValueLabel.Visible = True
                                newConstraintUserControl.ExpectedMinValueLabel.Text = saSingleMissingConstraint(1)
                                iDifference += 1
                            End If
                        End If

                        ' As with the max limit, a shown flag other than "True" hides the shown
                        ' min value.
                        If cad44instance.areEqual(saSingleAdditionalConstraint(0), "True") Then
                            newConstraintUserControl.ValueMinCheckBox.Checked = True
                            newConstraintUserControl.ValueMinValueLabel.Text = saSingleAdditionalConstraint(1)
                        Else
                            newConstraintUserControl.ValueMinCheckBox.Checked = False
                            newConstraintUserControl.ValueMinValueLabel.Visible = False
                        End If
                    End If


                ' Field 6 is a bare "True"/"False" flag for offset usage, with no ':' parts.
                Case 6
                    If Not bAngleHasDirection Then
                        ' In VB, And binds tighter than Or, so this reads as (expected True and
                        ' shown False) or (expected False and shown True). Other values are never
                        ' flagged.
                        If cad44instance.areEqual(sSingleMissingConstraint, "True") And cad44instance.areEqual(sSingleAdditionalConstraint, "False") Or cad44instance.areEqual(sSingleMissingConstraint, "False") And cad44instance.areEqual(sSingleAdditionalConstraint, "True") Then
                            newConstraintUserControl.ValueOffsetCheckBox.ForeColor = cad44instance.colStop
                            newConstraintUserControl.ValueOffsetCheckBox.BackColor = cad44instance.colStop
                            newConstraintUserControl.ExpectedOffsetCheckBox.ForeColor = cad44instance.colGo
                            newConstraintUserControl.ExpectedOffsetCheckBox.BackColor = cad44instance.colGo
                            ' The expected checkbox mirrors the expected flag, which is always the
                            ' opposite of the shown one inside this branch.
                            newConstraintUserControl.ExpectedOffsetCheckBox.Checked = cad44instance.areEqual(sSingleMissingConstraint, "True")
                            newConstraintUserControl.ExpectedOffsetCheckBox.Visible = True
                            iDifference += 1
                        End If

                        ' The shown checkbox is ticked only for an exact "True" match.
                        newConstraintUserControl.ValueOffsetCheckBox.Checked = cad44instance.areEqual(sSingleAdditionalConstraint, "True")

                    End If

            End Select
        Next i

        ' The status field follows directly after the last field the loop reads: index 4 after the
        ' descriptor, or index 7 after the offset flag.
        If bSymmetryRecognized Or bUCSRecognized Then
            iMissingMax = 4
        Else
            iMissingMax = 7
        End If
        ' The status is read only from the shown constraint. "invalid" and "suppressed" each set
        ' the error label text.
        If cad44instance.areEqual(saAdditionalConstraint(iMissingMax), "invalid") Then
            newConstraintUserControl.ConstraintErrorLabel.Visible = True
            newConstraintUserControl.ConstraintErrorLabel.Text = (cad44instance.GetText("Invalid_Constraint", "Die Beziehung ist fehlerhaft", "", "", ""))
        End If
        If cad44instance.areEqual(saAdditionalConstraint(iMissingMax), "suppressed") Then
            newConstraintUserControl.ConstraintErrorLabel.Visible = True
            newConstraintUserControl.ConstraintErrorLabel.Text = (cad44instance.GetText("Constraint_With_Suppressed_Entities", "Wahrscheinlich ist eine der Komponenten unterdrückt", "", "", ""))
        End If
        ' Checked last, so a caller message overrides either status text on the same label.
        If Not cad44instance.isEmpty(psMessage) Then
            newConstraintUserControl.ConstraintErrorLabel.Visible = True
            newConstraintUserControl.ConstraintErrorLabel.Text = psMessage
        End If

        iDifference -= 1
        ' Negative scores mark tabs that show a single constraint, so the "expected" column header
        ' is hidden for them.
        Select Case piScore
            Case -3
                newTab.Text = "Beziehung " & psInventorName
                newConstraintUserControl.ExpectedLabel.Visible = False
            Case -2
                newTab.Text = psInventorName
                newConstraintUserControl.ExpectedLabel.Visible = False
            Case -1
                newTab.Text = cad44instance.GetText("Constraint_Properties", "Beziehungseigenschaften", "", "", "")
                newConstraintUserControl.ExpectedLabel.Visible = False
            ' Positive and zero scores number the tab from the tabs already present. With two tabs
            ' in the dialog, this one reads "Alternative 3".
            Case Else
                newTab.Text = cad44instance.GetText("Alternative", "Alternative ", "", "", "") & CStr(MatchingDialog.ConstraintsTabControl.TabPages.Count + 1)
        End Select


        ' The control goes into the tab before the tab is added to the dialog, so the tab is
        ' complete when it appears.
        newTab.Controls.Add(newConstraintUserControl)
        MatchingDialog.ConstraintsTabControl.TabPages.Add(newTab)
    End Sub

End Class
End Namespace
