''' <summary>
''' Nachrichten- und Eingabefenster für CAD44MessageBox und CAD44InputBox. The caller builds it,
''' may set the button texts and sTitle, calls ShowDialog and reads iResult (1, 2 or 3 = position
''' of the clicked button) and, in input mode, InputTextBox.Text.
''' Button sets (piButtons): 0 OK; 1 OK/Abbrechen; 2 Wiederholen/Ignorieren/Abbrechen;
''' 3 Ja/Nein/Abbrechen; 4 Ja/Nein; 5 Wiederholen/Abbrechen. psButton1-3, when given, replace the
''' texts of the buttons at their position. Closing the window counts as the Abbrechen button (Nein
''' for set 4, OK for set 0).
''' Input mode: psDefault is not Nothing (CAD44MessageBox passes Nothing, CAD44InputBox a string).
''' </summary>
Public Class CAD44MsgBox
    ''' <summary>
    ''' The default caption for each answer type. ButtonText reads these fields during Load, so a
    ''' caller that changes them must do so before ShowDialog. A default is used only when the
    ''' psButton text for that position is Nothing or empty.
    ''' </summary>
    Public sButtonTextOK As String = "OK"
    Public sButtonTextCancel As String = "Abbrechen"
    Public sButtonTextRetry As String = "Wiederholen"
    Public sButtonTextIgnore As String = "Ignorieren"
    Public sButtonTextYes As String = "Ja"
    Public sButtonTextNo As String = "Nein"
    Public sTitle As String = ""
    ''' <summary>
    ''' This stays 0 until FormClosing sets it to a 1-based button position.
    ''' </summary>
    Public iResult As Integer = 0

    Private sPrompt As String
    Private iHeight As Integer
    Private iWidth As Integer
    Private sBoxVerticalPlacement As String
    Private sBoxHorizontalPlacement As String
    Private iXPosition As Integer
    Private iYPosition As Integer
    Private sButtonPlacement As String
    Private iButtons As Integer
    Private asButtonTexts(2) As String
    Private iButtonFocus As Integer
    Private sWaitMessage As String
    Private sDefault As String
    Private sPasswordChar As String
    Private bHotLink As Boolean
    Private aoButtons() As Button
    ''' <summary>
    ''' This is the 1-based position of the button used for Escape and for closing the window
    ''' without a button. Load recomputes it for each button set.
    ''' </summary>
    Private iCancelIndex As Integer = 1
    ''' <summary>
    ''' Load sets this to the number of buttons in the set, so FormClosing looks only at buttons
    ''' that are in use.
    ''' </summary>
    Private iButtonCount As Integer = 0

    Private Const ciMargin As Integer = 12
    Private Const ciGap As Integer = 10
    Private Const ciMinButtonWidth As Integer = 90
    Private Const ciMinTextWidth As Integer = 250

    Public Sub New(ByVal psPrompt As String, ByVal piHeight As Integer, ByVal piWidth As Integer,
                   ByVal psBoxVerticalPlacement As String, ByVal psBoxHorizontalPlacement As String,
                   ByVal piXPosition As Integer, ByVal piYPosition As Integer,
                   ByVal psButtonPlacement As String, ByVal piButtons As Integer,
                   ByVal psButton1 As String, ByVal psButton2 As String, ByVal psButton3 As String,
                   ByVal piButtonFocus As Integer, ByVal psWaitMessage As String,
                   ByVal psDefault As String, ByVal psPasswordChar As String, ByVal pbHotLink As Boolean)
        InitializeComponent()
        ' A Nothing prompt becomes an empty string, so the Replace calls in Load cannot fail.
        sPrompt = If(psPrompt, "")
        iHeight = piHeight
        iWidth = piWidth
        ' Placement words are lower-cased here, so Load's Select Case matches them in any case.
        ' Nothing or unknown words fall through to the centered default.
        sBoxVerticalPlacement = LCase(If(psBoxVerticalPlacement, ""))
        sBoxHorizontalPlacement = LCase(If(psBoxHorizontalPlacement, ""))
        iXPosition = piXPosition
        iYPosition = piYPosition
        sButtonPlacement = LCase(If(psButtonPlacement, ""))
        iButtons = piButtons
        asButtonTexts(0) = psButton1
        asButtonTexts(1) = psButton2
        asButtonTexts(2) = psButton3
        iButtonFocus = piButtonFocus
        sWaitMessage = psWaitMessage
        ' Nothing here means message mode. An empty string still means input mode with an empty
        ' field.
        sDefault = psDefault
        sPasswordChar = psPasswordChar
        bHotLink = pbHotLink
    End Sub

    ' Buttons of a set, in their order on the screen
    Private Function ButtonSet(ByVal piButtons As Integer) As DialogResult()
        Select Case piButtons
            Case 1
                Return {DialogResult.OK, DialogResult.Cancel}
            Case 2
                Return {DialogResult.Retry, DialogResult.Ignore, DialogResult.Cancel}
            Case 3
                Return {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case 4
                Return {DialogResult.Yes, DialogResult.No}
            Case 5
                Return {DialogResult.Retry, DialogResult.Cancel}
            Case Else
                Return {DialogResult.OK}
        End Select
    End Function

    Private Function ButtonText(ByVal pResult As DialogResult) As String
        Select Case pResult
            Case DialogResult.Cancel
                Return sButtonTextCancel
            Case DialogResult.Retry
                Return sButtonTextRetry
            Case DialogResult.Ignore
                Return sButtonTextIgnore
            Case DialogResult.Yes
                Return sButtonTextYes
            Case DialogResult.No
                Return sButtonTextNo
            Case Else
                Return sButtonTextOK
        End Select
    End Function

    Private Sub CAD44MsgBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Buttons are sized first because their total width sets the minimum text width. The
        ' window size must be known before the screen position is worked out, since that uses
        ' Width and Height.
        Dim aResults() As DialogResult = ButtonSet(iButtons)
        Dim oArea As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The %TT% and %End% markers are removed from the shown text and from every measurement.
        Dim sMessage As String = sPrompt.Replace("%TT%", "").Replace("%End%", "")
        Dim iButtonsWidth, iTextWidth, iTextHeight, iPanelHeight, iFixedHeight, iY, iX, i As Integer
        Dim oTextLabel As Label = MessageLabel

        Me.Text = sTitle
        aoButtons = {Button1, Button2, Button3}

        ' Buttons: text, result and width
        iCancelIndex = 1
        For i = 0 To 2
            If i <= aResults.GetUpperBound(0) Then
                aoButtons(i).Visible = True
                aoButtons(i).DialogResult = aResults(i)
                aoButtons(i).Text = If(String.IsNullOrEmpty(asButtonTexts(i)), ButtonText(aResults(i)), asButtonTexts(i))
                ' The button is its caption width plus 24 padding, but at least 90. A caption
                ' measuring 40 gives 90, and one measuring 100 gives 124.
                aoButtons(i).Width = Math.Max(ciMinButtonWidth, TextRenderer.MeasureText(aoButtons(i).Text, aoButtons(i).Font).Width + 24)
                ' Gaps are counted only between buttons. Three 90-wide buttons give 90 + 100 + 100
                ' = 290.
                iButtonsWidth += aoButtons(i).Width + If(i > 0, ciGap, 0)
                ' No is taken as the cancel button here, but a Cancel button found by the next
                ' loop wins. Set 3 ends with 3, set 4 with 2, and set 0 keeps 1.
                If aResults(i) = DialogResult.No Then iCancelIndex = i + 1
            Else
                aoButtons(i).Visible = False
            End If
        Next
        For i = 0 To aResults.GetUpperBound(0)
            If aResults(i) = DialogResult.Cancel Then iCancelIndex = i + 1
        Next
        AcceptButton = Button1
        CancelButton = aoButtons(iCancelIndex - 1)

        ' Text: a link label when the text holds an address and links are wanted
        Dim oUrls As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(sMessage, "(https?://|ftp://|file://|mailto:|www\.)[^\s""<>]+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Both conditions are always evaluated. A link label is used only when links are wanted
        ' and at least one address matched.
        If bHotLink And oUrls.Count > 0 Then
            oTextLabel = MessageLinkLabel
            MessageLabel.Visible = False
            MessageLinkLabel.Visible = True
            MessageLinkLabel.Text = sMessage
            MessageLinkLabel.Links.Clear()
            For Each oUrl As System.Text.RegularExpressions.Match In oUrls
                MessageLinkLabel.Links.Add(oUrl.Index, oUrl.Length, If(oUrl.Value.ToLower.StartsWith("www."), "http://" & oUrl.Value, oUrl.Value))
            Next
        Else
            MessageLabel.Text = sMessage
        End If

        ' Width: given, or the text's own width within 60% of the screen, at least the buttons
        If iWidth > 0 Then
            ' A given width is the outer width, so both margins are taken off. 300 gives 276, and
            ' the result never drops below 50.
            iTextWidth = Math.Max(50, iWidth - 2 * ciMargin)
        Else
            iTextWidth = TextRenderer.MeasureText(sMessage, oTextLabel.Font).Width + 8
            ' The measured one-line width is capped at 60% of the working area. On a 1920-wide
            ' area that cap is 1152.
            iTextWidth = Math.Min(iTextWidth, CInt(oArea.Width * 0.6))
            ' The text width is then raised to at least 250 and at least the button row, so the
            ' buttons always fit under a measured text.
            iTextWidth = Math.Max(iTextWidth, Math.Max(ciMinTextWidth, iButtonsWidth))
        End If
        ' The text is measured again with word wrap at the chosen width to get its real height.
        iTextHeight = TextRenderer.MeasureText(sMessage, oTextLabel.Font, New System.Drawing.Size(iTextWidth, Integer.MaxValue), TextFormatFlags.WordBreak).Height + 4

        ' Height: given, or the text's own height within 70% of the screen (longer texts scroll)
        iFixedHeight = ciMargin + ciGap + Button1.Height + ciMargin
        If Not String.IsNullOrEmpty(sWaitMessage) Then iFixedHeight += WaitLabel.Height + ciGap
        If sDefault IsNot Nothing Then iFixedHeight += InputTextBox.Height + ciGap
        If iHeight > 0 Then
            ' A given height is split between the panel and the fixed parts, with at least 20 for
            ' the panel.
            iPanelHeight = Math.Max(20, iHeight - iFixedHeight)
        Else
            iPanelHeight = Math.Min(iTextHeight, CInt(oArea.Height * 0.7))
        End If
        ' When the text is taller than the panel, the label is narrowed by the scroll bar width
        ' and measured again, because narrower wrapping can add lines.
        If iTextHeight > iPanelHeight Then
            iTextHeight = TextRenderer.MeasureText(sMessage, oTextLabel.Font, New System.Drawing.Size(iTextWidth - SystemInformation.VerticalScrollBarWidth, Integer.MaxValue), TextFormatFlags.WordBreak).Height + 4
            oTextLabel.Size = New System.Drawing.Size(iTextWidth - SystemInformation.VerticalScrollBarWidth, iTextHeight)
        Else
            oTextLabel.Size = New System.Drawing.Size(iTextWidth, iTextHeight)
        End If
        MessagePanel.Bounds = New System.Drawing.Rectangle(ciMargin, ciMargin, iTextWidth, iPanelHeight)
        iY = ciMargin + iPanelHeight + ciGap

        If Not String.IsNullOrEmpty(sWaitMessage) Then
            WaitLabel.Visible = True
            WaitLabel.Text = sWaitMessage
            WaitLabel.Bounds = New System.Drawing.Rectangle(ciMargin, iY, iTextWidth, WaitLabel.Height)
            iY += WaitLabel.Height + ciGap
        End If

        ' Input mode
        If sDefault IsNot Nothing Then
            InputTextBox.Visible = True
            InputTextBox.Text = sDefault
            ' Only the first character of the password string is used as the mask.
            If Not String.IsNullOrEmpty(sPasswordChar) Then InputTextBox.PasswordChar = sPasswordChar.Chars(0)
            InputTextBox.Bounds = New System.Drawing.Rectangle(ciMargin, iY, iTextWidth, InputTextBox.Height)
            iY += InputTextBox.Height + ciGap
        End If

        ' Buttons: left, right, block (spread over the whole width) or center
        Dim iCount As Integer = aResults.GetUpperBound(0) + 1
        iButtonCount = iCount
        Select Case sButtonPlacement
            Case "left"
                iX = ciMargin
            Case "right"
                ' The right edge of the button row lines up with the right edge of the text area.
                iX = ciMargin + iTextWidth - iButtonsWidth
            Case "block"
                ' The free width is shared out (the rest to the last button), so the row ends at the right margin
                iX = ciMargin
                Dim iFreeWidth As Integer = Math.Max(0, iTextWidth - iButtonsWidth)
                For i = 0 To iCount - 1
                    ' Each button gets an equal share, and the last one also gets the remainder.
                    ' 100 free pixels over 3 buttons give 33, 33 and 34.
                    aoButtons(i).Width += iFreeWidth \ iCount + If(i = iCount - 1, iFreeWidth Mod iCount, 0)
                Next
            Case Else
                ' The integer division can leave the row one pixel left of the exact center.
                iX = ciMargin + (iTextWidth - iButtonsWidth) \ 2
        End Select
        For i = 0 To iCount - 1
            aoButtons(i).Location = New System.Drawing.Point(iX, iY)
            iX += aoButtons(i).Width + ciGap
        Next
        ' The client height ends just below the button row, which was placed at iY.
        ClientSize = New System.Drawing.Size(iTextWidth + 2 * ciMargin, iY + Button1.Height + ciMargin)

        ' Position on the screen; x and y move the box away from the chosen edge
        Select Case sBoxHorizontalPlacement
            Case "left"
                iX = oArea.Left + iXPosition
            Case "right"
                ' Width and Height already include the border set by ClientSize above, so the
                ' offset is measured from the window's outer edge.
                iX = oArea.Right - Width - iXPosition
            Case Else
                iX = oArea.Left + (oArea.Width - Width) \ 2 + iXPosition
        End Select
        Select Case sBoxVerticalPlacement
            Case "top"
                iY = oArea.Top + iYPosition
            Case "bottom"
                iY = oArea.Bottom - Height - iYPosition
            Case Else
                iY = oArea.Top + (oArea.Height - Height) \ 2 + iYPosition
        End Select
        Location = New System.Drawing.Point(iX, iY)

        ' Focus: button 1-3, otherwise the input field (input mode) or the first button
        If iButtonFocus >= 1 And iButtonFocus <= iCount Then
            ActiveControl = aoButtons(iButtonFocus - 1)
        ElseIf sDefault IsNot Nothing Then
            ActiveControl = InputTextBox
        Else
            ActiveControl = Button1
        End If
    End Sub

    ' The result is the position of the button whose answer closed the box; closing it otherwise
    ' counts as the cancel button.
    Private Sub CAD44MsgBox_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' When the window is closed without a button, the form's result matches no button, so the
        ' cancel position stays. In set 0 that gives 1 (OK), and in set 4 it gives 2 (No).
        iResult = iCancelIndex
        For i = 0 To iButtonCount - 1
            ' Within one set each button has its own result, so the first match gives the clicked
            ' position.
            If aoButtons(i).DialogResult = DialogResult Then
                iResult = i + 1
                Exit For
            End If
        Next
    End Sub

    Private Sub MessageLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles MessageLinkLabel.LinkClicked
        Try
            ' LinkData holds the address stored in Load. Any error from starting it is ignored, so
            ' the dialog stays open.
            Process.Start(CStr(e.Link.LinkData))
        Catch
        End Try
    End Sub
End Class
