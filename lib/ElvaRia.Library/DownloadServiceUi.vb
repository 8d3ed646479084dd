Imports System.ComponentModel.Design
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Library.DownloadService.Ui.Logic

Namespace ElvaRia.Library.DownloadService.Client

    ''' <summary>
    ''' Whether the library service that receives the records pushed from ElvaRia Online answers
    ''' (the host checks it periodically); the notification views show it.
    ''' </summary>
    Public NotInheritable Class RecordItemCollectionModelController
        Private Shared _isServiceHealthy As Boolean = True

        Public Shared Event ServiceHealthStatusChanged As EventHandler

        Public Shared ReadOnly Property IsServiceHealthy As Boolean
            Get
                Return _isServiceHealthy
            End Get
        End Property

        Public Shared Sub SetServiceHealthStatus(ByVal healthy As Boolean)
            If healthy = _isServiceHealthy Then Return
            _isServiceHealthy = healthy
            RaiseEvent ServiceHealthStatusChanged(Nothing, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Library.DownloadService.Ui.Logic

    ''' <summary>A record ElvaRia Online pushed to this library.</summary>
    <DataContract()>
    Public Class NotificationItem
        <DataMember()> Public Property Title As String
        <DataMember()> Public Property TrackingCode As String
        <DataMember()> Public Property CoverImageUrl As String
        ''' <summary>The cover image once downloaded (UpdateMissingCoverImages).</summary>
        Public Property CoverImagePath As String
    End Class

    ''' <summary>The queue of records pushed to this library ("Push-To" list).</summary>
    Public Interface IRecordManager
        ReadOnly Property NotificationQueue As IList(Of NotificationItem)
        Event NotificationQueueChanged As EventHandler
        ''' <summary>Reloads the queue from the download service; False when that failed.</summary>
        Function UpdateNotificationQueue() As Boolean
    End Interface

    ''' <summary>The queue from the download service: appSettings "DownloadServiceBaseUrl", GET {base}/notifications.</summary>
    Public Class RecordManager
        Inherits OnlineJsonClient
        Implements IRecordManager

        Private queue As IList(Of NotificationItem) = New List(Of NotificationItem)

        Public Sub New()
            MyBase.New("DownloadServiceBaseUrl")
        End Sub

        Public Event NotificationQueueChanged As EventHandler Implements IRecordManager.NotificationQueueChanged

        Public ReadOnly Property NotificationQueue As IList(Of NotificationItem) Implements IRecordManager.NotificationQueue
            Get
                Return queue
            End Get
        End Property

        Public Function UpdateNotificationQueue() As Boolean Implements IRecordManager.UpdateNotificationQueue
            If String.IsNullOrEmpty(BaseUrl) Then Return False
            Dim items = Send(Of NotificationItem())("GET", "notifications", Nothing)
            If items Is Nothing Then Return False
            queue = items.ToList()
            RaiseEvent NotificationQueueChanged(Me, EventArgs.Empty)
            Return True
        End Function
    End Class

    ''' <summary>The services of the notification views; Current is the last set made.</summary>
    Public NotInheritable Class UiServiceProvider
        Public Shared Property Current As IServiceContainer

        ''' <summary>A container below parentProvider with an IRecordManager.</summary>
        Public Shared Function CreateServices(ByVal parentProvider As IServiceProvider) As ServiceContainer
            Dim services As New ServiceContainer(parentProvider)
            services.AddService(GetType(IRecordManager), New RecordManager())
            Current = services
            Return services
        End Function

        ''' <summary>Downloads the cover images the queued records lack into the temporary folder.</summary>
        Public Shared Sub UpdateMissingCoverImages()
            If Current Is Nothing Then Return
            Dim manager = TryCast(Current.GetService(GetType(IRecordManager)), IRecordManager)
            If manager Is Nothing Then Return
            Using client As New WebClient()
                For Each item In manager.NotificationQueue.Where(Function(i) i.CoverImagePath Is Nothing AndAlso Not String.IsNullOrEmpty(i.CoverImageUrl)).ToList()
                    Dim target As String = Path.Combine(Path.GetTempPath(), "ElvaRiaCover_" & item.TrackingCode & ".jpg")
                    client.DownloadFile(item.CoverImageUrl, target)
                    item.CoverImagePath = target
                Next
            End Using
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Library.DownloadService.Ui.Classic

    ''' <summary>The notification page: the records pushed to this library, listed in the host control while shown.</summary>
    Public Class RecordItemCollectionSetViewController
        Private ReadOnly manager As IRecordManager
        Private ReadOnly listView As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill, .Visible = False}

        Public Sub New(ByVal services As IServiceProvider, ByVal host As Control)
            manager = TryCast(services.GetService(GetType(IRecordManager)), IRecordManager)
            listView.Columns.Add("Pushed from ElvaRia Online", 360)
            listView.Columns.Add("Tracking code", 120)
            host.Controls.Add(listView)
            listView.BringToFront()
            If manager IsNot Nothing Then AddHandler manager.NotificationQueueChanged, Sub() If listView.IsHandleCreated Then listView.BeginInvoke(New MethodInvoker(AddressOf Fill))
        End Sub

        Public ReadOnly Property IsShown As Boolean
            Get
                Return listView.Visible
            End Get
        End Property

        Public Sub Show()
            Fill()
            listView.Visible = True
        End Sub

        Public Sub Hide()
            listView.Visible = False
        End Sub

        Private Sub Fill()
            listView.Items.Clear()
            If manager Is Nothing Then Return
            For Each item In manager.NotificationQueue
                listView.Items.Add(New ListViewItem(New String() {item.Title, item.TrackingCode}))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The notification bar: how many records ElvaRia Online pushed (or that the library service
    ''' does not answer); clicking it opens or closes the notification page.
    ''' </summary>
    Public Class RecordItemCollectionViewController
        Private ReadOnly manager As IRecordManager
        Private ReadOnly page As RecordItemCollectionSetViewController
        Private ReadOnly bar As New LinkLabel With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}

        Public Sub New(ByVal services As IServiceProvider, ByVal barHost As Control, ByVal page As RecordItemCollectionSetViewController)
            manager = TryCast(services.GetService(GetType(IRecordManager)), IRecordManager)
            Me.page = page
            barHost.Controls.Add(bar)
            AddHandler bar.LinkClicked, Sub() If page.IsShown Then page.Hide() Else page.Show()
            If manager IsNot Nothing Then AddHandler manager.NotificationQueueChanged, Sub() UpdateBar()
            AddHandler RecordItemCollectionModelController.ServiceHealthStatusChanged, Sub() UpdateBar()
            UpdateBar()
        End Sub

        Public Function IsNotificationPageShown() As Boolean
            Return page.IsShown
        End Function

        Private Sub UpdateBar()
            If bar.InvokeRequired Then
                bar.BeginInvoke(New MethodInvoker(AddressOf UpdateBar))
                Return
            End If
            Dim count As Integer = If(manager Is Nothing, 0, manager.NotificationQueue.Count)
            bar.Text = If(Not RecordItemCollectionModelController.IsServiceHealthy,
                          "The library service does not answer: records pushed from ElvaRia Online cannot be received.",
                          String.Format("{0} records pushed from ElvaRia Online.", count))
            bar.LinkArea = If(RecordItemCollectionModelController.IsServiceHealthy, New LinkArea(0, bar.Text.Length), New LinkArea(0, 0))
        End Sub
    End Class

End Namespace
