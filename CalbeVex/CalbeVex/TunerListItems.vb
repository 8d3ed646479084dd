Namespace CalbeVex
    ''' <summary>
    ''' A queue item of one tuner as the DVR's lists and queue events carry it: the sender of
    ''' the ActionQueue events and the Tag of a recording in the list of recordings to edit.
    ''' </summary>
    Public Class TunerScheduleItem
        Public m_tuner As OBLETRA.TunerConfig.Tuner
        Public tunerFriendlyID As Byte
    End Class

    ''' <summary>
    ''' A recording queued to be added to the library (the Tag of a row of the DVR's import list):
    ''' its .add file entry, what it becomes, and whether the user cancelled it.
    ''' </summary>
    Public Class TunerOptimiseItem
        Public Enum TranscodeMode
            TranscodeVideo
            TranscodeAudio
            ''' <summary>
            ''' A video kept on this machine rather than sent to the server.
            ''' </summary>
            TranscodeVideoLocal
        End Enum

        Public Item As XmlDVROptimise.QItem
        Public TargetObjectType As TranscodeMode
        Public TunerFriendlyID As Byte
        Public Aborted As Boolean

        Public Overrides Function ToString() As String
            Return If(Item Is Nothing, String.Empty, Item.ToString())
        End Function
    End Class
End Namespace
