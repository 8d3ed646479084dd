' DVR (DigitalVideoRecorder) services of the media editor: status/progress fan-out, MPEG index, SRT chapter cuts, and the
' chapterization XML form of MediaInfo/MediaChapter (Partial parts of the classes in MediaEdit.vb).
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' IStatusBarService over a label: the status goes into MessageFormat ("{0}" by default),
    ''' on the label's own thread.
    ''' </summary>
    Public Class LabelStatusBarService
        Implements IStatusBarService

        Private ReadOnly _label As Label

        Public Property MessageFormat As String = "{0}"

        Public Sub New(ByVal label As Label)
            _label = label
        End Sub

        Public Sub SetStatus(ByVal status As String) Implements IStatusBarService.SetStatus
            Dim text As String = String.Format(MessageFormat, status)
            If _label.InvokeRequired Then
                _label.Invoke(New Action(Sub() _label.Text = text))
            Else
                _label.Text = text
            End If
        End Sub
    End Class

    ''' <summary>
    ''' IProgressMonitor over a progress bar, set on the bar's own thread.
    ''' </summary>
    Public Class ProgressBarMonitor
        Implements IProgressMonitor

        Private ReadOnly _bar As ProgressBar

        Public Sub New(ByVal bar As ProgressBar)
            _bar = bar
        End Sub

        Private Sub OnBar(ByVal action As Action)
            If _bar.InvokeRequired Then _bar.Invoke(action) Else action()
        End Sub

        Public Property Minimum As Integer Implements IProgressMonitor.Minimum
            Get
                Return _bar.Minimum
            End Get
            Set(ByVal value As Integer)
                OnBar(Sub() _bar.Minimum = value)
            End Set
        End Property

        Public Property Maximum As Integer Implements IProgressMonitor.Maximum
            Get
                Return _bar.Maximum
            End Get
            Set(ByVal value As Integer)
                OnBar(Sub() _bar.Maximum = value)
            End Set
        End Property

        Public Property Value As Integer Implements IProgressMonitor.Value
            Get
                Return _bar.Value
            End Get
            Set(ByVal value As Integer)
                OnBar(Sub() _bar.Value = Math.Max(_bar.Minimum, Math.Min(_bar.Maximum, value)))
            End Set
        End Property

        ' Messages, the video title and the merge buttons belong to the chapter merge: this monitor shows progress only.
        Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
        End Sub
        Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
        End Sub
        Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
        End Sub
        Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
        End Sub
        Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
        End Sub
        Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
        End Sub
    End Class

    ''' <summary>
    ''' One progress fanned out to several monitors: each gets the value scaled to its own range.
    ''' </summary>
    Public Class ProgressMonitorContainer
        Implements IProgressMonitor

        Private ReadOnly _monitors As New List(Of IProgressMonitor)
        Private _value As Integer

        Public Property Minimum As Integer = 0 Implements IProgressMonitor.Minimum
        Public Property Maximum As Integer = 100 Implements IProgressMonitor.Maximum

        Public Sub AddMonitor(ByVal monitor As IProgressMonitor)
            _monitors.Add(monitor)
        End Sub

        Public Property Value As Integer Implements IProgressMonitor.Value
            Get
                Return _value
            End Get
            Set(ByVal value As Integer)
                _value = value
                Dim fraction As Double = If(Maximum = Minimum, 0.0, (value - Minimum) / CDbl(Maximum - Minimum))
                For Each monitor As IProgressMonitor In _monitors
                    monitor.Value = monitor.Minimum + CInt(fraction * (monitor.Maximum - monitor.Minimum))
                Next
            End Set
        End Property

        Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
            _monitors.ForEach(Sub(m) m.UpdateMessage(msg, ex))
        End Sub
        Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
            _monitors.ForEach(Sub(m) m.UpdateVideoTitle(title))
        End Sub
        Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
            _monitors.ForEach(Sub(m) m.EnableStartMergeControl(toEnable))
        End Sub
        Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
            _monitors.ForEach(Sub(m) m.EnableStopMergeControl(toEnable))
        End Sub
        Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
            _monitors.ForEach(Sub(m) m.ShowStartMergeControl())
        End Sub
        Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
            _monitors.ForEach(Sub(m) m.ShowStopMergeControl())
        End Sub
    End Class

    ''' <summary>
    ''' Estimates the time a job still needs from the progress made since Start; raises Changed
    ''' with each new estimate.
    ''' </summary>
    Public Class ProgressTimeEvaluator
        Implements IProgressMonitor

        Private _started As DateTime
        Private _value As Integer

        Public Event Changed As EventHandler

        Public Property Minimum As Integer = 0 Implements IProgressMonitor.Minimum
        Public Property Maximum As Integer = 100 Implements IProgressMonitor.Maximum
        Public ReadOnly Property TimeRemain As TimeSpan

        Public Sub Start()
            _started = DateTime.Now
            _TimeRemain = TimeSpan.Zero
        End Sub

        Public Property Value As Integer Implements IProgressMonitor.Value
            Get
                Return _value
            End Get
            Set(ByVal value As Integer)
                _value = value
                Dim done As Double = value - Minimum
                If done <= 0 OrElse Maximum <= Minimum Then Return
                Dim elapsed As TimeSpan = DateTime.Now - _started
                _TimeRemain = TimeSpan.FromTicks(CLng(elapsed.Ticks * (Maximum - value) / done))
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ' Messages, the video title and the merge buttons belong to the chapter merge: this monitor shows progress only.
        Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
        End Sub
        Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
        End Sub
        Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
        End Sub
        Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
        End Sub
        Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
        End Sub
        Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
        End Sub
    End Class

    ''' <summary>
    ''' A chapter as the chapterization file (&lt;video&gt;.chapterization.xml) keeps it; times as ticks.
    ''' </summary>
    Partial Public Class MediaChapter
        Implements IXmlSerializable

        Private Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Private Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim element As XElement = CType(XNode.ReadFrom(reader), XElement)
            Name = CStr(element.Element("Name"))
            Enabled = CBool(If(element.Element("Enabled"), New XElement("Enabled", True)))
            CustomNamed = CBool(If(element.Element("CustomNamed"), New XElement("CustomNamed", False)))
            StartTime = TimeSpan.FromTicks(CLng(If(element.Element("StartTime"), New XElement("StartTime", 0))))
            EndTime = TimeSpan.FromTicks(CLng(If(element.Element("EndTime"), New XElement("EndTime", 0))))
        End Sub

        Private Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            writer.WriteElementString("Name", If(Name, String.Empty))
            writer.WriteElementString("Enabled", XmlConvert.ToString(Enabled))
            writer.WriteElementString("CustomNamed", XmlConvert.ToString(CustomNamed))
            writer.WriteElementString("StartTime", XmlConvert.ToString(StartTime.Ticks))
            writer.WriteElementString("EndTime", XmlConvert.ToString(EndTime.Ticks))
        End Sub
    End Class

    ''' <summary>
    ''' A recording's chapterization as its file keeps it: title, end and chapters.
    ''' </summary>
    Partial Public Class MediaInfo
        Implements IXmlSerializable

        ''' <summary>
        ''' An empty chapterization, to be filled in or read from its file.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty, TimeSpan.Zero)
        End Sub

        Private Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Private Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim element As XElement = CType(XNode.ReadFrom(reader), XElement)
            Caption = CStr(element.Element("Caption"))
            EndTime = TimeSpan.FromTicks(CLng(If(element.Element("EndTime"), New XElement("EndTime", 0))))
            For Each chapterElement As XElement In element.Elements("Chapters").Elements("MediaChapter")
                Dim chapter As New MediaChapter()
                Using chapterReader As XmlReader = chapterElement.CreateReader()
                    chapterReader.MoveToContent()
                    CType(chapter, IXmlSerializable).ReadXml(chapterReader)
                End Using
                Chapters.Add(chapter)
            Next
        End Sub

        Private Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            writer.WriteElementString("Caption", If(Caption, String.Empty))
            writer.WriteElementString("EndTime", XmlConvert.ToString(EndTime.Ticks))
            writer.WriteStartElement("Chapters")
            For Each chapter As MediaChapter In Chapters
                writer.WriteStartElement("MediaChapter")
                CType(chapter, IXmlSerializable).WriteXml(writer)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End Sub
    End Class

    ''' <summary>
    ''' MPEG program/elementary streams, recognised by their first start code.
    ''' </summary>
    Public NotInheritable Class MpegHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' True when the file starts with an MPEG pack header (00 00 01 BA) or sequence header (00 00 01 B3).
        ''' </summary>
        Public Shared Function IsMpegFile(ByVal path As String) As Boolean
            If Not File.Exists(path) Then Return False
            Dim header(3) As Byte
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                If stream.Read(header, 0, 4) < 4 Then Return False
            End Using
            Return header(0) = 0 AndAlso header(1) = 0 AndAlso header(2) = 1 AndAlso (header(3) = &HBA OrElse header(3) = &HB3)
        End Function
    End Class

    ''' <summary>
    ''' Writes the seek index of an MPEG file, &lt;indexFolder&gt;\&lt;file name&gt;.inx: the byte offset
    ''' of every sequence and GOP header (start codes 00 00 01 B3 / B8), one per line.
    ''' </summary>
    Public Class MpegIndexBuilder
        Private ReadOnly _fileName As String
        Private ReadOnly _indexFolder As String

        Public Sub New(ByVal fileName As String, ByVal indexFolder As String)
            _fileName = fileName
            _indexFolder = indexFolder
        End Sub

        Public ReadOnly Property IndexFile As String
            Get
                Return Path.Combine(_indexFolder, Path.GetFileName(_fileName) & ".inx")
            End Get
        End Property

        Public Sub Run(ByVal services As IServiceProvider)
            Dim status = TryCast(services?.GetService(GetType(IStatusBarService)), IStatusBarService)
            Dim monitor = TryCast(services?.GetService(GetType(IProgressMonitor)), IProgressMonitor)
            If status IsNot Nothing Then status.SetStatus("Building index for " & Path.GetFileName(_fileName))
            If monitor IsNot Nothing Then
                monitor.Minimum = 0
                monitor.Maximum = 100
            End If
            Dim buffer(65535) As Byte
            Dim offsets As New List(Of Long)
            Dim code As UInteger = &HFFFFFFFFUI
            Dim position As Long = 0
            Using input As New FileStream(_fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim length As Long = input.Length
                Dim read As Integer = input.Read(buffer, 0, buffer.Length)
                While read > 0
                    For i As Integer = 0 To read - 1
                        code = (code << 8) Or buffer(i)
                        If code = &H1B3UI OrElse code = &H1B8UI Then offsets.Add(position + i - 3)
                    Next
                    position += read
                    If monitor IsNot Nothing AndAlso length > 0 Then monitor.Value = CInt(position * 100 \ length)
                    read = input.Read(buffer, 0, buffer.Length)
                End While
            End Using
            File.WriteAllLines(IndexFile, offsets.Select(Function(o) o.ToString()))
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Components.MediaEditor.Srt

    Partial Public NotInheritable Class SrtSlicer

        ''' <summary>
        ''' Cuts the document at the split points (chapter boundaries after the first chapter's
        ''' start): one document per chapter, so one more than there are points, each holding the
        ''' subtitles that start in its chapter with times made relative to the chapter start.
        ''' </summary>
        Public Shared Function Split(ByVal document As SrtDocument, ByVal splitPoints As TimeSpan()) As SrtDocument()
            Dim bounds As New List(Of TimeSpan) From {TimeSpan.Zero}
            bounds.AddRange(splitPoints)
            bounds.Add(TimeSpan.MaxValue)
            Dim result(splitPoints.Length) As SrtDocument
            For i As Integer = 0 To splitPoints.Length
                Dim start As TimeSpan = bounds(i)
                Dim [end] As TimeSpan = bounds(i + 1)
                result(i) = New SrtDocument()
                For Each segment As SrtSegment In document.Segments.Where(Function(s) s.StartTime >= start AndAlso s.StartTime < [end])
                    Dim segmentEnd As TimeSpan = If(segment.EndTime > [end], [end], segment.EndTime)
                    result(i).AddNewSegment(New SrtSegment(result(i).Segments.Count + 1, segment.StartTime - start, segmentEnd - start, segment.Subtitles))
                Next
            Next
            Return result
        End Function
    End Class

    Public NotInheritable Class SrtUtilities
        Private Sub New()
        End Sub

        ''' <summary>
        ''' For each chapter (split points in 100 ns ticks; one more chapter than points), whether
        ''' a subtitle of the .srt starts in it. All False without the file.
        ''' </summary>
        Public Shared Function HasSubtitles(ByVal srtPath As String, ByVal splitPoints As Long()) As Boolean()
            Dim result(splitPoints.Length) As Boolean
            If Not File.Exists(srtPath) Then Return result
            Dim document As New SrtDocument()
            document.Load(srtPath)
            For Each segment As SrtSegment In document.Segments
                Dim chapter As Integer = splitPoints.Count(Function(p) segment.StartTime.Ticks >= p)
                result(chapter) = True
            Next
            Return result
        End Function
    End Class

End Namespace
