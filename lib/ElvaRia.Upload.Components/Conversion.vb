Imports System.IO
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports System.Threading
Imports System.Xml.Linq
Imports FenviNor
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.Conversion

    ''' <summary>
    ''' Raised by the conversion engine when it fails.
    ''' </summary>
    <Serializable()>
    Public Class AlroTiaError
        Inherits ApplicationException

        Public Sub New(ByVal message As String, Optional ByVal innerException As Exception = Nothing)
            MyBase.New(message, innerException)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

    ''' <summary>
    ''' Conversion profiles: one XML file (Profiles.xml) that names a profile per kind of
    ''' conversion, restored from the default copy in DefaultProfileDirPath.
    ''' </summary>
    Public Class CvProfileManager
        Public Enum ProfileType As Integer
            ProfileSyncCnv = 0
            ProfileLocalCnv = 1
        End Enum


        Private Const PROFILE_FILE_NAME As String = "Profiles.xml"

        Public Shared Property DefaultProfileDirPath As String = AppDomain.CurrentDomain.BaseDirectory

        Public Shared ReadOnly Property ProfileConfigureFilePath As String
            Get
                Return Path.Combine(PersistedStore.StorageDirPath, PROFILE_FILE_NAME)
            End Get
        End Property

        Public Shared Sub RestoreDefaultProfile()
            Dim source = Path.Combine(DefaultProfileDirPath, PROFILE_FILE_NAME)
            If Not File.Exists(source) Then Return
            Directory.CreateDirectory(Path.GetDirectoryName(ProfileConfigureFilePath))
            File.Copy(source, ProfileConfigureFilePath, True)
        End Sub

        Public Shared Function GetGraphSettings() As ConversionGraphSettings
            Dim root = LoadProfiles()
            Return New ConversionGraphSettings With {.EnableCustomizedProfile = root IsNot Nothing AndAlso CStr(root.@EnableCustomizedProfile) = "true"}
        End Function

        ''' <summary>
        ''' The profile named for this kind of conversion; empty when none is configured.
        ''' </summary>
        Public Shared Function GetConversionProfile(ByVal sourceFilePath As String, ByVal type As ProfileType) As String
            Dim root = LoadProfiles()
            If root Is Nothing Then Return String.Empty
            Dim profile = root.Elements("Profile").FirstOrDefault(Function(e) CStr(e.@Type) = type.ToString())
            Return If(profile Is Nothing, String.Empty, profile.Value)
        End Function

        Private Shared Function LoadProfiles() As XElement
            If Not File.Exists(ProfileConfigureFilePath) Then Return Nothing
            Return XElement.Load(ProfileConfigureFilePath)
        End Function
    End Class

    Public Class ConversionGraphSettings
        Public Property EnableCustomizedProfile As Boolean
    End Class

    Public Class CvMediaConvertFactory
        ''' <summary>
        ''' Creates the converter that writes the file of this checksum for the given location
        ''' under the cache root.
        ''' </summary>
        Public Shared Function CreateConverter(ByVal sourceFilePath As String, ByVal cacheRootDirPath As String, ByVal checksum As String, ByVal location As DataLocations, ByVal retries As Integer, ByVal mediaType As ClkPackage.ObjectType) As CvMediaConvertAlternative
            Dim destination = If(location = DataLocations.LocalCache OrElse location = DataLocations.Cache,
                Data.FilePathFinder.GetCachedFilePath(cacheRootDirPath, checksum, location),
                Data.FilePathFinder.GetConvertedFilePath(cacheRootDirPath, checksum, location, mediaType))
            Return New CvMediaConvertAlternative(sourceFilePath, destination, location, retries)
        End Function
    End Class

    ''' <summary>
    ''' One conversion of a media file to the format of a location. The conversion itself is
    ''' the engine's (DirectShow-class codecs) work; SignalHandle is set on every progress step
    ''' and at the end.
    ''' </summary>
    Public Class CvMediaConvertAlternative
        Inherits Controller.ThreadController

        Private ReadOnly signal As New AutoResetEvent(False)

        Public Sub New(ByVal sourceFilePath As String, ByVal destinationFilePath As String, ByVal location As DataLocations, ByVal retries As Integer)
            Me.SourceFilePath = sourceFilePath
            Me.DestinationFilePath = destinationFilePath
            Me.Location = location
            Me.Retries = retries
            LogFilePath = Path.ChangeExtension(destinationFilePath, ".log")
        End Sub

        Public ReadOnly Property SourceFilePath As String
        Public ReadOnly Property DestinationFilePath As String
        Public ReadOnly Property Location As DataLocations
        Public ReadOnly Property Retries As Integer
        Public ReadOnly Property LogFilePath As String
        Public Property ProfileType As Integer
        Public Property Progress As Double
        Public Property Handled As Boolean
        Public Property RegisteredWaitHandle As RegisteredWaitHandle

        Public ReadOnly Property SignalHandle As WaitHandle
            Get
                Return signal
            End Get
        End Property

        Public Overloads Sub Start(ByVal wait As Boolean)
            MyBase.Start(Nothing)
        End Sub

        Public Sub WaitForFinish()
            Wait()
        End Sub

        ''' <summary>
        ''' Converts through the converter front-end (ElvaRia.Components.MediaEditor over the
        ''' CaptureAndConvert graphs): MP3 for an .mp3 destination, else H.264 MP4; the output is
        ''' moved to DestinationFilePath.
        ''' </summary>
        Protected Overrides Sub Run(ByVal parameter As Object)
            OnProcedureStarted(EventArgs.Empty)
            Try
                Dim context As New ConversionContext With {
                    .Strategy = If(String.Equals(Path.GetExtension(DestinationFilePath), ".mp3", StringComparison.OrdinalIgnoreCase), ConversionStrategy.Mp3, ConversionStrategy.Mp4Encode),
                    .ApplicationSource = CaptureAndConvert.ApplicationSource.Uploader,
                    .SourceFileNames = {SourceFilePath},
                    .TargetDirectory = Path.GetDirectoryName(DestinationFilePath)}
                Directory.CreateDirectory(context.TargetDirectory)
                Using converter = VideoConverterFactory.CreateConverter(context)
                    Dim services As New System.ComponentModel.Design.ServiceContainer()
                    services.AddService(GetType(IProgressMonitor), New ProgressMonitor(Me, converter))
                    converter.Run(services)
                    If converter.Aborted Then Throw New AlroTiaError("The conversion was stopped.")
                    Dim output = converter.OutputFileNames.FirstOrDefault()
                    If output Is Nothing OrElse Not File.Exists(output) Then Throw New AlroTiaError("The conversion wrote no file.")
                    If Not String.Equals(Path.GetFullPath(output), Path.GetFullPath(DestinationFilePath), StringComparison.OrdinalIgnoreCase) Then
                        File.Copy(output, DestinationFilePath, True)
                        File.Delete(output)
                    End If
                End Using
                Progress = 100
                signal.Set()
                OnProcedureFinished(EventArgs.Empty)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                signal.Set()
                OnProcedureAborted(New CvEventArgs(Nothing, ex))
            End Try
        End Sub

        ''' <summary>
        ''' Passes the converter's progress on (Progress, SignalHandle) and stops the converter
        ''' once Stop was asked for.
        ''' </summary>
        Private Class ProgressMonitor
            Implements IProgressMonitor

            Private ReadOnly owner As CvMediaConvertAlternative
            Private ReadOnly converter As IVideoConverter

            Public Sub New(ByVal owner As CvMediaConvertAlternative, ByVal converter As IVideoConverter)
                Me.owner = owner
                Me.converter = converter
            End Sub

            Public Property Minimum As Integer = 0 Implements IProgressMonitor.Minimum
            Public Property Maximum As Integer = 100 Implements IProgressMonitor.Maximum

            Public Property Value As Integer Implements IProgressMonitor.Value
                Get
                    Return CInt(owner.Progress)
                End Get
                Set(ByVal value As Integer)
                    owner.Progress = value
                    owner.signal.Set()
                    If owner.Stopping Then converter.Stop()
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

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso RegisteredWaitHandle IsNot Nothing Then RegisteredWaitHandle.Unregister(Nothing)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Resizes and re-encodes cover and thumbnail images for upload (JPEG).
    ''' </summary>
    Public Class CvImageConverter
        Public Sub New(ByVal provider As IServiceProvider)
        End Sub

        Public Function Convert(ByVal sourceFilePath As String, ByVal destinationFilePath As String, ByVal maxWidth As Integer, ByVal maxHeight As Integer) As String
            Using source = Image.FromFile(sourceFilePath)
                Dim scale = Math.Min(1.0, Math.Min(maxWidth / source.Width, maxHeight / source.Height))
                Using target As New Bitmap(Math.Max(1, CInt(source.Width * scale)), Math.Max(1, CInt(source.Height * scale)))
                    Using g = Graphics.FromImage(target)
                        g.DrawImage(source, 0, 0, target.Width, target.Height)
                    End Using
                    target.Save(destinationFilePath, Imaging.ImageFormat.Jpeg)
                End Using
            End Using
            Return destinationFilePath
        End Function
    End Class

    ''' <summary>
    ''' Picks the best quality a record can be offered in, from the frame height of its
    ''' chapters.
    ''' </summary>
    Public Class RecordResolutionResolver
        Protected ReadOnly services As IServiceProvider

        Public Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        Public Function GetHighestQualityLocation(ByVal package As ClkPackage) As DataLocations
            Dim height = GetMaxFrameHeight(package)
            If height >= 1080 Then Return DataLocations.Cv_1080p
            If height >= 720 Then Return DataLocations.Cv_720p
            If height >= 480 Then Return DataLocations.Cv_480p
            If height >= 360 Then Return DataLocations.Cv_360p
            Return DataLocations.Cv_240p
        End Function

        Protected Function GetMaxFrameHeight(ByVal package As ClkPackage) As Integer
            Dim manager = services.GetService(Of Controller.Files.VideoFileInfoManager)()
            Dim analyzer = services.GetService(Of Controller.Files.VideoFileInfoController)()
            Dim height = 0
            If package?.Chapters Is Nothing Then Return 0
            For Each chapter In package.Chapters
                If String.IsNullOrEmpty(chapter.Checksum) Then Continue For
                Dim info = manager?.GetVideoFileInfo(chapter.Checksum)
                If info Is Nothing AndAlso analyzer IsNot Nothing AndAlso Not String.IsNullOrEmpty(chapter.Path) AndAlso File.Exists(chapter.Path) Then
                    info = analyzer.AnalyzeVideoFile(chapter.Path, chapter.Checksum)
                End If
                If info IsNot Nothing Then height = Math.Max(height, info.Height)
            Next
            Return height
        End Function
    End Class

    ''' <summary>
    ''' Every quality a record is offered in: 240p up to its highest.
    ''' </summary>
    Public Class RecordResolutionAnalyzer
        Inherits RecordResolutionResolver

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Function GetRecordDataLocations(ByVal package As ClkPackage) As IEnumerable(Of DataLocations)
            Dim highest = GetHighestQualityLocation(package)
            Return {DataLocations.Cv_240p, DataLocations.Cv_360p, DataLocations.Cv_480p, DataLocations.Cv_720p, DataLocations.Cv_1080p}.Where(Function(l) l <= highest).ToList()
        End Function
    End Class

End Namespace
