''' <summary>
''' Lets the user pick one of up to nine downloads listed in asDownloads and hands the choice back
''' to the caller through public fields. The caller fills asDownloads before the form loads. The
''' Load handler then shows one radio button for each non-empty row and hides the rest. Checking a
''' button copies that row's three columns into sFileName, sExtractPathFlag and sDeletePath. Either
''' button then closes the form, leaving bDoDownload to tell the caller whether to go ahead.
''' </summary>
Public Class DownloadScreen
    Public sFileName As String
    Public sExtractPathFlag As String
    Public sDeletePath As String
    ''' <summary>
    ''' Rows 0 to 8 match Download0RadioButton to Download8RadioButton. Column 0 is the file name
    ''' shown as the button text, column 1 goes to sExtractPathFlag and column 2 to sDeletePath. A
    ''' row whose column 0 compares equal to the empty string is treated as unused.
    ''' </summary>
    Public asDownloads(8, 2) As String
    ''' <summary>
    ''' Stays False unless the user presses DownloadButton, so closing the form any other way acts
    ''' as a cancel.
    ''' </summary>
    Public bDoDownload As Boolean = False
    Private Sub DownloadButton_Click(sender As Object, e As EventArgs) Handles DownloadButton.Click
        bDoDownload = True
        Close()
    End Sub
    Private Sub CancelDownloadButton_Click(sender As Object, e As EventArgs) Handles CancelDownloadButton.Click
        bDoDownload = False
        Close()
    End Sub
    Private Sub DownloadScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sControlName As String = ""
        Dim lMaxFiles As Integer = 0
        Dim lFoundFile As Integer = 0
        ' Every control name built here must exist on the form, because First throws when Find
        ' returns no match.
        For i = 0 To 8
            sControlName = "Download" + CStr(i) + "RadioButton"
            If isEmpty(asDownloads(i, 0)) = True Then
                Me.Controls.Find(sControlName, True).First().Visible = False
            Else
                lMaxFiles += 1
                lFoundFile = i
                Me.Controls.Find(sControlName, True).First().Visible = True
                Me.Controls.Find(sControlName, True).First().Text = asDownloads(i, 0)
            End If
        Next
        ' With exactly one entry it is picked automatically. For example, if only row 3 is filled,
        ' lFoundFile is 3. Checking Download3RadioButton raises its CheckedChanged handler, which
        ' copies row 3 into the public fields. With zero or several entries, Download stays
        ' disabled until a radio button changes state.
        If lMaxFiles = 1 Then
            sControlName = "Download" + CStr(lFoundFile) + "RadioButton"
            CType(Me.Controls.Find(sControlName, True).First(), RadioButton).Checked = True
            DownloadButton.Enabled = True
        Else
            DownloadButton.Enabled = False
        End If
    End Sub
    Public Function areEqual(psTestString1 As String, psTestString2 As String) As Boolean
        areEqual = False
        ' String.Compare here is culture-sensitive and case-sensitive, so only a zero result
        ' counts as equal.
        If String.Compare(psTestString1, psTestString2) = 0 Then
            areEqual = True
        End If
    End Function
    Public Function isEmpty(psTestString As String) As Boolean
        isEmpty = False
        ' Only a zero result from the culture-sensitive String.Compare against the empty string
        ' counts as empty.
        If String.Compare(psTestString, "") = 0 Then
            isEmpty = True
        End If
    End Function
    ''' <summary>
    ''' CheckedChanged fires both for the newly checked button and for the one being cleared. The
    ''' Checked test stops the cleared button from overwriting the fields, whatever order the two
    ''' events arrive in.
    ''' </summary>
    Private Sub Download0RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download0RadioButton.CheckedChanged
        If Download0RadioButton.Checked = True Then
            sFileName = asDownloads(0, 0)
            sExtractPathFlag = asDownloads(0, 1)
            sDeletePath = asDownloads(0, 2)
        End If
        ' Runs on uncheck as well, so Download becomes enabled once any radio button changes
        ' state.
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download1RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download1RadioButton.CheckedChanged
        If Download1RadioButton.Checked = True Then
            sFileName = asDownloads(1, 0)
            sExtractPathFlag = asDownloads(1, 1)
            sDeletePath = asDownloads(1, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download2RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download2RadioButton.CheckedChanged
        If Download2RadioButton.Checked = True Then
            sFileName = asDownloads(2, 0)
            sExtractPathFlag = asDownloads(2, 1)
            sDeletePath = asDownloads(2, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download3RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download3RadioButton.CheckedChanged
        If Download3RadioButton.Checked = True Then
            sFileName = asDownloads(3, 0)
            sExtractPathFlag = asDownloads(3, 1)
            sDeletePath = asDownloads(3, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download4RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download4RadioButton.CheckedChanged
        If Download4RadioButton.Checked = True Then
            sFileName = asDownloads(4, 0)
            sExtractPathFlag = asDownloads(4, 1)
            sDeletePath = asDownloads(4, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download5RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download5RadioButton.CheckedChanged
        If Download5RadioButton.Checked = True Then
            sFileName = asDownloads(5, 0)
            sExtractPathFlag = asDownloads(5, 1)
            sDeletePath = asDownloads(5, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download6RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download6RadioButton.CheckedChanged
        If Download6RadioButton.Checked = True Then
            sFileName = asDownloads(6, 0)
            sExtractPathFlag = asDownloads(6, 1)
            sDeletePath = asDownloads(6, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    Private Sub Download7RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download7RadioButton.CheckedChanged
        If Download7RadioButton.Checked = True Then
            sFileName = asDownloads(7, 0)
            sExtractPathFlag = asDownloads(7, 1)
            sDeletePath = asDownloads(7, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Same pattern as the other eight handlers; the row index used must match the button's number.
    ''' </summary>
    Private Sub Download8RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles Download8RadioButton.CheckedChanged
        If Download8RadioButton.Checked = True Then
            sFileName = asDownloads(8, 0)
            sExtractPathFlag = asDownloads(8, 1)
            sDeletePath = asDownloads(8, 2)
        End If
        DownloadButton.Enabled = True
    End Sub
End Class
