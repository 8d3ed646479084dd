Imports System.ComponentModel.Design
Imports System.IO
Imports System.Text

Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' One chapter of a recording being edited: a range of the file that is kept (Enabled) or cut.
    ''' </summary>
    Public Class MediaChapter
        Public Property Name As String = ""
        Public Property Enabled As Boolean = True
        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        Public Property Index As Integer
        Public Property VirtualChapter As String
        Public Property CustomNamed As Boolean
        Public Property IsAudioOnly As Boolean

        Public Function IsVirtualChapter() As Boolean
            Return Not String.IsNullOrEmpty(VirtualChapter)
        End Function

        Public ReadOnly Property Duration As TimeSpan
            Get
                Return EndTime - StartTime
            End Get
        End Property
    End Class

    Public Class MediaChapterCollection
        Inherits System.Collections.ObjectModel.Collection(Of MediaChapter)
    End Class

    ''' <summary>
    ''' The recording being edited: its file, length, kept range, EPG details and chapters.
    ''' </summary>
    Public Class MediaInfo
        Private ReadOnly _chapters As New MediaChapterCollection()

        Public Sub New(ByVal fileName As String, ByVal fileLength As TimeSpan)
            Me.FileName = fileName
            Me.FileLength = fileLength
            EndTime = fileLength
        End Sub

        Public ReadOnly Property FileName As String
        Public ReadOnly Property FileLength As TimeSpan
        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        Public Property UserFriendlyOffsetTime As TimeSpan
        Public Property SubtitleFileName As String
        Public Property IsAudioOly As Boolean
        Public Property Caption As String
        Public Property Description As String
        Public Property Rating As String
        Public Property Source As String
        Public Property Year As String

        Public ReadOnly Property Chapters As MediaChapterCollection
            Get
                Return _chapters
            End Get
        End Property
    End Class

    Public Class MediaChapterEventArgs
        Inherits EventArgs
        Public Sub New(ByVal chapter As MediaChapter, ByVal index As Integer, Optional ByVal propertyName As String = Nothing)
            Me.Chapter = chapter
            Me.Index = index
            Me.PropertyName = propertyName
        End Sub
        ''' <summary>The chapter field that changed (e.g. "Enabled"), or Nothing.</summary>
        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Chapter As MediaChapter
        Public ReadOnly Property Index As Integer
    End Class

    Public Class MediaInfoEventArgs
        Inherits EventArgs
        Public Sub New(ByVal media As MediaInfo, ByVal propertyName As String)
            Me.Media = media
            Me.PropertyName = propertyName
        End Sub
        Public ReadOnly Property Media As MediaInfo
        Public ReadOnly Property PropertyName As String
    End Class

    ''' <summary>
    ''' A view of the edit: told of every change the controller makes.
    ''' </summary>
    Public Interface IMediaEditListener
        Property Controller As MediaEditController
        Sub HandleChapterAdded(ByVal e As MediaChapterEventArgs)
        Sub HandleChapterChanged(ByVal e As MediaChapterEventArgs)
        Sub HandleChapterRemoved(ByVal e As MediaChapterEventArgs)
        Sub HandleMediaInfoChanged(ByVal e As MediaInfoEventArgs)
        Sub HandleMediaInfoLoaded(ByVal e As MediaInfoEventArgs)
        Sub HandleSelectionChanged(ByVal e As EventArgs)
        Sub Refresh()
        Sub SuspendLayout()
        Sub ResumeLayout()
    End Interface

    ''' <summary>
    ''' Which chapters are selected; the listeners hear each change.
    ''' </summary>
    Public Class ChapterSelection
        Private ReadOnly _owner As MediaEditController
        Private ReadOnly _selected As New List(Of Object)

        Friend Sub New(ByVal owner As MediaEditController)
            _owner = owner
        End Sub

        Public ReadOnly Property SelectionCount As Integer
            Get
                Return _selected.Count
            End Get
        End Property

        Public ReadOnly Property PrimarySelection As Object
            Get
                Return If(_selected.Count > 0, _selected(0), Nothing)
            End Get
        End Property

        Public Function GetSelectedComponents() As ICollection
            Return _selected.ToArray()
        End Function

        Public Sub SetSelectedComponents(ByVal components As ICollection, ByVal selectionType As SelectionTypes)
            If (selectionType And SelectionTypes.Add) = 0 Then _selected.Clear()
            For Each c As Object In components
                If Not _selected.Contains(c) Then _selected.Add(c)
            Next
            _owner.Notify(Sub(l) l.HandleSelectionChanged(EventArgs.Empty))
        End Sub
    End Class

    ''' <summary>
    ''' Subtitles of the recording, read from the .srt beside it.
    ''' </summary>
    Public Class SubtitleInfo
        Private ReadOnly _owner As MediaEditController

        Friend Sub New(ByVal owner As MediaEditController)
            _owner = owner
        End Sub

        ''' <summary>True when a subtitle segment of the recording's .srt overlaps the given range.</summary>
        Public Function HasSubtitle(ByVal startTime As TimeSpan, ByVal endTime As TimeSpan) As Boolean
            If _owner.Media Is Nothing Then Return False
            Dim srt As String = _owner.Media.SubtitleFileName
            If String.IsNullOrEmpty(srt) Then srt = Path.ChangeExtension(_owner.Media.FileName, "srt")
            If Not File.Exists(srt) Then Return False
            Dim doc As New Srt.SrtDocument()
            doc.Load(srt)
            Return doc.Segments.Any(Function(s) s.EndTime > startTime AndAlso s.StartTime < endTime)
        End Function
    End Class

    ''' <summary>
    ''' Holds the recording being edited and its chapters; slices, merges and selects chapters and
    ''' tells each listener (the chapter list, the merge button, ...) of the change.
    ''' </summary>
    Public Class MediaEditController
        Private ReadOnly _listeners As New List(Of IMediaEditListener)
        Private _media As MediaInfo
        Private _evalSuspended As Integer

        Public Sub New()
            Selection = New ChapterSelection(Me)
            Subtitles = New SubtitleInfo(Me)
        End Sub

        Public ReadOnly Property Selection As ChapterSelection
        Public ReadOnly Property Subtitles As SubtitleInfo
        ''' <summary>When set, disabled chapters lying between selected ones may be merged too.</summary>
        Public Property MergingNonContinuousChapters As Boolean

        Public ReadOnly Property Media As MediaInfo
            Get
                Return _media
            End Get
        End Property

        Public Sub AddListener(ByVal listener As IMediaEditListener)
            listener.Controller = Me
            _listeners.Add(listener)
        End Sub

        Friend Sub Notify(ByVal action As Action(Of IMediaEditListener))
            For Each l In _listeners.ToArray()
                action(l)
            Next
        End Sub

        ''' <summary>Loads a recording; with no chapters given, its kept range is one chapter.</summary>
        Public Sub Load(ByVal info As MediaInfo)
            _media = info
            If info.Chapters.Count = 0 Then
                info.Chapters.Add(New MediaChapter() With {.StartTime = info.StartTime, .EndTime = info.EndTime, .IsAudioOnly = info.IsAudioOly})
            End If
            Renumber()
            Notify(Sub(l) l.HandleMediaInfoLoaded(New MediaInfoEventArgs(info, Nothing)))
        End Sub

        Private Sub Renumber()
            For i As Integer = 0 To _media.Chapters.Count - 1
                _media.Chapters(i).Index = i
                If Not _media.Chapters(i).CustomNamed Then _media.Chapters(i).Name = "Chapter " & (i + 1)
            Next
        End Sub

        ''' <summary>Index of the chapter holding the time, or -1.</summary>
        Public Function GetChapterAtTime(ByVal time As TimeSpan) As Integer
            If _media Is Nothing Then Return -1
            For i As Integer = 0 To _media.Chapters.Count - 1
                If time >= _media.Chapters(i).StartTime AndAlso time < _media.Chapters(i).EndTime Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Cuts chapter index in two at the time; the second part is added after it.</summary>
        Public Sub SliceChapter(ByVal index As Integer, ByVal time As TimeSpan)
            Dim chapter = _media.Chapters(index)
            If time <= chapter.StartTime OrElse time >= chapter.EndTime Then Return
            Dim second As New MediaChapter() With {.StartTime = time, .EndTime = chapter.EndTime, .Enabled = chapter.Enabled, .IsAudioOnly = chapter.IsAudioOnly}
            chapter.EndTime = time
            _media.Chapters.Insert(index + 1, second)
            Renumber()
            Notify(Sub(l) l.HandleChapterChanged(New MediaChapterEventArgs(chapter, index)))
            Notify(Sub(l) l.HandleChapterAdded(New MediaChapterEventArgs(second, index + 1)))
        End Sub

        ''' <summary>Joins the chapters from first to last (inclusive) into the first.</summary>
        Public Sub MergeChapters(ByVal first As Integer, ByVal last As Integer)
            Dim chapter = _media.Chapters(first)
            chapter.EndTime = _media.Chapters(last).EndTime
            For i As Integer = last To first + 1 Step -1
                Dim removed = _media.Chapters(i)
                _media.Chapters.RemoveAt(i)
                Dim at As Integer = i
                Notify(Sub(l) l.HandleChapterRemoved(New MediaChapterEventArgs(removed, at)))
            Next
            Renumber()
            Notify(Sub(l) l.HandleChapterChanged(New MediaChapterEventArgs(chapter, first)))
        End Sub

        Private Function SelectedIndices() As List(Of Integer)
            Dim list As New List(Of Integer)
            For Each c As Object In Selection.GetSelectedComponents()
                Dim i = _media.Chapters.IndexOf(CType(c, MediaChapter))
                If i >= 0 Then list.Add(i)
            Next
            list.Sort()
            Return list
        End Function

        Public Function CanMergeSelectedChapters() As Boolean
            Dim indices As New List(Of Integer)
            Return CanMergeSelectedChapters(indices, False)
        End Function

        ''' <summary>
        ''' The selection can be merged when it holds at least two chapters that follow each other
        ''' (any chapter between them, when non-continuous merging is on). Fills the merge range
        ''' and tells whether a disabled audio-only chapter is among them.
        ''' </summary>
        Public Function CanMergeSelectedChapters(ByVal mergeIndices As List(Of Integer), ByRef isAudioOnlyDisabledChapters As Boolean) As Boolean
            If _media Is Nothing Then Return False
            Dim indices = SelectedIndices()
            If indices.Count < 2 Then Return False
            For i As Integer = 1 To indices.Count - 1
                If indices(i) <> indices(i - 1) + 1 AndAlso Not MergingNonContinuousChapters Then Return False
            Next
            mergeIndices.Clear()
            For i As Integer = indices(0) To indices(indices.Count - 1)
                mergeIndices.Add(i)
                If _media.Chapters(i).IsAudioOnly AndAlso Not _media.Chapters(i).Enabled Then isAudioOnlyDisabledChapters = True
            Next
            Return True
        End Function

        ''' <summary>True when chapters are joined by virtual names, so the splice points stay fixed.</summary>
        Public Function IsNoncontinuousChaptersLockedDownToMerge() As Boolean
            Return MergingNonContinuousChapters AndAlso _media IsNot Nothing AndAlso
                _media.Chapters.Any(Function(c) Not String.IsNullOrEmpty(c.VirtualChapter))
        End Function

        Public Sub SuspendLayout()
            Notify(Sub(l) l.SuspendLayout())
        End Sub

        Public Sub ResumeLayout()
            Notify(Sub(l) l.ResumeLayout())
        End Sub

        Public Sub SuspendEvalSubtitles()
            _evalSuspended += 1
        End Sub

        Public Sub ResumeEvalSubtitles()
            If _evalSuspended > 0 Then _evalSuspended -= 1
            If _evalSuspended = 0 AndAlso _media IsNot Nothing Then
                Notify(Sub(l) l.HandleMediaInfoChanged(New MediaInfoEventArgs(_media, "EndTime")))
            End If
        End Sub

        ''' <summary>Tells the listeners that a chapter's fields were changed from outside.</summary>
        Public Sub ChapterChanged(ByVal chapter As MediaChapter, ByVal propertyName As String)
            Notify(Sub(l) l.HandleChapterChanged(New MediaChapterEventArgs(chapter, _media.Chapters.IndexOf(chapter), propertyName)))
        End Sub
    End Class

    ''' <summary>
    ''' The chapter list of the editor: one checked row per chapter (name, start, end); the
    ''' rows selected here are the controller's selection.
    ''' </summary>
    Public Class ChaptersListView
        Inherits UserControl
        Implements IMediaEditListener

        Private ReadOnly _listView As New ListView()
        Private _controller As MediaEditController
        Private _updating As Boolean

        Public Sub New()
            _listView.Columns.Add("Chapter", 140)
            _listView.Columns.Add("Start", 70)
            _listView.Columns.Add("End", 70)
            Controls.Add(_listView)
            AddHandler _listView.SelectedIndexChanged, AddressOf OnListSelectionChanged
            AddHandler _listView.ItemChecked, AddressOf OnItemChecked
            AddHandler _listView.AfterLabelEdit, AddressOf OnAfterLabelEdit
        End Sub

        Public ReadOnly Property ListView As ListView
            Get
                Return _listView
            End Get
        End Property

        Public Property Controller As MediaEditController Implements IMediaEditListener.Controller
            Get
                Return _controller
            End Get
            Set(ByVal value As MediaEditController)
                _controller = value
            End Set
        End Property

        Private Sub OnListSelectionChanged(sender As Object, e As EventArgs)
            If _updating OrElse _controller Is Nothing OrElse _controller.Media Is Nothing Then Return
            Dim selected As New List(Of Object)
            For Each item As ListViewItem In _listView.SelectedItems
                selected.Add(item.Tag)
            Next
            _controller.Selection.SetSelectedComponents(selected, SelectionTypes.Replace)
        End Sub

        Private Sub OnItemChecked(sender As Object, e As ItemCheckedEventArgs)
            If _updating OrElse e.Item.Tag Is Nothing Then Return
            Dim chapter = CType(e.Item.Tag, MediaChapter)
            chapter.Enabled = e.Item.Checked
            _controller.ChapterChanged(chapter, "Enabled")
        End Sub

        Private Sub OnAfterLabelEdit(sender As Object, e As LabelEditEventArgs)
            If e.Label Is Nothing Then Return
            Dim chapter = CType(_listView.Items(e.Item).Tag, MediaChapter)
            chapter.Name = e.Label
            chapter.CustomNamed = True
        End Sub

        Public Overrides Sub Refresh() Implements IMediaEditListener.Refresh
            If _controller Is Nothing OrElse _controller.Media Is Nothing Then Return
            _updating = True
            _listView.BeginUpdate()
            _listView.Items.Clear()
            For Each chapter In _controller.Media.Chapters
                Dim item As New ListViewItem(If(String.IsNullOrEmpty(chapter.VirtualChapter), chapter.Name, chapter.VirtualChapter))
                item.SubItems.Add(chapter.StartTime.ToString("hh\:mm\:ss"))
                item.SubItems.Add(chapter.EndTime.ToString("hh\:mm\:ss"))
                item.Checked = chapter.Enabled
                item.Tag = chapter
                _listView.Items.Add(item)
            Next
            _listView.EndUpdate()
            _updating = False
            MyBase.Refresh()
        End Sub

        Public Sub HandleChapterAdded(e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterAdded
            Refresh()
        End Sub

        Public Sub HandleChapterChanged(e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterChanged
            Refresh()
        End Sub

        Public Sub HandleChapterRemoved(e As MediaChapterEventArgs) Implements IMediaEditListener.HandleChapterRemoved
            Refresh()
        End Sub

        Public Sub HandleMediaInfoChanged(e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoChanged
        End Sub

        Public Sub HandleMediaInfoLoaded(e As MediaInfoEventArgs) Implements IMediaEditListener.HandleMediaInfoLoaded
            Refresh()
        End Sub

        Public Sub HandleSelectionChanged(e As EventArgs) Implements IMediaEditListener.HandleSelectionChanged
            If _updating Then Return
            _updating = True
            Dim selected = _controller.Selection.GetSelectedComponents().Cast(Of Object)().ToList()
            For Each item As ListViewItem In _listView.Items
                item.Selected = selected.Contains(item.Tag)
            Next
            _updating = False
        End Sub

        Public Shadows Sub SuspendLayout() Implements IMediaEditListener.SuspendLayout
            MyBase.SuspendLayout()
        End Sub

        Public Shadows Sub ResumeLayout() Implements IMediaEditListener.ResumeLayout
            MyBase.ResumeLayout()
        End Sub
    End Class

    ''' <summary>Shows a status line of a long job.</summary>
    Public Interface IStatusBarService
        Sub SetStatus(ByVal status As String)
    End Interface

    ''' <summary>Tells the user (or a log) what the editor has to say.</summary>
    Public Interface IMessageService
        Sub WriteLine(ByVal text As String)
        Sub ShowError(ByVal text As String)
    End Interface

    Public Class MessageBoxService
        Implements IMessageService

        Private ReadOnly _owner As IWin32Window

        Public Sub New(ByVal owner As IWin32Window)
            _owner = owner
        End Sub

        Public Overridable Sub WriteLine(ByVal text As String) Implements IMessageService.WriteLine
            Trace.WriteLine(text)
        End Sub

        Public Overridable Sub ShowError(ByVal text As String) Implements IMessageService.ShowError
            MessageBox.Show(_owner, text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

    ''' <summary>
    ''' Splits one progress monitor into weighted parts: part i runs 0..100 and moves the whole by
    ''' its weight, so consecutive tasks fill one bar.
    ''' </summary>
    Public Class MultiTasksProgressMonitor
        Private ReadOnly _target As IProgressMonitor
        Private ReadOnly _parts As List(Of Part)

        Public Sub New(ByVal target As IProgressMonitor, ByVal weights As Double())
            _target = target
            _parts = weights.Select(Function(w) New Part(Me, w)).ToList()
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As IProgressMonitor
            Get
                Return _parts(index)
            End Get
        End Property

        Private Sub Update()
            Dim total As Double = 0
            For Each p In _parts
                total += p.Weight * p.Fraction
            Next
            _target.Value = _target.Minimum + CInt(Math.Round(total * (_target.Maximum - _target.Minimum)))
        End Sub

        Private Class Part
            Implements IProgressMonitor
            Private ReadOnly _owner As MultiTasksProgressMonitor
            Private _value As Integer
            Public ReadOnly Weight As Double

            Public Sub New(owner As MultiTasksProgressMonitor, weight As Double)
                _owner = owner
                Me.Weight = weight
            End Sub

            Public Property Minimum As Integer = 0 Implements IProgressMonitor.Minimum
            Public Property Maximum As Integer = 100 Implements IProgressMonitor.Maximum

            Public Property Value As Integer Implements IProgressMonitor.Value
                Get
                    Return _value
                End Get
                Set(value As Integer)
                    _value = value
                    _owner.Update()
                End Set
            End Property

            Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
                _owner._target.UpdateMessage(msg, ex)
            End Sub
            Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
                _owner._target.UpdateVideoTitle(title)
            End Sub
            Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
                _owner._target.EnableStartMergeControl(toEnable)
            End Sub
            Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
                _owner._target.EnableStopMergeControl(toEnable)
            End Sub
            Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
                _owner._target.ShowStartMergeControl()
            End Sub
            Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
                _owner._target.ShowStopMergeControl()
            End Sub

            Public ReadOnly Property Fraction As Double
                Get
                    If Maximum <= Minimum Then Return 0
                    Return Math.Max(0, Math.Min(1, (_value - Minimum) / CDbl(Maximum - Minimum)))
                End Get
            End Property
        End Class
    End Class

    Public Class OperationFailedException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Components.MediaEditor.Srt

    ''' <summary>One converted chapter and the subtitle file cut for it.</summary>
    Public Class ChapterSrtInfo
        Public Property SrtAvailable As Boolean
        Public Property SrtFilePath As String
        ''' <summary>Chapter length in seconds.</summary>
        Public Property ChapterDuration As Integer
    End Class

    Public Class SrtSegment
        Public Sub New(ByVal index As Integer, ByVal startTime As TimeSpan, ByVal endTime As TimeSpan, ByVal subtitles As String)
            Me.Index = index
            Me.StartTime = startTime
            Me.EndTime = endTime
            Me.Subtitles = subtitles
        End Sub
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property StartTime As TimeSpan
        Public ReadOnly Property EndTime As TimeSpan
        Public ReadOnly Property Subtitles As String
    End Class

    ''' <summary>A SubRip (.srt) file: numbered segments "hh:mm:ss,fff --> hh:mm:ss,fff" and their text.</summary>
    Public Class SrtDocument
        Public ReadOnly Property Segments As New List(Of SrtSegment)

        Public Sub Load(ByVal path As String)
            Segments.Clear()
            Dim blocks = File.ReadAllText(path).Replace(vbCrLf, vbLf).Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            For Each block In blocks
                Dim lines = block.Trim(ChrW(10), ChrW(&HFEFF)).Split(ChrW(10))
                If lines.Length < 2 Then Continue For
                Dim times = lines(1).Split(New String() {"-->"}, StringSplitOptions.None)
                If times.Length <> 2 Then Continue For
                Dim index As Integer
                Integer.TryParse(lines(0).Trim(), index)
                Segments.Add(New SrtSegment(index, ParseTime(times(0)), ParseTime(times(1)), String.Join(vbCrLf, lines.Skip(2))))
            Next
        End Sub

        ''' <summary>Adds a segment and gives the number of segments now held.</summary>
        Public Function AddNewSegment(ByVal segment As SrtSegment) As Integer
            Segments.Add(segment)
            Return Segments.Count
        End Function

        Public Sub Save(ByVal path As String)
            Dim sb As New StringBuilder()
            For Each s In Segments
                sb.Append(s.Index).Append(vbCrLf)
                sb.Append(FormatTime(s.StartTime)).Append(" --> ").Append(FormatTime(s.EndTime)).Append(vbCrLf)
                sb.Append(s.Subtitles).Append(vbCrLf).Append(vbCrLf)
            Next
            File.WriteAllText(path, sb.ToString())
        End Sub

        Friend Shared Function ParseTime(ByVal text As String) As TimeSpan
            Return TimeSpan.ParseExact(text.Trim().Replace(".", ","), "hh\:mm\:ss\,fff", Globalization.CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function FormatTime(ByVal time As TimeSpan) As String
            Return time.ToString("hh\:mm\:ss\,fff")
        End Function
    End Class

    ''' <summary>
    ''' Cuts a recording's subtitles into one .srt per chapter: the splice points (100-ns ticks)
    ''' bound the chapters; chapters not kept get no file; times are shifted to each chapter's start.
    ''' </summary>
    Public NotInheritable Class SrtSlicer
        Public Shared Property Logger As TraceListener

        Private Sub New()
        End Sub

        Public Shared Sub Run(ByVal srtFile As String, ByVal splicePoints As Long(), ByVal keep As Boolean(), ByVal outputFiles As String())
            Dim doc As New SrtDocument()
            doc.Load(srtFile)
            Dim bounds As New List(Of TimeSpan) From {TimeSpan.Zero}
            bounds.AddRange(splicePoints.Select(Function(t) TimeSpan.FromTicks(t)))
            bounds.Add(TimeSpan.MaxValue)
            Dim output As Integer = 0
            For chapter As Integer = 0 To bounds.Count - 2
                If keep IsNot Nothing AndAlso chapter < keep.Length AndAlso Not keep(chapter) Then Continue For
                If output >= outputFiles.Length Then Exit For
                Dim startT = bounds(chapter), endT = bounds(chapter + 1)
                Dim part As New SrtDocument()
                For Each s In doc.Segments.Where(Function(x) x.EndTime > startT AndAlso x.StartTime < endT)
                    Dim st = If(s.StartTime < startT, TimeSpan.Zero, s.StartTime - startT)
                    Dim en = If(s.EndTime > endT, endT - startT, s.EndTime - startT)
                    part.AddNewSegment(New SrtSegment(part.Segments.Count + 1, st, en, s.Subtitles))
                Next
                part.Save(outputFiles(output))
                If Logger IsNot Nothing Then Logger.WriteLine("SrtSlicer: " & outputFiles(output) & " " & part.Segments.Count & " segments")
                output += 1
            Next
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Components.MediaEditor.Controls

    Public Class ItemRemovedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal item As Object)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As Object
    End Class

    ''' <summary>A combo box whose list items can be removed with the Delete key; ItemRemoved tells of it.</summary>
    Public Class ComboBoxEx
        Inherits ComboBox

        Public Event ItemRemoved As EventHandler(Of ItemRemovedEventArgs)

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.Delete AndAlso DroppedDown AndAlso SelectedIndex >= 0 Then
                Dim item = Items(SelectedIndex)
                Items.RemoveAt(SelectedIndex)
                RaiseEvent ItemRemoved(Me, New ItemRemovedEventArgs(item))
                e.Handled = True
            End If
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), Font, e.Bounds, ForeColor, TextFormatFlags.VerticalCenter)
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    ''' <summary>Makes a text box select all its text when it gets the focus.</summary>
    Public NotInheritable Class AutoSelectAllTextBox
        Private Sub New()
        End Sub

        Public Shared Sub Register(ByVal box As TextBox)
            AddHandler box.Enter, Sub(s, e) box.SelectAll()
            AddHandler box.MouseUp, Sub(s, e) If box.SelectionLength = 0 Then box.SelectAll()
        End Sub
    End Class

End Namespace
