''' <summary>
''' Pairs a video input display name with its TunerComboBoxItem; the parameterless constructor
''' leaves both Nothing.
''' </summary>
Public Class ChannelToVideoInputMap
    Public Property VideoInputNameDisplay As String
    Public Property VideoInputObj As TunerComboBoxItem
    Public Sub New()

    End Sub
    Public Sub New(ByVal vind As String, ByVal ch As TunerComboBoxItem)
        VideoInputNameDisplay = vind
        VideoInputObj = ch
    End Sub
End Class
