Namespace OBLETRA.Utility
    ''' <summary>
    ''' A tuner's signal readings (TunerSignalStatistics.xml), one QItem per reading.
    ''' </summary>
    <Serializable()> _
    Public Class XmlDVBTReception

        Public ItemQueue As New List(Of QItem)

        <Serializable()> _
        Public Class QItem
            Public LogTime As String = String.Empty
            Public Frequency As Integer
            Public SignalLock As Boolean
            Public SignalPresent As Boolean
            Public SignalStreangth As Integer
            Public SignalQuality As Integer
        End Class

    End Class
End Namespace
