Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs

''' <summary>
''' A tuner's channel as the channel list shows it: its logo from the resources
''' ("{country}_{LCN}__nogradient"), else the placeholder logo.
''' </summary>
Public Class TunerComboBoxItem
    Private Const PlaceHolderResource As String = "Placeholder__nogradient"
    Private ReadOnly _input As ICVTunerInput
    Private ReadOnly _culture As _247Culture

    Public Sub New(ByVal tunerFriendlyID As Byte, ByVal input As ICVTunerInput, ByVal culture As _247Culture)
        Me.TunerFriendlyID = tunerFriendlyID
        _input = input
        _culture = culture
    End Sub

    Public ReadOnly Property TunerFriendlyID As Byte
    Public Property ChannelIcon As Image

    Public ReadOnly Property ChannelIconResource As String
        Get
            Dim service = TryCast(_input, DvbService)
            If service Is Nothing Then Return PlaceHolderResource
            Dim prefix As String
            Select Case If(_culture Is Nothing, 61S, _culture.CountryCode)
                Case 44 : prefix = "UK"
                Case 64 : prefix = "NZ"
                Case Else : prefix = "AU"
            End Select
            Dim name = String.Format("{0}_{1}__nogradient", prefix, service.LCN)
            Return If(My.Resources.ResourceManager.GetObject(name, My.Resources.Culture) Is Nothing, PlaceHolderResource, name)
        End Get
    End Property

    Public Sub LoadChannelIcon(ByVal owner As Form)
        ChannelIcon = TryCast(My.Resources.ResourceManager.GetObject(ChannelIconResource, My.Resources.Culture), Image)
    End Sub

    Public Overrides Function ToString() As String
        Return If(_input Is Nothing, String.Empty, _input.ChannelName)
    End Function
End Class
