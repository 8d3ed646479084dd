' Holds the main form's helper code and a few small shared types. MergeSubtitles joins per-chapter
' SRT files into one file, shifting each chapter's segment numbers and times by the chapters
' before it. The menu handlers store an MP4 profile or MP3 bitrate through RegistryEditor before
' StartImport is called with combined transcode-mode flags. InitCV247HostList fills CV247HostList
' with empty slots, IsMultiple247Connected counts the filled ones, and DisplayVersion reads the
' first slot. InitializeServices builds the service container that ReleaseResources later
' disposes. Envt carries process-wide settings, such as Standalone, which DisplayVersion and
' GetApplicationSource check.
#Region "Imports"

Imports CalbeVex
Imports CV247Powerpoint
Imports System.Collections
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Linq
Imports System.ServiceProcess
Imports ElvaRia.Base
Imports XPTable.Events
Imports XPTable.Models
Imports XPTable.Sorting
Imports XPTable.Renderers
Imports CaptureAndConvert.Encoder
Imports System.Text.Encoding
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.Utilities.Converter
Imports XPTable.Editors
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports ElvaRia.Components.Upload
Imports ElvaRia.Base.Files
Imports ElvaRia.Components.PackageBuilder
Imports ElvaRia.Components.Configuration
Imports ProgressCallback = ElvaRia.Components.MediaEditor.VideoConversion.ProgressCallback
Imports CaptureAndConvert
Imports ElvaRia.Components.MediaEditor.Utils
Imports CaptureAndConvert.Coordinator
Imports System.ComponentModel.Design
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Components.MediaEditor.Srt
Imports CaptureAndConvert.Indexing
Imports CaptureAndConvert.Processor
Imports ElvaRia.PlayerComponent.Controllers
Imports CaptureAndConvert.Subtitle
Imports SubtitleEditingDialog.Controls

#End Region

