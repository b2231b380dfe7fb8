''' <summary>
''' One constraint per tab: the actual record in the Value* controls, the expected one in the
''' Expected* controls. Expected controls, the third selection row and the error label start hidden
''' until NewConstraintTab shows them.
''' </summary>
Public Class ConstraintUserControl

End Class
