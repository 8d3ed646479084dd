Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.Utilities
Imports OBLETRA.TunerConfig

''' <summary>
''' One input of a tuner in the channel list (the composite input or a DVB service) with its
''' channel icons from the resources: "&lt;country&gt;_&lt;LCN&gt;__nogradient" for lists and
''' "&lt;country&gt;_&lt;LCN&gt;__switch" for the channel-switch overlay.
''' </summary>
Public Class TunerComboBoxItem
    Public Const IconHeight As Integer = 36

    Private Const PlaceHolderResource As String = "Placeholder__nogradient"
    Private Const ErrorResource As String = "Error__nogradient"
    Private Const InformationResource As String = "Information__nogradient"
    Private Const PlainResource As String = "Plain__nogradient"
    Private Const CompositeResource As String = "Composite"

    Private ReadOnly _tunerFriendlyID As Byte
    Private ReadOnly _input As ICVTunerInput

    Public Property ChannelIcon As Image
    ''' <summary>
    ''' Position of the item's icon in its tuner control's image list.
    ''' </summary>
    Public Property IconIndex As Integer

    Public Sub New(ByVal tunerFriendlyID As Byte, ByVal input As ICVTunerInput)
        _tunerFriendlyID = tunerFriendlyID
        _input = input
    End Sub

    Public ReadOnly Property vi As TunerInput
        Get
            Return If(_input Is Nothing, TunerInput.Unknown, _input.VI)
        End Get
    End Property

    Public ReadOnly Property IsExternalInput As Boolean
        Get
            Return TypeOf _input Is CVVideoInputComposite
        End Get
    End Property

    Public ReadOnly Property TunerInputDVBService As ICVTunerInput
        Get
            Return _input
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            If _input Is Nothing Then Return String.Empty
            If IsExternalInput Then Return DirectShowUtils.Instance().GetTunerInputNameComposite()
            Return _input.ChannelName
        End Get
    End Property

    ''' <summary>
    ''' The resource name of the channel's list icon; the placeholder for a service without one.
    ''' </summary>
    Public ReadOnly Property ChannelIconResource As String
        Get
            Dim name As String = GetChannelResourceBase() & "__nogradient"
            Return If(GetResourceImage(name) Is Nothing, PlaceHolderResource, name)
        End Get
    End Property

    Private Function GetChannelResourceBase() As String
        If IsExternalInput Then Return CompositeResource
        Dim service As DvbService = TryCast(_input, DvbService)
        If service Is Nothing Then Return "Placeholder"
        Return GetCountryPrefix() & "_" & service.LCN.ToString()
    End Function

    Private Shared Function GetCountryPrefix() As String
        Select Case ElvaRia.Components.Configuration.CConfig.DVR.CountryCode
            Case 44 : Return "UK"
            Case 64 : Return "NZ"
            Case Else : Return "AU"
        End Select
    End Function

    Private Shared Function GetResourceImage(ByVal name As String) As Image
        Return TryCast(My.Resources.ResourceManager.GetObject(name, My.Resources.Culture), Image)
    End Function

    Public Function GetIcon_ListView() As Image
        Return GetResourceImage(ChannelIconResource)
    End Function

    Public Function GetIcon_ListView_ExternalFile() As Image
        Return GetResourceImage(CompositeResource & "__nogradient")
    End Function

    Public Function GetIcon_ChannelSwitch() As Image
        Dim icon As Image = GetResourceImage(GetChannelResourceBase() & "__switch")
        Return If(icon, GetResourceImage("Placeholder__switch"))
    End Function

    ''' <summary>
    ''' Loads the list icon and notes its position in the tuner control's image list.
    ''' </summary>
    Public Sub LoadChannelIcon(ByVal index As Integer, ByVal owner As CDVRRecordControl)
        IconIndex = index
        ChannelIcon = GetIcon_ListView()
    End Sub

    ''' <summary>
    ''' Sets the icon drawn beside the item; Nothing where the input has none of its own.
    ''' </summary>
    Public Sub SelectChannelIcon(ByVal reload As Boolean)
        If reload OrElse ChannelIcon Is Nothing Then
            ChannelIcon = If(ChannelIconResource = PlaceHolderResource, Nothing, GetIcon_ListView())
        End If
    End Sub

    ''' <summary>
    ''' Shows the channel-switch overlay on the preview panel.
    ''' </summary>
    Public Sub LoadChannelSwitchControl(ByVal panel As Control, ByVal switchPanel As Control)
        RemoveChannelSwitchControl(panel)
        panel.Controls.Add(switchPanel)
        switchPanel.BringToFront()
    End Sub

    Public Sub RemoveChannelSwitchControl(ByVal panel As Control)
        For Each ctl As Control In panel.Controls.OfType(Of TransparantPanel)().ToList()
            panel.Controls.Remove(ctl)
            ctl.Dispose()
        Next
    End Sub

    Public Shared Function GetPlaceHolderIconResource() As String
        Return PlaceHolderResource
    End Function

    Public Shared Function GetPlaceHolderIcon() As Image
        Return GetResourceImage(PlaceHolderResource)
    End Function

    Public Shared Function GetIconResourceError() As String
        Return ErrorResource
    End Function

    Public Shared Function GetIconResourceInformation() As String
        Return InformationResource
    End Function

    Public Shared Function GetIconInformation() As Image
        Return GetResourceImage(InformationResource)
    End Function

    Public Shared Function GetIconResourcePlain() As String
        Return PlainResource
    End Function

    Public Shared Function GetIconPlain() As Image
        Return GetResourceImage(PlainResource)
    End Function

    ''' <summary>
    ''' The key of a queued recording's icon: the channel icon it was recorded from, else the placeholder.
    ''' </summary>
    Public Shared Function GetOptimiseQueuIconResource(ByVal iconResource As String) As String
        Return If(String.IsNullOrEmpty(iconResource) OrElse GetResourceImage(iconResource) Is Nothing, PlaceHolderResource, iconResource)
    End Function

    Public Shared Function GetOptimiseQueueIcon(ByVal iconResource As String) As Image
        Return GetResourceImage(GetOptimiseQueuIconResource(iconResource))
    End Function
End Class

''' <summary>
''' Orders queue items by start time, earliest first; as a list view's sorter it orders the rows
''' by the start time of the queue items in their tags (TunerScheduleItem).
''' </summary>
Public Class DVRTunerScheduleStartTimeComparer
    Implements IComparer(Of Tuner), IComparer

    Public Function Compare(ByVal x As Tuner, ByVal y As Tuner) As Integer Implements IComparer(Of Tuner).Compare
        Return DateTime.Compare(x.StartTimeValue(), y.StartTimeValue())
    End Function

    Private Function CompareRows(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return Compare(DirectCast(DirectCast(x, ListViewItem).Tag, CalbeVex.TunerScheduleItem).m_tuner,
                       DirectCast(DirectCast(y, ListViewItem).Tag, CalbeVex.TunerScheduleItem).m_tuner)
    End Function
End Class

''' <summary>
''' The mask DVRListView.Add sets on a sub-item: its image (the list view's LVIF_IMAGE).
''' </summary>
Public Enum ListViewItemImages As UInteger
    GreyDot = DVRListView.LVIF_IMAGE
End Enum

''' <summary>
''' A row's state icon: its index in the import list's image list (error, information, plain).
''' </summary>
Public Enum OptimiseState
    [Error] = 0
    Pending = 1
    Complete = 2
End Enum