Partial Public Class MainForm
    Inherits Form
    Implements System.IServiceProvider

    ''' <summary>
    ''' Bundles a title id, a 24/7 host and a tag list into one object, so all three can travel as a
    ''' single argument.
    ''' </summary>
    Private Class SubtitleSearchArgument

        Public titleid As String
        Public m247host As CV247Host
        Public eqTagList As List(Of EQTag)

        Public Sub New(ByVal mTitleid As String, ByVal m247device As CV247Host, ByVal mEqTagList As List(Of EQTag))
            titleid = mTitleid
            m247host = m247device
            eqTagList = mEqTagList
        End Sub
    End Class

    Private Class DisabledXpTableProgressBarCellRenderer
        Inherits ProgressBarCellRenderer

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The base OnPaint is never called, so cells using this renderer paint no progress bar at
        ''' all.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintCellEventArgs)
            'disable progressbar cell
        End Sub
    End Class
#Region "Class Variables"
    ''' <summary>
    ''' Stores All Info
    ''' </summary>
    ''' <remarks></remarks> 

    Protected Delegate Sub DelegateUpdateFormControlText(ByVal frmCtrl As Control, ByVal msg As String)
#End Region

#Region "MergeSubtitles"
    ''' <summary>
    ''' Returns True only when a non-empty queue was merged and saved; a Nothing or empty queue
    ''' returns False and writes no output file.
    ''' </summary>
    Private Function MergeSubtitles(sourceSrtInfo As Queue(Of ChapterSrtInfo), outputSrtFile As String) As Boolean

        Dim result = False

        Dim mergedSrtDoc As SrtDocument = Nothing

        ' Running offset added to each incoming segment index so numbering continues across
        ' chapters.
        Dim numberOfSegments = 0

        ' Running time offset in whole seconds, built from the ChapterDuration of every chapter
        ' already walked.
        Dim numberOfPreviousSeconds As Integer = 0

        Try

            If sourceSrtInfo IsNot Nothing AndAlso sourceSrtInfo.Count > 0 Then

                mergedSrtDoc = New SrtDocument

                For Each subtitle As ChapterSrtInfo In sourceSrtInfo

                    ' A chapter is skipped when its SRT is flagged unavailable, its path is empty
                    ' or the file is missing.
                    If subtitle.SrtAvailable AndAlso (Not String.IsNullOrEmpty(subtitle.SrtFilePath)) AndAlso File.Exists(subtitle.SrtFilePath) Then
                        Dim segmentsInCurrentDocument As Integer = 0
                        Dim singleSrtDocument As New SrtDocument()
                        singleSrtDocument.Load(subtitle.SrtFilePath)
                        For Each segment As SrtSegment In singleSrtDocument.Segments
                            ' Example: if numberOfSegments is 3, a segment with index 1 becomes
                            ' index 4.
                            Dim newSegmentIndex = (numberOfSegments + segment.Index)
                            ' Example: after a first chapter of 60 seconds, a segment starting at
                            ' 00:00:05 is written at 00:01:05.
                            Dim newSegmentStartTime As TimeSpan = segment.StartTime.Add(TimeSpan.FromSeconds(numberOfPreviousSeconds))
                            Dim newSegmentEndTime As TimeSpan = segment.EndTime.Add(TimeSpan.FromSeconds(numberOfPreviousSeconds))
                            segmentsInCurrentDocument = mergedSrtDoc.AddNewSegment(New SrtSegment(newSegmentIndex, newSegmentStartTime, newSegmentEndTime, segment.Subtitles))
                        Next
                        ' The offset grows by the value AddNewSegment returned for this document's
                        ' last segment; a document with no segments adds 0.
                        numberOfSegments += segmentsInCurrentDocument
                    End If

                    ' Added even for skipped chapters, so later chapters keep their place on the
                    ' merged timeline.
                    numberOfPreviousSeconds += subtitle.ChapterDuration
                Next
                mergedSrtDoc.Save(outputSrtFile)

                result = True
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            If sourceSrtInfo IsNot Nothing Then
                ' Runs whether the merge succeeded or threw, handing every source SRT path,
                ' including those of skipped chapters, to CleanupFiles.
                CleanupFiles((From subtitle In sourceSrtInfo Select subtitle.SrtFilePath).ToList())
            End If
        End Try

        Return result
    End Function
#End Region

#Region "Transcode For a Show Context Menu"


    Private Function GetTranscodeQueueForAShowTableFocusedRow() As XPTable.Models.Row
        ' The focused cell's Row value is used as the index into the table model's rows.
        Return transcodeQueueForAShowTable.TableModel.Rows.Item(transcodeQueueForAShowTable.FocusedCell.Row)
    End Function

    Private Sub TranscodeForAShowContextMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TranscodeForAShowContextMenu.Opening
        Dim focusedRow As XPTable.Models.Row = GetTranscodeQueueForAShowTableFocusedRow()
        If Not IsNothing(focusedRow) Then
            Dim focusedRowTag As TCQTag = focusedRow.Tag
            ' The menu is cancelled for a row whose tag reports a running video edit, so its
            ' actions cannot be applied while that item is running.
            Dim isRunning As Boolean = IsRunningStatus(focusedRowTag.VideoEditStatus)
            If isRunning Then
                e.Cancel = True
            End If
        End If
    End Sub
#End Region

#Region "Import Folder Menu Click"
    Private Sub miExportMPEG4_Standalone_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles miExportMPEG4_Standalone.Click
        ' Uses the MPEG4 and SaveFiles flags without first writing an MP4 profile to the registry.
        StartImport(TCQTransCodeMode.MPEG4 Or TCQTransCodeMode.SaveFiles)
    End Sub

    Private Sub miExportMPEG4_240_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportMPEG4_240.Click
        ' The profile is written before StartImport is called.
        RegistryEditor.Instance.WriteMP4ProfileExport(MP4Profiles.CVLow_240p_BL)
        StartImport(TCQTransCodeMode.MPEG4 Or TCQTransCodeMode.SaveFiles)
    End Sub

    Private Sub miExportMPEG4_720_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportMPEG4_720.Click
        RegistryEditor.Instance.WriteMP4ProfileExport(MP4Profiles.CVHigh_720p_MP)
        StartImport(TCQTransCodeMode.MPEG4 Or TCQTransCodeMode.SaveFiles)
    End Sub

    Private Sub miExportMP3_32k_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportMP3_32k.Click
        ' The bitrate is written before StartImport is called.
        RegistryEditor.Instance.WriteMP3OutputBitrate(AudioBitrates._32kbps)
        StartImport(TCQTransCodeMode.SaveFiles Or TCQTransCodeMode.MP3)
    End Sub

    Private Sub miExportMP3_128k_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportMP3_128k.Click
        RegistryEditor.Instance.WriteMP3OutputBitrate(AudioBitrates._128kbps)
        StartImport(TCQTransCodeMode.SaveFiles Or TCQTransCodeMode.MP3)
    End Sub
#End Region


    Protected Sub DisplayVersion()
        If Envt.Standalone Then

            ' Requires CV247HostList(0) to hold a host, because its UNC directory is where the
            ' config executable is looked up.
            Dim cv247Dir As String = CV247HostList(0).UNCCV247Directory.FullName

            ' TalmeNexConfig.exe is tried first, with CV247Config.exe as the fallback.
            Dim cv247ConfigFile As New FileInfo(Path.Combine(cv247Dir, "TalmeNexConfig.exe"))
            If Not cv247ConfigFile.Exists Then
                cv247ConfigFile = New FileInfo(Path.Combine(cv247Dir, "CV247Config.exe"))
            End If
            ' Loads the chosen executable as an assembly only to read its informational version
            ' attribute.
            Dim attr As Object() = Assembly.LoadFile(cv247ConfigFile.FullName).GetCustomAttributes(GetType(AssemblyInformationalVersionAttribute), False)
            Dim version24_7 As String = ""
            ' The version text stays empty when the attribute is absent.
            If Not IsNothing(attr) AndAlso attr.Length > 0 Then
                version24_7 = CType(attr(0), AssemblyInformationalVersionAttribute).InformationalVersion
            End If

            attr = Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyInformationalVersionAttribute), False)
            Dim version24_7_manager As String = ""
            If Not IsNothing(attr) AndAlso attr.Length > 0 Then
                version24_7_manager = CType(attr(0), AssemblyInformationalVersionAttribute).InformationalVersion
            End If

            ' The label is only updated when _assemblyVersion has non-empty text.
            If _assemblyVersion.ToString.Length > 0 Then
                OnUpdateFormControlText(Me.labelVersion, "24-7 Version: " & version24_7 & "        24-7 Manager Version: " & version24_7_manager)
            End If
        End If
    End Sub


    Protected Sub OnUpdateFormControlText(ByVal frmCtrl As Control, ByVal msg As String)
        ' When called from another thread, the form invokes this same method on the UI thread,
        ' where the Else branch then sets the text.
        If frmCtrl.InvokeRequired Then
            Me.Invoke(New DelegateUpdateFormControlText(AddressOf OnUpdateFormControlText), New Object() {frmCtrl, msg})
        Else
            ' A Nothing control or message leaves the control unchanged.
            If Not IsNothing(frmCtrl) AndAlso Not IsNothing(msg) Then
                frmCtrl.Text = msg
                frmCtrl.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns H264Encoding only for an MP4 Part 14 input when MP4 output is enabled in the
    ''' registry; every other case returns Ffmpeg.
    ''' </summary>
    Public Function GetConversionStrategy(ByVal inputFileContainer As VideoContainerType) As TCQTransCodeMode
        Dim result = ConversionStrategy.Ffmpeg
        If inputFileContainer = VideoContainerType.MP4Part14 AndAlso RegistryEditor.Instance.IsOutputMP4Enabled Then
            result = ConversionStrategy.H264Encoding
        End If
        Return result
    End Function

    Private Function IsMultiple247Connected() As Boolean
        Dim connectedCount As Integer = 0
        ' Empty slots are Nothing, so only filled slots are counted; two or more filled slots
        ' return True.
        For Each host As Object In CV247HostList
            If host IsNot Nothing Then
                connectedCount += 1
            End If
        Next
        Return connectedCount > 1
    End Function

    Protected Sub UpdateDVRLoadScreenMsg(ByVal msg As String, Optional ByVal onScreen As Integer = 2000, Optional ByVal msg2nd As String = "Please wait...")
        ' A non-empty second message is appended after a blank line. onScreen, 2000 by default, is
        ' passed to ShowSplash unchanged.
        CV247SpashForm.Instance.ShowSplash(msg & If(Not msg2nd.Equals(""), vbCrLf & vbCrLf & msg2nd, ""), onScreen)
    End Sub

    Private Sub InitCV247HostList()
        ' Four Nothing slots are added so hosts can later be placed by index and empty slots told
        ' apart.
        For i As Integer = 0 To 3
            CV247HostList.Add(Nothing)
        Next
    End Sub

    Private Function IsTooManyShowFindersOpened() As Boolean
        ' True once the count of open player or finder forms reaches the limit read from CalbeVex.
        Return GetNumberOfShowFindersOpened() >= CalbeVex.Instance.ReadNumberOfShowFinders()
    End Function

    Private Function GetNumberOfShowFindersOpened() As Integer
        Dim result As Int16 = 0

        ' Both SmoothStreamingPlayer and ShowFinder windows count toward the total.
        For Each frm As Form In Application.OpenForms
            If TypeOf frm Is SmoothStreamingPlayer OrElse TypeOf frm Is ShowFinder Then
                result += 1
            End If
        Next

        Return result
    End Function

#Region "service methods"

    Public Sub InitializeServices(ByVal parentProvider As IServiceProvider)
        ' The container falls back to parentProvider for services it does not hold itself.
        Dim container As New ServiceContainer(parentProvider)
        Dim volumeController As IVolumeController = New ApplicationVolumeController(container)
        ' The volume controller is registered under its interface, while the level monitor below
        ' is registered under its concrete type; both are built with the container.
        container.AddService(GetType(IVolumeController), volumeController)
        Dim volumeLevelMonitor As New ApplicationVolumeLevelMonitor(container)
        container.AddService(GetType(ApplicationVolumeLevelMonitor), volumeLevelMonitor)
        services = container
    End Sub

    Private Sub ReleaseResources()
        Try
            If Not (services Is Nothing) Then
                services.Dispose()
            End If
        Catch
        Finally
            services = Nothing
        End Try
    End Sub

#End Region

#Region "Foot Pedal control code"

    Private Function IsFootPedalDetected() As Boolean
        Dim result As Boolean

        Try

            ' The call passes True to the foot pedal check.
            result = FootPedalControl.Instance.IsFootPedalDetected(True)
        Catch ex As Exception
            LogException(ex)
            result = False
        End Try

        Return result
    End Function


    Private Sub DeRegisterFootPedal()
        ' The pedal is closed only when no ShowFinder or SmoothStreamingPlayer forms remain open.
        If GetNumberOfShowFindersOpened() = 0 Then
            FootPedalControl.Instance.CloseFootPedal()
        End If
    End Sub

#End Region

#Region "IServiceProvider other support member functions"

    Public Function GetApplicationSource() As ApplicationSource
        ' Standalone chooses between the two sources; both returned values are unlicensed ones.
        If Not Envt.Standalone Then
            Return ApplicationSource.IntegratedUnlicensed
        Else
            Return ApplicationSource.StandaloneUnlicensed
        End If
    End Function

#End Region

    Public Sub ChangeButtonBackColorToOrangeLight(ByVal ctrl As Control)
        ''change button to light orange
        CalbeVex.Instance.UpdateComponentBackColor(ctrl, Color.FromArgb(248, 152, 29))
    End Sub

    Public Sub ChangeButtonBackColorToOrangeDark(ByVal ctrl As Control)
        ''change button to orange
        CalbeVex.Instance.UpdateComponentBackColor(ctrl, Color.FromArgb(234, 135, 7))
    End Sub


End Class

''' <summary>
''' Exception type that carries only a message.
''' </summary>
Public Class CV247IncorrectCultureException
    Inherits System.Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class

