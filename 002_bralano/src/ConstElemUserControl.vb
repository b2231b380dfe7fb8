''' <summary>
''' Defines a Windows Forms user control; this declaration adds no members to UserControl.
''' </summary>
Public Class ConstElemUserControl : Inherits System.Windows.Forms.UserControl

End Class
