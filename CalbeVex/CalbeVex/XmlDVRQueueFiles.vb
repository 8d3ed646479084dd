Namespace CalbeVex
    ''' <summary>
    ''' A DVR recording queued for optimising (its .add file): the source, its split points and
    ''' chapters, and the metadata written with the result.
    ''' </summary>
    <Serializable()> _
    Public Class XmlDVROptimise
        Public QueueItem As QItem

        <Serializable()> _
        Public Class QItem
            Public ID As String
            ''' <summary>
            ''' A captured file by name ("T&lt;n&gt;_..."), an external one by full path.
            ''' </summary>
            Public Filename As String
            Public Title As String
            Public SplitPoints As String
            Public SplitRefTimePoints As String
            Public RequiredChapters As String
            ''' <summary>
            ''' "0" for a captured file, "1" for an external one.
            ''' </summary>
            Public SourceType As String
            Public ChapterNames As String
            Public Description As String
            Public Series As String
            Public Rating As String
            Public Channel As String
            Public BroadcastDate As String
            Public Year As String
            Public Creator As String
            Public IconResource As String
            Public TranscodeError As String

            Public Function IsExternalFile() As Boolean
                Return SourceType = "1"
            End Function

            Public Function IsTranscodeError() As Boolean
                Return Not String.IsNullOrEmpty(TranscodeError)
            End Function

            ''' <summary>
            ''' The tuner of a captured file, from its name "T&lt;n&gt;_...".
            ''' </summary>
            Public Function GetTunerFriendlyID() As Byte
                Return CByte(IO.Path.GetFileName(Filename).Substring(1, 1))
            End Function

            Public Overrides Function ToString() As String
                Return ID & ": " & Filename
            End Function
        End Class
    End Class

    ''' <summary>
    ''' A video from outside the tuners brought into the DVR (its .edit file).
    ''' </summary>
    <Serializable()> _
    Public Class XmlDVRExternal
        Public QueueItem As QItem

        <Serializable()> _
        Public Class QItem
            Public ID As String
            Public Filename As String
            Public SourceName As String
            ''' <summary>
            ''' "0" for a file in the DVR capture folder, "1" for one elsewhere.
            ''' </summary>
            Public SourceType As String
            Public Title As String

            Public Function IsExternalFile() As Boolean
                Return SourceType = "1"
            End Function

            Public Function GetTunerFriendlyID() As Byte
                Return CByte(IO.Path.GetFileName(Filename).Substring(1, 1))
            End Function
        End Class
    End Class
End Namespace
