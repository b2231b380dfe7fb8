''' <summary>
''' User control that subscribes to ValueFlexibleCheckBox's CheckedChanged event through a Handles
''' clause.
''' </summary>
Public Class ComponentUserControl


    Private Sub ValueFlexibleCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ValueFlexibleCheckBox.CheckedChanged

    End Sub

End Class
