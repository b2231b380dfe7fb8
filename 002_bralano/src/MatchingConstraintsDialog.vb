''' <summary>
''' Shows one tab per constraint suggestion. bContinue tells the caller whether the check run goes on:
''' ExitButton sets it True, CancelCheckButton ("Durchlauf beenden") sets it False; both close the
''' dialog.
''' </summary>
Public Class MatchingConstraintsDialog

    Public bContinue As Boolean = True

    Private Sub ExitButton_Click(sender As Object, e As EventArgs) Handles ExitButton.Click
        bContinue = True
        Me.Close()
    End Sub

    Private Sub CancelCheckButton_Click(sender As Object, e As EventArgs) Handles CancelCheckButton.Click
        bContinue = False
        Me.Close()
    End Sub

End Class
