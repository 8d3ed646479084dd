Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports DigitalVideoRecorder
Imports ElvaRia.Data.Local
Imports FenviNor
Imports FenviNor.Log

''' <summary>
''' Importing a dropped directory: every visible file below it is imported into the category it
''' was dropped on, sub directories becoming categories of the same name, one file after the
''' other, with the multiple-import progress window and the import log.
''' </summary>
Partial Public Class LibraryMain

    ''' <summary>e.Argument is {directory As DirectoryInfo, category node As TreeNode, progress window}.</summary>
    Private Sub BackgroundWorkerForDirectoriesImport_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim args As Object() = CType(e.Argument, Object())
        Dim directoryInfo As DirectoryInfo = CType(args(0), DirectoryInfo)
        Dim categoryNode As TreeNode = CType(args(1), TreeNode)
        Dim progressForm As frmDVRMultipleVideoTranscodingProgressAndLog = CType(args(2), frmDVRMultipleVideoTranscodingProgressAndLog)
        ImportDirectory(directoryInfo, categoryNode, progressForm)
        e.Result = progressForm
    End Sub

    Private Sub ImportDirectory(ByVal directoryInfo As DirectoryInfo, ByVal categoryNode As TreeNode, ByVal progressForm As frmDVRMultipleVideoTranscodingProgressAndLog)
        For Each fileInfo In directoryInfo.EnumerateFiles().Where(Function(f) Not f.Attributes.HasFlag(FileAttributes.Hidden)).OrderBy(Function(f) f.Name)
            If progressForm.HasCancelledAllImports Then Return
            ImportFileIntoCategory(fileInfo, CInt(categoryNode.Tag), progressForm)
            UiInvokeExtension.Dispatch(Sub() progressForm.IncrementProgress())
        Next
        For Each subDirectory In directoryInfo.EnumerateDirectories().Where(Function(d) Not d.Attributes.HasFlag(FileAttributes.Hidden)).OrderBy(Function(d) d.Name)
            If progressForm.HasCancelledAllImports Then Return
            Dim subCategoryNode As TreeNode = Nothing
            UiInvokeExtension.Dispatch(Sub() subCategoryNode = If(CategoryExists(subDirectory.Name, categoryNode), CreateNewCategory(categoryNode, subDirectory.Name)))
            If subCategoryNode Is Nothing Then
                WriteImportLog(progressForm, String.Format("Skipped the folder '{0}': its category could not be created.", subDirectory.FullName))
                Continue For
            End If
            ImportDirectory(subDirectory, subCategoryNode, progressForm)
        Next
    End Sub

    ''' <summary>
    ''' Imports one file as a new record of the category, as a dropped file is imported (the DVR
    ''' transcoder prepares it and HandleVideoTranscodeComplete adds it), and waits until that has
    ''' finished or failed.
    ''' </summary>
    Private Sub ImportFileIntoCategory(ByVal fileInfo As FileInfo, ByVal categoryId As Integer, ByVal progressForm As frmDVRMultipleVideoTranscodingProgressAndLog)
        Dim extension As String = fileInfo.Extension.ToLowerInvariant()
        If Not PlaybackInfo.IsValidCVVideo(extension) OrElse extension = ".clk" Then
            WriteImportLog(progressForm, String.Format("Skipped '{0}': not a format the importer accepts.", fileInfo.FullName))
            Return
        End If

        Dim objectType As ClkPackage.ObjectType = If(extension = ".mp3" OrElse extension = ".m4a", ClkPackage.ObjectType.Audio, ClkPackage.ObjectType.Video)
        Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        Dim folderItem As New ClkPackage With {
            .ID = -1,
            .CategoryID = categoryId,
            .Package_Type = objectType,
            .Attributes = 1,
            .IsExportable = True,
            .PermissionValue = datasource.GetCategoryPermission(categoryId),
            .HomeStatus = datasource.GetCategoryHomeStatus(categoryId),
            .Title = Path.GetFileNameWithoutExtension(fileInfo.Name)}

        Dim finished As New ManualResetEvent(False)
        Dim failure As String = Nothing
        Dim transcoder As New DVRVideoTranscoder(folderItem, DataPath, fileInfo.FullName, Nothing)
        AddHandler transcoder.TranscodingCompleted, Sub(source As ClkPackage, transcoded As ClkPackage, form As frmDVRVideoTranscodingProgress)
                                                        Try
                                                            HandleVideoTranscodeComplete(source, transcoded, form)
                                                        Finally
                                                            finished.Set()
                                                        End Try
                                                    End Sub
        AddHandler transcoder.TranscodingError, Sub(message As String)
                                                    failure = message
                                                    finished.Set()
                                                End Sub

        WriteImportLog(progressForm, String.Format("Importing '{0}'...", fileInfo.FullName))
        Dim skipTranscoding As Boolean = objectType = ClkPackage.ObjectType.Audio OrElse ElvaRia.Upload.Components.VideoUtility.IsH264MP4Video(fileInfo.FullName)
        Dim result As Integer = -1
        UiInvokeExtension.Dispatch(Sub() result = transcoder.BeginEditVideo(folderItem.Title, 1, True, True, skipTranscoding, objectType))
        If result <> 0 Then
            WriteImportLog(progressForm, String.Format("Failed to import '{0}' (code {1}).", fileInfo.FullName, result))
            Return
        End If
        transcoder.BeginOptimizeVideo(False, objectType)
        finished.WaitOne()
        WriteImportLog(progressForm, If(failure Is Nothing, String.Format("Imported '{0}'.", fileInfo.FullName), String.Format("Failed to import '{0}': {1}", fileInfo.FullName, failure)))
    End Sub

    Private Sub WriteImportLog(ByVal progressForm As frmDVRMultipleVideoTranscodingProgressAndLog, ByVal message As String)
        Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, message, "{8394A5B6-C7D8-4E9F-A0B1-C2D3E4F5A6B7}")
        UiInvokeExtension.Dispatch(Sub() progressForm.WriteToLog(message))
    End Sub

    Private Sub BackgroundWorkerForDirectoriesImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Dim progressForm = If(e.Error Is Nothing, TryCast(e.Result, frmDVRMultipleVideoTranscodingProgressAndLog), Nothing)
        Dim message As String = If(e.Error Is Nothing, "=============== IMPORTING FINISHED ===============", String.Format("Importing stopped: {0}", e.Error.Message))
        Log.LoggerManager(Of ImportLogger).RecordMessage(e.Error, message, "{94A5B6C7-D8E9-4FA0-B1C2-D3E4F5A6B7C8}")
        If progressForm IsNot Nothing Then UiInvokeExtension.Dispatch(Sub() progressForm.WriteToLog(message))
        CountSyncAudioVideosAndUpdateStatusLabel(True)
        DirectCast(sender, BackgroundWorker).Dispose()
    End Sub

End Class
