Imports System.Data
Imports System.IO
Imports System.Threading
Imports FenviNor

Namespace ElvaRia.Data.Local

    ''' <summary>
    ''' Removes the chapter files (BinaryDirPath\Files\ID.ext) of synchronised video records, whose copy
    ''' is online, and marks each record RemovedLibraryBinaryChapters through the data source. The rules
    ''' read the data source's RawData; isEnabled answers the library setting RemoveBinaryData.
    ''' </summary>
    Public Class LibraryContentDeleter
        Implements ILibraryContentDeleter

        Private ReadOnly dataSource As DirectLibraryDataSource
        Private ReadOnly isEnabled As Func(Of Boolean)
        Private ReadOnly deletionLock As New Object
        Private pendingState As LibraryContentDeletionState
        Private stopping As Boolean

        Public Sub New(ByVal dataSource As DirectLibraryDataSource, ByVal isEnabled As Func(Of Boolean))
            Me.dataSource = dataSource
            Me.isEnabled = isEnabled
        End Sub

        Public Function IsBinaryDeletionEnabled() As Boolean Implements ILibraryContentDeleter.IsBinaryDeletionEnabled
            Return isEnabled()
        End Function

        ''' <summary>
        ''' The record is marked RemovedLibraryBinaryChapters, or the upload service has moved that
        ''' mark onto every chapter (FileStatus Removed) and cleared it.
        ''' </summary>
        Public Function IsBinaryDeleted(ByVal recordId As Integer) As Boolean Implements ILibraryContentDeleter.IsBinaryDeleted
            Dim record = FindRecord(recordId)
            If record Is Nothing Then Return False
            If Not record.IsNull("HomeStatus") AndAlso (record.HomeStatus And ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters) <> 0 Then Return True
            Dim chapters = GetChapters(recordId)
            Return chapters.Count > 0 AndAlso chapters.All(Function(c) Not c.IsNull("FileStatus") AndAlso (c.FileStatus And ClkPackage.AttachedFile.FileStatusCodes.Removed) <> 0)
        End Function

        ''' <summary>
        ''' While removal is enabled: a video record with chapters, synchronised (its copy is online),
        ''' whose files are not removed yet. Audio records are never removed.
        ''' </summary>
        Public Function IsBinaryReadyToDelete(ByVal recordId As Integer) As Boolean Implements ILibraryContentDeleter.IsBinaryReadyToDelete
            If Not IsBinaryDeletionEnabled() Then Return False
            Dim record = FindRecord(recordId)
            If record Is Nothing OrElse record.IsNull("HomeStatus") OrElse record.IsNull("ObjectTypeID") Then Return False
            If (record.HomeStatus And ClkPackage.HomeStatuses.Synchronized) = 0 OrElse record.ObjectTypeID <> ClkPackage.ObjectType.Video Then Return False
            Return GetChapters(recordId).Count > 0 AndAlso Not IsBinaryDeleted(recordId)
        End Function

        ''' <summary>Runs Delete on a pool thread.</summary>
        Public Sub BeginDeletion(ByVal state As LibraryContentDeletionState) Implements ILibraryContentDeleter.BeginDeletion
            ThreadPool.QueueUserWorkItem(Sub(o) Delete(state))
        End Sub

        Public Function GetState() As LibraryContentDeletionState Implements ILibraryContentDeleter.GetState
            Return pendingState
        End Function

        ''' <summary>
        ''' Without RecordIds, the whole library is read again and every ready record is taken. The
        ''' state stays pending until its last record is done; EndDeletion leaves the rest in it.
        ''' A record that fails is logged and skipped.
        ''' </summary>
        Public Sub Delete(ByVal state As LibraryContentDeletionState) Implements ILibraryContentDeleter.Delete
            SyncLock deletionLock
                stopping = False
                Try
                    If state.RecordIds Is Nothing Then
                        dataSource.LoadAllLibraryContent()
                        state.RecordIds = dataSource.RawData.CV_Videos.Where(Function(r) r.RowState <> DataRowState.Deleted).Select(Function(r) r.ID).Where(AddressOf IsBinaryReadyToDelete).ToArray()
                    End If
                    pendingState = state
                    Do While state.RecordIds.Length > 0 AndAlso Not stopping
                        Dim recordId As Integer = state.RecordIds(0)
                        Try
                            If IsBinaryReadyToDelete(recordId) Then
                                For Each chapter In GetChapters(recordId)
                                    File.Delete(Path.Combine(dataSource.BinaryDirPath, "Files", chapter.ID & If(chapter.IsNull("FileExtension"), String.Empty, chapter.FileExtension)))
                                Next
                                dataSource.UpdateRecordHomeStatus(recordId, ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters, True)
                            End If
                        Catch ex As Exception
                            Log.LoggerManager(Of Log.GeneralLogger).RecordMessage(ex, String.Format("Failed to remove the binary data of record {0}.", recordId), "{5B0E7C2D-9A41-4F3E-8D6B-2C7A1E90F4D3}")
                        End Try
                        state.RecordIds = state.RecordIds.Skip(1).ToArray()
                    Loop
                    If Not stopping Then pendingState = Nothing
                Catch ex As Exception
                    Log.LoggerManager(Of Log.GeneralLogger).RecordMessage(ex, "Failed to remove the binary data of the library.", "{8C3F1A6E-4D27-4B95-A0E8-7F2D5B19C6A4}")
                End Try
            End SyncLock
        End Sub

        ''' <summary>A running Delete stops after its current record.</summary>
        Public Sub EndDeletion() Implements ILibraryContentDeleter.EndDeletion
            stopping = True
        End Sub

        Private Function FindRecord(ByVal recordId As Integer) As ElvaRiaVideo.CV_VideosRow
            Return dataSource.RawData.CV_Videos.FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.ID = recordId)
        End Function

        Private Function GetChapters(ByVal recordId As Integer) As List(Of ElvaRiaVideo.CV_VideoChaptersRow)
            Return dataSource.RawData.CV_VideoChapters.Where(Function(c) c.RowState <> DataRowState.Deleted AndAlso c.VideoID = recordId).ToList()
        End Function

    End Class

End Namespace