Friend Class ManagerLog

    ''' <summary>
    ''' Writes a timestamp and process-id line, then the message, trace code and exception text,
    ''' each added only when not Nothing, and ends with a blank line.
    ''' </summary>
    Friend Shared Sub RecordMessage(ByVal lpEx As Exception, ByVal lpMsg As String, ByVal lpTraceCode As String)
        Dim m As String = ""

        Try

            Logger.logWriter.WriteLine(DateTime.Now.ToString & " (" & Process.GetCurrentProcess.Id & ")")

            If (Not lpMsg Is Nothing) Then m = lpMsg + vbCrLf
            If (Not lpTraceCode Is Nothing) Then m += "Trace Code: " + lpTraceCode + vbCrLf
            If (Not lpEx Is Nothing) Then m += lpEx.ToString() + vbCrLf
            m += vbCrLf

            Logger.logWriter.WriteLine(m)

        Catch ex As Exception
            Logger.logWriter.WriteLine("Error occurs while recording message.")
        End Try
    End Sub
End Class

Public Class Messages
    ''' <summary>
    ''' Prefix for messages about an invalid attribute in the capture XML file.
    ''' </summary>
    Public Const InvalidAttribute As String = "Invalid attribute found in 24_7_capture.xml: "
End Class

''' <summary>
''' Shared fields form process-wide settings, read and written without locking.
''' </summary>
Public Class Envt
    Public Shared RunWithCLS As Boolean = False
    Public Shared DefaultTransCodeMode As TCQTransCodeMode = TCQTransCodeMode.Default
    Public Shared Standalone As Boolean = False

    Public Shared DataPath As String
    Public Shared DatabasePath As String
    Public Shared VideoFilePath As String
    Public Shared SubtitlePath As String
    Public Shared CVLCatID As String

