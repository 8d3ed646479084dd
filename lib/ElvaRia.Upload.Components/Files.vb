Imports System.IO
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.Controller.Files

    ''' <summary>
    ''' Uploads resource files and tells whether subtitle sync is on.
    ''' </summary>
    Public Class FileSyncController
        Private ReadOnly services As IServiceProvider

        Public Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        ''' <summary>
        ''' Registry value SubtitleSyncEnabled under the Home key; on unless set to 0.
        ''' </summary>
        Public Shared ReadOnly Property SubtitleSyncEnabled As Boolean
            Get
                Return CvHomeUser.ReadValue(FenviNor.CvRegConstants.HOME_KEY_NAME, "SubtitleSyncEnabled", "1") <> "0"
            End Get
        End Property

        ''' <summary>
        ''' Uploads the file to Azure and records it as synced.
        ''' </summary>
        Public Function SyncResourceFile(ByVal resourceChecksum As Guid, ByVal filePath As String) As Boolean
            Dim checksum = resourceChecksum.ToString("N").ToUpperInvariant()
            Dim ok As Boolean = False
            Using uploader As New Net.AzureNonVideoDataUploader(services)
                AddHandler uploader.ProcedureFinished, Sub() ok = True
                uploader.Run(checksum.ToUpperInvariant() & System.IO.Path.GetExtension(filePath), filePath, DataLocations.Original.ToString().ToLowerInvariant())
            End Using
            If ok Then services.GetService(Of FileSyncManager)()?.SaveDataSyncInfoToXml(checksum, DataLocations.Original)
            Return ok
        End Function
    End Class

    ''' <summary>
    ''' Frame size of a video file.
    ''' </summary>
    Public Class VideoFileInfo
        Public Property Checksum As String
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    ''' <summary>
    ''' Video file infos kept by checksum in VideoFileInfo.xml.
    ''' </summary>
    Public Class VideoFileInfoManager
        Private Shared ReadOnly store As New PersistedStore("VideoFileInfo.xml")

        Public Sub New(ByVal provider As IServiceProvider)
        End Sub

        Public Function GetVideoFileInfo(ByVal checksum As String) As VideoFileInfo
            Dim value = store.GetValue(checksum.ToUpperInvariant())
            If value Is Nothing Then Return Nothing
            Dim parts = value.Split("x"c)
            Return New VideoFileInfo With {.Checksum = checksum, .Width = CInt(parts(0)), .Height = CInt(parts(1))}
        End Function

        Friend Sub SaveVideoFileInfo(ByVal info As VideoFileInfo)
            store.SetValue(info.Checksum.ToUpperInvariant(), String.Format("{0}x{1}", info.Width, info.Height))
        End Sub
    End Class

    ''' <summary>
    ''' Measures a video file and stores the result with the manager.
    ''' </summary>
    Public Class VideoFileInfoController
        Private ReadOnly services As IServiceProvider

        Public Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        Public Function AnalyzeVideoFile(ByVal filePath As String, ByVal checksum As String) As VideoFileInfo
            Dim size = VideoUtility.GetVideoFrameSize(filePath)
            Dim info As New VideoFileInfo With {.Checksum = checksum, .Width = size.Width, .Height = size.Height}
            Dim manager = services.GetService(Of VideoFileInfoManager)()
            If manager IsNot Nothing AndAlso info.Height > 0 Then manager.SaveVideoFileInfo(info)
            Return info
        End Function
    End Class

End Namespace
