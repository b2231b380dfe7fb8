Namespace Global.Inventor
    Public Enum ObjectTypeEnum
        kNone = 0
    End Enum
    Public Class SoftwareVersion
    End Class
    Public Class _Document
    End Class
End Namespace
