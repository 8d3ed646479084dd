Namespace OBLETRA
    ''' <summary>
    ''' The tuner's id and the queue operations the DVR's ActionQueue calls on an action file.
    ''' </summary>
    Partial Public Class XmlDVRTunerAction

        ''' <summary>
        ''' The tuner (1-6) the file belongs to, as in its name T&lt;n&gt;_action.xml.
        ''' </summary>
        Public TunerFriendlyID As Byte

        ''' <summary>
        ''' The file names a tuner: a device name and a friendly id.
        ''' </summary>
        Public Function IsValidFile() As Boolean
            Return Not String.IsNullOrEmpty(TunerDisplayName) AndAlso TunerFriendlyID > 0
        End Function

        Public Function Find(ByVal match As Predicate(Of TunerConfig.Tuner)) As TunerConfig.Tuner
            Return ItemQueue.Find(match)
        End Function

        Public Function IndexOf(ByVal item As TunerConfig.Tuner) As Integer
            Return ItemQueue.IndexOf(item)
        End Function

        Public Sub Sort(ByVal comparer As IComparer(Of TunerConfig.Tuner))
            ItemQueue.Sort(comparer)
        End Sub

    End Class
End Namespace
