Namespace OBLETRA
    ''' <summary>
    ''' The recordings of a capture folder (24_7_Capture.xml), one QItem per recorded file.
    ''' </summary>
    <Serializable()> _
    Public Class XmlTunerRecording
        Inherits List(Of XmlTunerRecording.QItem)

        <Serializable()> _
        Public Class QItem
            Public FileName As String = String.Empty
            Public SubChannel As String = String.Empty
            Public StartTime As Long
            Public StopTime As Long
            Public ActualStopTime As Long
            Public ShareShow As String = "False"
            Public ProcessID As Integer
            Public CaptureDirectory As String = String.Empty

            ''' <summary>
            ''' One entry per recorded file: equal when the file name is.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim other As QItem = TryCast(obj, QItem)
                Return other IsNot Nothing AndAlso String.Equals(FileName, other.FileName, StringComparison.OrdinalIgnoreCase)
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return If(FileName, String.Empty).ToLowerInvariant().GetHashCode()
            End Function
        End Class

    End Class
End Namespace
