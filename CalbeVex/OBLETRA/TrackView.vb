Imports System.Text.RegularExpressions

Namespace OBLETRA
    Partial Public Class TrackView

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub


        ''' <summary>
        ''' Maps track ID to its ListViewItem; AddTrack, RemoveIfExceedMax and EndTrack keep it in
        ''' step with the ListView rows.
        ''' </summary>
        Private _trackItems As New Hashtable

        Private _filterRegex As Regex
        Private _filter As String
        <System.ComponentModel.DefaultValue(""), System.ComponentModel.Category("Track")> _
        Public Property Filter() As String
            Get
                Return _filter
            End Get
            Set(ByVal Value As String)
                If Not Object.Equals(_filter, Value) Then
                    _filter = Value
                    ' Nothing or an empty pattern clears the filter, so every category is
                    ' accepted.
                    If Not _filter Is Nothing AndAlso _filter IsNot String.Empty Then
                        _filterRegex = New Regex(_filter)
                    Else
                        _filterRegex = Nothing
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gives the value's position within min..max as a percentage with two decimals, in
        ''' current-culture format. For example, min 0, max 200 and value 50 give 25.00%; an empty
        ''' range gives 0.00%.
        ''' </summary>
        Private Function GetProcentageText(ByVal track As ITrackListener) As String
            ' Converting to Double before subtracting keeps extreme Integer bounds from
            ' overflowing.
            Dim range As Double = CDbl(track.MaxValue) - CDbl(track.MinValue)
            Dim value As Double = 0
            If range <> 0 Then value = (CDbl(track.Value) - CDbl(track.MinValue)) * 100 / range
            Return String.Format("{0:f2}%", value)
        End Function
        ''' <summary>
        ''' The row cap, checked only when a row is added; lowering it does not trim existing rows.
        ''' </summary>
        Private _maxCount As Integer = 100
        <System.ComponentModel.DefaultValue(100), System.ComponentModel.Category("Track")> _
        Public Property MaxCount() As Integer
            Get
                Return _maxCount
            End Get
            Set(ByVal Value As Integer)
                If Not Object.Equals(_maxCount, Value) Then
                    _maxCount = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Must run on the UI thread, because AddTrack edits the ListView directly.
        ''' </summary>
        Public Sub StartTrack()
            SyncLock Me
                ' Control safe thread not support properly, so change to single thread
                Me.ListView.SuspendLayout()
                Try
                    ' Subscribing before loading the existing listeners means no track is missed;
                    ' one that arrives by both paths is skipped by AddTrack's ID check.
                    AddHandler TrackManagerAccessor.Manager().TrackAdded, New TrackManager.TrackDelegate(AddressOf Me.TrackManagerTrackAdded)
                    Dim tracks As System.Collections.IEnumerable = TrackManagerAccessor.Manager().GetListeners()
                    For Each track As ITrackListener In tracks
                        AddTrack(track)
                    Next track
                Finally
                    Me.ListView.ResumeLayout()
                End Try
            End SyncLock
        End Sub

        Private Delegate Sub TrackDelegate(ByVal id As Guid)

        ''' <summary>
        ''' Called on a pool thread; Invoke blocks until the private Guid overload has run on the UI
        ''' thread, which requires the control's handle to exist.
        ''' </summary>
        Public Sub TrackManagerTrackAdded(ByVal sender As Object, ByVal id As Guid)
            Me.Invoke(New TrackDelegate(AddressOf Me.TrackManagerTrackAdded), New Object() {id})
        End Sub

        Private Sub TrackManagerTrackAdded(ByVal id As Guid)
            Me.ListView.SuspendLayout()
            Try
                Dim track As ITrackListener = TrackManagerAccessor.Manager().GetListenerByID(id)
                AddTrack(track)
            Finally
                Me.ListView.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Serves both Changed and StatusChanged, passing only the ID to the UI thread.
        ''' </summary>
        Public Sub TrackChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim track As ITrackListener = CType(sender, ITrackListener)
            Me.Invoke(New TrackDelegate(AddressOf Me.UpdateTrack), New Object() {track.ID})
        End Sub

        ''' <summary>
        ''' IDs no longer in _trackItems are ignored; each text is set only when it differs, to
        ''' avoid needless repaints, and every property read goes to the track through its proxy.
        ''' </summary>
        Private Sub UpdateTrack(ByVal id As Guid)
            SyncLock Me
                Dim item As ListViewItem = CType(_trackItems(id), ListViewItem)
                If Not item Is Nothing Then
                    Dim track As ITrackListener = CType(item.Tag, ITrackListener)
                    ' Control not support progress bar
                    Dim progressValue As Single = CSng(track.Value / 100)
                    Dim subItemText As String = GetProcentageText(track)
                    ' Sub-items 2 to 5 are percentage, status, start time and duration, matching
                    ' the order used in AddTrack.
                    If subItemText <> item.SubItems(2).Text Then
                        item.SubItems(2).Text = subItemText
                    End If
                    ' description
                    subItemText = track.Status
                    If subItemText <> item.SubItems(3).Text Then
                        item.SubItems(3).Text = subItemText
                    End If
                    subItemText = track.StartTime.ToString()
                    If subItemText <> item.SubItems(4).Text Then
                        item.SubItems(4).Text = subItemText
                    End If
                    Dim dr As TimeSpan = track.Duration
                    ' Hours are not wrapped at 24: 26 hours 5 minutes 3 seconds shows as 26:05:03.
                    subItemText = String.Format("{0:d2}:{1:d2}:{2:d2}", CInt(Math.Floor(dr.TotalHours)), dr.Minutes, dr.Seconds)
                    If subItemText <> item.SubItems(5).Text Then
                        item.SubItems(5).Text = subItemText
                    End If
                End If
            End SyncLock
        End Sub

        Public Sub AddTrack(ByVal track As ITrackListener)
            ' Duplicate IDs are skipped, and tracks whose Category fails the filter are never
            ' shown.
            If Not _trackItems.Contains(track.ID) Then
                If _filterRegex Is Nothing OrElse _filterRegex.IsMatch(track.Category) Then
                    ' Makes room before inserting, so the row count stays at or below MaxCount.
                    RemoveIfExceedMax()

                    Dim trackName As String = track.Name
                    Dim item As New ListViewItem(trackName)
                    item.SubItems.Add(track.Category)
                    ' control not support progress bar
                    item.SubItems.Add(GetProcentageText(track))
                    ' description
                    item.SubItems.Add(track.Status)
                    item.SubItems.Add(track.StartTime.ToString())
                    ' Duration starts at zero on screen and changes only on the first update.
                    item.SubItems.Add("00:00:00")
                    ' Sub-item 6 holds the URI that a double-click opens.
                    item.SubItems.Add(track.Uri)

                    item.Tag = track
                    _trackItems.Add(track.ID, item)
                    ' New rows go on top, so the bottom row is always the oldest.
                    Me.ListView.Items.Insert(0, item)

                    ' Subscribing after the row is registered lets an immediate event find it in
                    ' _trackItems.
                    AddHandler track.Changed, AddressOf TrackChanged
                    AddHandler track.StatusChanged, AddressOf TrackChanged
                End If
            End If
        End Sub

        Private Sub RemoveIfExceedMax()
            ' Removes only the bottom row; since it runs once per add, a full list stays at the
            ' same size.
            If Me.ListView.Items.Count >= MaxCount Then
                ' remove last
                Dim last As Integer = Me.ListView.Items.Count - 1
                Dim item As ListViewItem = Me.ListView.Items(last)
                Dim track As ITrackListener = CType(item.Tag, ITrackListener)
                ' The row is unregistered and its events unhooked before removal, so later notices
                ' for that track are ignored.
                _trackItems.Remove(track.ID)
                RemoveHandler track.Changed, AddressOf TrackChanged
                RemoveHandler track.StatusChanged, AddressOf TrackChanged
                Me.ListView.Items.RemoveAt(last)
            End If
        End Sub
        Public Sub EndTrack()
            SyncLock Me
                ' A new delegate for the same method and target counts as equal, so this undoes
                ' the subscription made in StartTrack.
                RemoveHandler TrackManagerAccessor.Manager().TrackAdded, New TrackManager.TrackDelegate(AddressOf Me.TrackManagerTrackAdded)
                _trackItems.Clear()
                ' Each row's events are unhooked before the rows are cleared.
                For Each item As ListViewItem In Me.ListView.Items
                    Dim track As ITrackListener = CType(item.Tag, ITrackListener)
                    RemoveHandler track.Changed, AddressOf TrackChanged
                    RemoveHandler track.StatusChanged, AddressOf TrackChanged
                Next item
                Me.ListView.Items.Clear()
            End SyncLock
        End Sub


        Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.DoubleClick

            If Me.ListView.SelectedIndices.Count > 0 Then
                Dim item As ListViewItem = Me.ListView.SelectedItems(0)
                If Not item Is Nothing Then
                    ' Passes the URI column to the shell, which opens it with its default handler;
                    ' an empty URI does nothing.
                    Dim uri As String = item.SubItems(6).Text
                    If uri IsNot Nothing AndAlso uri <> String.Empty Then
                        System.Diagnostics.Process.Start(uri)
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
