''' <summary>
''' Turns an icon into the picture object that Inventor's button definitions take. There is no OLE
''' here: the picture is a plain object that keeps the icon, and its handle is the icon's handle cut
''' to the 32 bits of an OLE_HANDLE.
''' </summary>
Public NotInheritable Class PictureDispConverter

    Private Sub New()
    End Sub

    Public Shared Function ToIPictureDisp(ByVal poIcon As Icon) As stdole.IPictureDisp
        Return New IconPicture(poIcon)
    End Function

    Private NotInheritable Class IconPicture
        Implements Inventor.IPictureDisp

        Private ReadOnly oIcon As Icon

        Public Sub New(ByVal poIcon As Icon)
            oIcon = poIcon
        End Sub

        Public ReadOnly Property Handle As Integer Implements stdole.IPictureDisp.Handle
            Get
                Return BitConverter.ToInt32(BitConverter.GetBytes(oIcon.Handle.ToInt64()), 0)
            End Get
        End Property
    End Class

End Class
