' Adds nothing to TunerCaptureDVB; it inherits the whole capture, EPG and recording-file flow
' unchanged.
Namespace OBLETRA
Public Class TunerCaptureDVBS
    Inherits TunerCaptureDVB

    Sub New()
    End Sub

End Class
End Namespace
