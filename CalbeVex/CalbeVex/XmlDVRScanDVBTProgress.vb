Namespace CalbeVex
    ''' <summary>
    ''' Progress of a tuner's DVB-T channel scan, written by the scanning tuner process and read by
    ''' the DVR to draw it (file T&lt;n&gt;_ScanDVBTProgress.xml in the file watch folder).
    ''' </summary>
    <Serializable()> _
    Public Class XmlDVRScanDVBTProgress
        ''' <summary>
        ''' Percent done, 0 to 100.
        ''' </summary>
        Public ScanProgress As Integer
        Public NumberOfChannelsFound As Integer
    End Class
End Namespace
