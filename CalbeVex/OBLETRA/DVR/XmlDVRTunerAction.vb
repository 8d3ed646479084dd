Namespace OBLETRA
    ''' <summary>
    ''' A tuner's action queue (file T&lt;n&gt;_action.xml in the file watch folder): what the DVR
    ''' and the record service ask of the tuner, and the state the capture program reports back.
    ''' </summary>
    <Serializable()> _
    Public Class XmlDVRTunerAction

        Public TunerDisplayName As String = String.Empty
        ''' <summary>
        ''' How many tuners of other kinds precede this one; used to find the device.
        ''' </summary>
        Public PrecedentDiffTunersNumber As Byte
        ''' <summary>
        ''' Who wrote the file last.
        ''' </summary>
        Public Owner As DVR_STAKEHOLDER = DVR_STAKEHOLDER.NONE
        Public ItemQueue As New List(Of TunerConfig.Tuner)

        Default Public Property Item(ByVal index As Integer) As TunerConfig.Tuner
            Get
                Return ItemQueue(index)
            End Get
            Set(ByVal value As TunerConfig.Tuner)
                ItemQueue(index) = value
            End Set
        End Property

    End Class
End Namespace
