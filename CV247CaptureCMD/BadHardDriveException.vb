' Exception type with only a parameterless constructor and no message.
Namespace OBLETRA
Public Class BadHardDriveException
    Inherits Exception

    Public Sub New()
    End Sub
End Class
End Namespace