End Class

''' <summary>
''' Pairs the text shown for an entry with the DABEPG object that holds its times.
''' </summary>
Public Class DABEPGMap
    Private _EPGDisplay As String = String.Empty
    Private _EPGObj As DABEPG

    Public Property EPGDisplay() As String
        Get
            Return _EPGDisplay
        End Get
        Set(ByVal Value As String)
            _EPGDisplay = Value
        End Set
    End Property

    Public Property EPGObj() As DABEPG
        Get
            Return _EPGObj
        End Get
        Set(ByVal Value As DABEPG)
            _EPGObj = Value
        End Set
    End Property

    Public Sub New(ByVal display As String, ByVal value As DABEPG)
        EPGDisplay = display
        EPGObj = value
    End Sub

End Class

''' <summary>
''' Holds an EPG entry's start and stop times; nothing checks that the stop time follows the start
''' time.
''' </summary>
Public Class DABEPG

    Private _EPGStartTime As DateTime
    Private _EPGStopTime As DateTime

    Public Property EPGStartTime() As DateTime
        Get
            Return _EPGStartTime
        End Get
        Set(ByVal Value As DateTime)
            _EPGStartTime = Value
        End Set
    End Property

    Public Property EPGStopTime() As DateTime
        Get
            Return _EPGStopTime
        End Get
        Set(ByVal value As DateTime)
            _EPGStopTime = value
        End Set
    End Property


End Class
