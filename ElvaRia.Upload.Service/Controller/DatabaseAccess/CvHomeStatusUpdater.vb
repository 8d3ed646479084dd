Imports System.IO
Imports ElvaRia.Data.Local.DatasourceInstances
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller

Namespace Controller.DatabaseAccess

    ''' <summary>
    ''' Class to update the home status for current home user
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class CvHomeStatusUpdater

        Inherits CvDatabaseController

        ''' <summary>
        ''' Initialize an instance of class CvHomeStatusUpdater
        ''' </summary>
        ''' <param name="parentProvider">The instance of the data provider</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(False, parentProvider)
        End Sub

        ''' <summary>
        ''' Release the resources
        ''' </summary>
        ''' <param name="blDisposing">Indicate the calling is come from internal code.</param>
        ''' <remarks></remarks>
        Protected Overrides Sub Dispose(ByVal blDisposing As Boolean)

            ' This class has nothing of its own to release, and the base Dispose always runs.
            If (Not blDisposed) Then
                'do nothing
            End If

            MyBase.Dispose(blDisposing)
        End Sub

        ''' <summary>
        ''' Update the category and video's home status when new records are detected
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateNewLocalVideoSyncStatus() As Boolean
            Dim strSQL As String = Nothing
            Dim intRecordsUpdated As Integer = 0   'the number of records that are updated 

            ' Each step has its own Try, so a failure in one is logged and the other still runs.
            ' Those failures do not make this function return False.
            Try

                'update categories
                Try
                    ' Categories are flagged first because the next step copies each category's
                    ' HomeStatus onto its new videos. A video in a category that is still NULL
                    ' would only receive NULL again.
                    strSQL = String.Format("UPDATE CV_Categories SET HomeStatus={0} WHERE HomeStatus IS NULL;", CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable))
                    intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                    If intRecordsUpdated > 0 Then

                        'the new categories are flagged for upload
                        ServiceLog.RecordMessage(Nothing, String.Format("New categories have been flagged for upload. Total {0} changed.", intRecordsUpdated), "{2E2DEC88-2EEB-4def-9D11-C4F3C5752A8A}")
                    End If

                Catch ex1 As Threading.ThreadAbortException
                    ' ThreadAbortException is caught first and rethrown, so the general handler
                    ' below never logs a thread abort as an error.
                    Throw

                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, , "{35155624-9ED1-4A76-B35A-E3F75F92AFB6}")
                End Try

                'update videos
                Try
                    ' Only videos that are still NULL and have a matching category are changed, so
                    ' a status already set on a video is never overwritten.
                    strSQL = "UPDATE CV_Categories a, CV_Videos b SET b.HomeStatus=a.HomeStatus WHERE a.ID=b.CategoryID AND b.HomeStatus IS NULL "
                    intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                    If intRecordsUpdated > 0 Then

                        'the new videos are flagged for upload
                        ServiceLog.RecordMessage(Nothing, String.Format("New videos have been flagged for upload. Total {0} changed.", intRecordsUpdated), "{B40026F9-BFD6-4B4B-A743-E767CBACD047}")
                    End If

                Catch ex2 As Threading.ThreadAbortException
                    Throw

                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, , "{1E7377A0-20E2-42F0-827E-9223CB2ADDFE}")
                End Try

                Return True

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to set new record in database to its default value.", "{0BC3332C-E3A8-4bc1-95BF-9C8CB56B8BA0}")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Update the sync records' home status.
        ''' 1. unset the 'Compressed' flag if the compressed file is removed.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateSyncRecordsHomeStatus() As Boolean

            Try

                ' Marking runs before the unset steps, so a video that loses Uploaded in this pass
                ' is marked only on a later pass. Each step logs and swallows its own errors, so
                ' False comes only from failures outside them, such as reading the home user
                ' setting.
                If (New CvHomeUser()).IsBinaryDataRemovalEnabled Then

                    'all new videos are pending for upload while the binary data removal is enabled
                    Me.MarkVideosPendingForUpload()
                End If

                'unset [Compressed]
                Me.UnsetCompressedStatus()

                'unset [Uploaded]
                Me.UnsetUploadedStatus()

                'simplify the link's struture of the CV_Videos table
                Me.UpdateHomeLinkFromVersion1ToVersion2()

                'unset [ResourceUploaded]
                Me.UnsetResourceUploadedStatus()

                Return True
            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while updating the sync records' HomeStatus.", "{8F23B5C2-BF53-4216-9EAE-97C07A63C9CA}")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Reset all records that are marked with DVR error flag.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetRecordsWithDvrErrorFlag()

            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = Nothing

            Try
                ' HomeStatus holds bit flags, and (HomeStatus \ flag) MOD 2 = 1 tests one
                ' single-bit flag. With flag 4, HomeStatus 6 gives 6 \ 4 = 1, odd, so it is set;
                ' HomeStatus 3 gives 0, so it is not. Setting NULL drops every flag of the video,
                ' not only the DVR error. The next UpdateNewLocalVideoSyncStatus then treats the
                ' video as new and copies its category's HomeStatus.
                strSQL = String.Format("UPDATE CV_Videos SET HomeStatus = NULL WHERE ((HomeStatus \ {0}) MOD 2) = 1", CInt(FenviNor.CvDbConstants.HomeStatus.DvrError))
                intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                If intRecordsUpdated > 0 Then

                    ServiceLog.RecordMessage(Nothing, String.Format("DVR error flags are reset. Number: {0}", intRecordsUpdated), "{4393AF02-0CB7-488d-9309-AD88108D161F}")
                End If

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{AAB9692F-4433-4480-893B-15201E58B760}")
            End Try

        End Sub

        ''' <summary>
        ''' Set the DVR Error flag to the records which have any chapter listed
        ''' in the list specified in the parameter.
        ''' </summary>
        ''' <param name="lpLstRecordChapterId">The chapter ID list</param>
        Public Sub SetDvrErrorFlagToRecords(ByVal lpLstRecordChapterId As List(Of Integer))

            Dim elvariaVideoDataset As FenviNor.ElvaRiaVideo = Nothing
            Dim setDatasets As DataSet = Nothing

            Try
                ' A null or empty list returns before any dataset is made, so nothing is written.
                If (lpLstRecordChapterId Is Nothing) Then Exit Sub
                If (lpLstRecordChapterId.Count = 0) Then Exit Sub

                ' Constraints are off so that one table of the typed dataset can be filled without
                ' its related rows.
                elvariaVideoDataset = New FenviNor.ElvaRiaVideo() With {.EnforceConstraints = False}
                setDatasets = elvariaVideoDataset

                ' Loop through the chapter list
                For Each intRecordChapterId As Integer In lpLstRecordChapterId

                    Dim strSQL As String = Nothing
                    Dim chapterRow As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow = Nothing
                    Dim arrFilteredChapters() As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow = Nothing
                    Dim arrFilteredVideos() As FenviNor.ElvaRiaVideo.CV_VideosRow = Nothing

                    ' A failing chapter is logged and skipped, and the rest of the list is still
                    ' processed and saved.
                    Try
                        strSQL = String.Format("SELECT * FROM CV_VideoChapters WHERE ID = {0}", intRecordChapterId)
                        Me.hdlDbConn.Fill(setDatasets, elvariaVideoDataset.CV_VideoChapters.TableName, strSQL)
                        ' Fill adds to the same table on every pass, so the table also holds rows
                        ' from earlier chapters. The Select picks this chapter's row by ID instead
                        ' of taking the first row.
                        arrFilteredChapters = DirectCast(elvariaVideoDataset.CV_VideoChapters.Select(String.Format("ID='{0}'", intRecordChapterId)), FenviNor.ElvaRiaVideo.CV_VideoChaptersRow())

                        If (arrFilteredChapters.Length > 0) Then
                            chapterRow = arrFilteredChapters(0)
                        End If

                        ' Get the record
                        If (chapterRow IsNot Nothing) Then

                            strSQL = String.Format("SELECT * FROM CV_Videos WHERE ID = {0}", chapterRow.VideoID)
                            Me.hdlDbConn.Fill(setDatasets, elvariaVideoDataset.CV_Videos.TableName, strSQL)
                            arrFilteredVideos = DirectCast(elvariaVideoDataset.CV_Videos.Select(String.Format("ID='{0}'", chapterRow.VideoID)), FenviNor.ElvaRiaVideo.CV_VideosRow())

                            ' Or sets the bit without disturbing the others and changes nothing if
                            ' it is already set. That way several chapters of one video can all
                            ' flag it safely.
                            If (arrFilteredVideos.Length > 0) Then

                                ' Set status
                                arrFilteredVideos(0).HomeStatus = arrFilteredVideos(0).HomeStatus Or CInt(FenviNor.CvDbConstants.HomeStatus.DvrError)
                            End If

                        End If

                    Catch ex1 As Threading.ThreadAbortException
                        Throw

                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, String.Format("Error occurred while setting Dvr error flag to record. Chapter ID: {0}", intRecordChapterId), "{FA477732-3437-4f35-9DFD-4C2CB98526DC}")
                    End Try

                Next

                ' Save the file
                Me.hdlDbConn.Update(setDatasets, elvariaVideoDataset.CV_Videos.TableName)

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{F0FBEAED-BB78-41ac-9704-F30FCDB22124}")

            Finally
                If (elvariaVideoDataset IsNot Nothing) Then elvariaVideoDataset.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Update one record's HomeStatus
        ''' </summary>
        ''' <param name="intRecordId">The unique ID of a record</param>
        ''' <param name="intHomeStatus">A Home Status to set</param>
        ''' <param name="blIsSet">True as to set the status specified in the parameter, while False as unset it.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateRecordHomeStatus(ByVal intRecordId As Integer, ByVal intHomeStatus As FenviNor.CvDbConstants.HomeStatus, ByVal blIsSet As Boolean) As Boolean

            Dim blResult As Boolean = True
            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = String.Empty

            Try
                If blIsSet = True Then

                    'set the status
                    strSQL = "UPDATE CV_Videos SET HomeStatus = HomeStatus + {0} WHERE ID = {1} AND (HomeStatus \ {2}) MOD 2 = 0 "
                    ' The WHERE guard adds the flag only while its bit is clear, because adding it
                    ' twice would carry into the next bit: with flag 4 and HomeStatus 4, 4 + 4 =
                    ' 8, which clears bit 4 and sets bit 8. A NULL HomeStatus never matches, so
                    ' such rows are left unchanged.
                    strSQL = String.Format(strSQL, CInt(intHomeStatus), intRecordId, CInt(intHomeStatus))

                Else

                    'unset the status
                    strSQL = "UPDATE CV_Videos SET HomeStatus = HomeStatus - {0} WHERE ID = {1} AND (HomeStatus \ {2}) MOD 2 = 1 "
                    ' Subtraction is guarded the same way: only rows with the bit set match, so it
                    ' never borrows from higher bits or goes below zero. For example, 12 - 4 = 8
                    ' keeps bit 8.
                    strSQL = String.Format(strSQL, CInt(intHomeStatus), intRecordId, CInt(intHomeStatus))

                End If

                intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                ' For an Integer, Nothing is 0, so this logs only when exactly one row changed. A
                ' run that changes no row (unknown ID, or flag already in the requested state)
                ' still returns True.
                If intRecordsUpdated <> Nothing AndAlso intRecordsUpdated = 1 Then

                    'inform the user that one record is upated
                    ServiceLog.RecordMessage(Nothing, String.Format("Record HomeStatus updated. Record ID: {0}; Status: {1}({2}); Set: {3}", intRecordId, intHomeStatus.ToString(), CInt(intHomeStatus), blIsSet.ToString()), "{852EEE33-24B2-4ae9-8C51-EB478F1A5E6D}")
                End If

                Return blResult

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while updating a record's home status." & vbNewLine & "Record ID: " & intRecordId & vbNewLine & "Home Status: " & CInt(intHomeStatus) & vbNewLine & "Is Set: " & blIsSet, "{CF91AA16-6096-4e71-844E-E7C7F4508262}")
                Return False
            End Try


        End Function

        ''' <summary>
        ''' Remove the [Compressed] flag from the uploadable videos whose home links are empty.
        ''' Otherwise, between two sync operations user might abort the program which results in the state 
        ''' that the cache link is not correctly cleaned up.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnsetCompressedStatus()

            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = String.Empty

            Try
                ' A video matches when either link is missing. The WHERE requires the Compressed
                ' bit to be set, so the subtraction clears only that bit.
                strSQL = "UPDATE CV_Videos SET [HomeStatus] = [HomeStatus] - {0} WHERE ObjectTypeID IN(1, 3) AND ([HomeStatus] \ {0}) MOD 2 = 1 AND ([HomeStatus] \ {1}) MOD 2 = 1 AND ([HomeURL] = '' OR [HomeURL] IS NULL OR [HomeEmbeddedLink] = '' OR [HomeEmbeddedLink] IS NULL) "
                strSQL = String.Format(strSQL, CInt(FenviNor.CvDbConstants.HomeStatus.Compressed), CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable))
                intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                If intRecordsUpdated > 0 Then

                    ServiceLog.RecordMessage(Nothing, String.Format("UnsetCompressedStatus: {0}", intRecordsUpdated), "{2E1697A7-2AE6-4250-93FA-5E7659C9C0CE}")
                End If

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while unsetting [HomeStatus] field. Value: [Compressed]", "{C894433A-0D6A-47fd-B165-8EDF6A805B86}")
            End Try

        End Sub

        ''' <summary>
        ''' When the Online Link is mistakenly deleted the [Uploaded] flag should also be removed.
        ''' Otherwise, between two sync operations user might abort the program which results in the state 
        ''' that the cache link is not correctly cleaned up.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnsetUploadedStatus()

            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = String.Empty

            Try
                ' Same rule as UnsetCompressedStatus, applied to the Uploaded bit.
                strSQL = "UPDATE CV_Videos SET [HomeStatus] = [HomeStatus] - {0} WHERE ObjectTypeID IN(1, 3) AND ([HomeStatus] \ {0}) MOD 2 = 1 AND ([HomeStatus] \ {1}) MOD 2 = 1 AND ([HomeURL] = '' OR [HomeURL] IS NULL OR [HomeEmbeddedLink] = '' OR [HomeEmbeddedLink] IS NULL) "
                strSQL = String.Format(strSQL, CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded), CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable))
                intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                If intRecordsUpdated > 0 Then

                    ServiceLog.RecordMessage(Nothing, String.Format("UnsetUploadedStatus: {0}", intRecordsUpdated), "{87321934-E9B5-46eb-BF71-A290BAC4728F}")
                End If

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while unsetting [HomeStatus] field. Value: [Uploaded]", "{84E54272-F983-4108-BD6E-CCEE7616664B}")
            End Try

        End Sub

        ''' <summary>
        ''' All new videos, including imported and scheduled, add the flag
        ''' [Pending for Online Sync] if the binary data removal is enabled.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub MarkVideosPendingForUpload()

            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = String.Empty

            Try
                ' Marks only plain videos that are uploadable, not uploaded and not yet waiting.
                ' The last guard keeps repeated runs from adding the flag twice. Unlike the unset
                ' steps, both links must be empty here.
                strSQL = "UPDATE CV_Videos SET [HomeStatus] = [HomeStatus] + {0} WHERE ObjectTypeID = {1} AND ([HomeStatus] \ {2}) MOD 2 = 1 AND ([HomeStatus] \ {3}) MOD 2 = 0 AND ([HomeStatus] \ {4}) MOD 2 = 0 AND ([HomeURL] = '' OR [HomeURL] IS NULL)AND ([HomeEmbeddedLink] = '' OR [HomeEmbeddedLink] IS NULL) "
                strSQL = String.Format(strSQL, CInt(FenviNor.CvDbConstants.HomeStatus.WaitingForOnlineSync), CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos), CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable), CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded), CInt(FenviNor.CvDbConstants.HomeStatus.WaitingForOnlineSync))
                intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                ' Logged even when the count is zero, so every run records a number.
                ServiceLog.RecordMessage(Nothing, String.Format("Total number of new videos pending for Online Sync and being subject to the Binary Data Removal: {0}", intRecordsUpdated), "{A38305E6-0A51-459A-8849-1558528D2B84}")
            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Failed to set the home status for the videos that are pending for online sync.", "{75751F26-2A87-456F-AE8D-45566A38870B}")
            End Try

        End Sub

        ''' <summary>
        ''' If the resources are deleted or moved to another position, check to see if all resources 
        ''' are uploaded, if not remove the uploaded flag
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnsetResourceUploadedStatus()

            Dim strSQL As String = String.Empty
            Dim cvVideoDS As FenviNor.ElvaRiaVideo = Nothing
            Dim setDS As DataSet = Nothing

            Try
                cvVideoDS = New FenviNor.ElvaRiaVideo() With {.EnforceConstraints = False}
                setDS = cvVideoDS

                ' DISTINCT keeps one row per video even when several of its resources lack a
                ' checksum, so ResourceUploaded is subtracted once per video. The query already
                ' requires that bit, so the subtraction cannot go negative.
                strSQL = String.Format("SELECT DISTINCT a.* FROM CV_Videos a, CV_Resources b WHERE a.ID = b.VideoID AND a.ObjectTypeID IN(1, 3) AND (a.HomeStatus \ {0}) MOD 2 = 1 AND (a.HomeStatus \ {1}) MOD 2 = 1 AND (b.Checksum IS NULL OR b.Checksum = '')", CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable), CInt(FenviNor.CvDbConstants.HomeStatus.ResourceUploaded))
                Me.hdlDbConn.Fill(setDS, cvVideoDS.CV_Videos.TableName, strSQL)

                For Each cvVideoRow As FenviNor.ElvaRiaVideo.CV_VideosRow In cvVideoDS.CV_Videos.Rows
                    cvVideoRow.HomeStatus = cvVideoRow.HomeStatus - CInt(FenviNor.CvDbConstants.HomeStatus.ResourceUploaded)
                Next

                ' Only the rows loaded above are changed, and all of them are written back in one
                ' call.
                Me.hdlDbConn.Update(setDS, cvVideoDS.CV_Videos.TableName)

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while unsetting [HomeStatus]: [ResourceUploaded]", "{84A24617-564C-4ca0-8309-675A012533FA}")
            Finally
                If (cvVideoDS IsNot Nothing) Then cvVideoDS.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' 1. If the chapter is newly added, remove the [Cached] flag for the corresponding 
        ''' video record.
        ''' 2. If the record is marked with DVR error, the cached links have already set as NULL.
        ''' This logic is used to clean up the cached links for the following DVR cases, on which:
        ''' (1). The user terminated the program after successfully removing the cached links but before
        ''' setting the flag [Uploaded] in database; (2). The program is running on the upgrade cases,
        ''' on which the program needs to clean up the cached links and set the flag according to
        ''' the record status. 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnsetCachedStatus(ByVal location As Components.Controller.Database.DataLocations)

            Dim intRecordsUpdated As Integer = 0
            Dim strSQL As String = String.Empty
            Dim cvVideoDS As FenviNor.ElvaRiaVideo = Nothing
            Dim setDS As DataSet = Nothing

            Try
                ' Each part has its own Try, so a failure while clearing the Cached flag does not
                ' stop the link clean-up below.
                Try
                    'get all records that have chapters added without file and are flagged as [Cached] 
                    strSQL = String.Format("SELECT a.* FROM CV_Videos a, CV_VideoChapters b WHERE a.ID = b.VideoID AND a.ObjectTypeID = {0} AND (a.HomeStatus \ {1}) MOD 2 = 1 AND (a.HomeStatus \ {2}) MOD 2 = 1 AND (b.Checksum IS NULL OR b.Checksum = '')", CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos), CInt(FenviNor.CvDbConstants.HomeStatus.Uploadable), CInt(FenviNor.CvDbConstants.HomeStatus.Cached))

                    cvVideoDS = New FenviNor.ElvaRiaVideo() With {.EnforceConstraints = False}
                    setDS = cvVideoDS
                    Me.hdlDbConn.Fill(DirectCast(cvVideoDS, DataSet), cvVideoDS.CV_Videos.TableName, strSQL)

                    ' The query requires the Cached bit, so subtracting it here clears only that
                    ' bit.
                    For Each cvVideoRow As FenviNor.ElvaRiaVideo.CV_VideosRow In cvVideoDS.CV_Videos.Rows

                        'unset the relevant flag from the record
                        cvVideoRow.HomeStatus = cvVideoRow.HomeStatus - CInt(FenviNor.CvDbConstants.HomeStatus.Cached)

                    Next

                    'update the database
                    Me.hdlDbConn.Update(setDS, cvVideoDS.CV_Videos.TableName)

                    If cvVideoDS.CV_Videos.Rows.Count > 0 Then
                        ServiceLog.RecordMessage(Nothing, "UnsetCachedStatus: " & cvVideoDS.CV_Videos.Rows.Count, "{4716B8D5-5CB2-40ab-B8CF-E57D0E0D824F}")
                    End If

                Catch ex1 As Threading.ThreadAbortException
                    Throw

                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while unsetting [HomeStatus]: [Cached] by new chapter.", "{9D7D3CDF-2B4A-477e-B2EC-38695DE95B03}")
                End Try

                Try
                    ' Clears links only on DVR-error videos that are neither Uploaded nor Cached
                    ' and still hold a link. Repeated runs therefore find nothing left to change.
                    strSQL = "UPDATE CV_Videos a SET a.[HomeURL]=NULL, a.[HomeEmbeddedLink]=NULL " & _
                                "WHERE a.[ObjectTypeID]={0} AND (a.[HomeStatus] \ {1}) MOD 2 = 0 AND (a.[HomeStatus] \ {2}) MOD 2 = 0 AND (a.[HomeStatus] \ {3}) MOD 2 = 1 AND (a.[HomeURL] IS NOT NULL OR a.[HomeEmbeddedLink] IS NOT NULL);"

                    strSQL = String.Format(strSQL, CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos), CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded), CInt(FenviNor.CvDbConstants.HomeStatus.Cached), CInt(FenviNor.CvDbConstants.HomeStatus.DvrError))
                    intRecordsUpdated = Me.hdlDbConn.ExecuteNonQuery(strSQL)

                    If intRecordsUpdated > 0 Then
                        ServiceLog.RecordMessage(Nothing, String.Format("Uncached(DVR): {0}", intRecordsUpdated), "{299E26AA-2C2B-4f7e-A683-9C92C7B42F60}")
                    End If

                Catch ex2 As Threading.ThreadAbortException
                    Throw

                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while trying to clean up he cache links.", "{1CAD5939-C8F3-4602-8F6C-8C8D3359E38F}")
                End Try


            Catch ex3 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while unsetting [HomeStatus]: [Cached]", "{1BD08A4A-6D1A-4097-9D2B-49007EF1DF19}")

            Finally
                If (cvVideoDS IsNot Nothing) Then cvVideoDS.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Find out all the cached records with file missing and unset the [Cached] status.
        ''' </summary>
        ''' <remarks>
        ''' It filters out the HomeURL & HomeEmbeddedLink which are not cache link
        ''' </remarks>
        Private Sub UnsetCacheStatusByFileStatus(ByVal location As Components.Controller.Database.DataLocations)

            Dim lstRecordsWithMissingFile As List(Of Integer) = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            Dim libDbSource As DirectLibraryOnlineServiceDataSource = Nothing

            Try
                ServiceLog.RecordMessage(Nothing, String.Format("Analyzing cached record status. Local cached enabled: {0}; User Type: {1}", libInfo.HomeUser.IsLocalCacheEnabled, libInfo.HomeUser.CurrentUserType), "{85D4BC7D-B030-479d-8EBA-6FDB69C2D77B}")

                ' Runs only when local cache is enabled or the user type includes the System bit.
                ' Otherwise no Cached flag is cleared here.
                If (libInfo.HomeUser.IsLocalCacheEnabled = True OrElse (libInfo.HomeUser.CurrentUserType And CvEnums.CvUserType.System) > 0) Then

                    ' Get records with missing files
                    lstRecordsWithMissingFile = Me.GetCachedRecordIdListWithFileMissing(location)

                    ' Nothing means the lookup itself failed, and that case is logged separately
                    ' from an empty result.
                    If (lstRecordsWithMissingFile Is Nothing) Then
                        ServiceLog.RecordMessage(Nothing, "Cannot get cached record with file missing list.", "{D054E1E9-2203-4624-A0D8-3CC64B15A647}")

                    ElseIf (lstRecordsWithMissingFile.Count = 0) Then
                        ServiceLog.RecordMessage(Nothing, "No cached record with file missing is found.", "{AB4F9D6F-4DD4-49f6-86ED-47DC5ECA6849}")

                    ElseIf (lstRecordsWithMissingFile.Count > 0) Then
                        ServiceLog.RecordMessage(Nothing, String.Format("Found {0} records with file missing.", lstRecordsWithMissingFile.Count), "{81CE25B8-42B3-4cc7-82BC-76351A3E1DA3}")

                        libDbSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                        For Each intRecordId As Integer In lstRecordsWithMissingFile
                            'unset cached status
                            libDbSource.UpdateRecordHomeStatus(intRecordId, FenviNor.CvDbConstants.HomeStatus.Cached, False)
                        Next
                    End If

                End If

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{8017E9B5-5CB5-451e-B3D2-C7B6FB9C7382}")

            Finally
                If (libDbSource IsNot Nothing) Then libDbSource.Dispose()
            End Try

        End Sub

        Private Function UnsetHomeStatus() As Boolean

            Dim cvVideoDS As FenviNor.ElvaRiaVideo = Nothing

            Try
                cvVideoDS = New FenviNor.ElvaRiaVideo() With {.EnforceConstraints = False}
                Dim setDatasets As DataSet = cvVideoDS

                ' If the Fill fails, the error is logged and the loop below runs on whatever rows
                ' were loaded, possibly none. The function still returns True in that case.
                Try
                    Dim strSQL As String = String.Format("SELECT DISTINCT a.* FROM CV_Videos a LEFT OUTER JOIN CV_VideoChapters b ON (a.ID = b.VideoID) WHERE b.VideoID IS NULL AND a.SourceUrl NOT LIKE '{0}'ORDER BY a.ID ASC", "http://home.example/")
                    Me.hdlDbConn.Fill(setDatasets, cvVideoDS.CV_Videos.TableName, strSQL)
                Catch ex1 As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while getting the videos without any chapter.", "{9FB6B134-26DD-4326-88F3-41B724C0C4EE}")
                End Try

                Try
                    For Each videoRow As FenviNor.ElvaRiaVideo.CV_VideosRow In cvVideoDS.CV_Videos.Rows
                        ' Every loaded video is set to None, which clears all of its flags at
                        ' once.
                        videoRow.HomeStatus = CType(FenviNor.CvDbConstants.HomeStatus.None, Integer)
                    Next
                    hdlDbConn.Update(setDatasets, cvVideoDS.CV_Videos.TableName)
                Catch ex1 As Threading.ThreadAbortException
                    Throw

                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while unsetting the Home status.", "{8CD3B3B5-5CC5-4b89-976E-4DF2AC246F34}")
                End Try

                Return True
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while unsetting the Home status.", "{DB08A2DD-C5A8-41a8-82CC-BEEC26675DA9}")
                Return False
            Finally
                If cvVideoDS IsNot Nothing Then
                    cvVideoDS.Dispose()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Get a list of cached records that cannot find a link in the Home database library or all
        ''' the chapters added to the cached records after last sync.
        ''' </summary>
        ''' <returns>A list of record id</returns>
        ''' <remarks></remarks>
        Private Function GetCachedRecordIdListWithFileMissing(ByVal location As Components.Controller.Database.DataLocations) As List(Of Integer)

            Dim strSQL As String = Nothing
            Dim lstRecordId As New List(Of Integer)
            Dim cvVideoDS As FenviNor.ElvaRiaVideo = Nothing
            Dim strCachedDataPath As String = libInfo.LocalCacheDataPath

            Try
                ' Chapters come sorted by video, so all chapters of one cached video are read
                ' together.
                strSQL = String.Format("SELECT b.* FROM CV_Videos a, CV_VideoChapters b WHERE a.ID = b.VideoID AND ((a.[HomeStatus] \ {0}) MOD 2 = 1) ORDER BY a.ID, b.ID ASC", CInt(FenviNor.CvDbConstants.HomeStatus.Cached))
                cvVideoDS = New FenviNor.ElvaRiaVideo() With {.EnforceConstraints = False}
                Dim setDatasets As DataSet = cvVideoDS
                Me.hdlDbConn.Fill(setDatasets, cvVideoDS.CV_VideoChapters.TableName, strSQL)

                For Each chapterRow As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow In cvVideoDS.CV_VideoChapters.Rows

                    Dim intRecordId As Integer = chapterRow.VideoID
                    Dim strChapterCheckSum As String = chapterRow.Checksum

                    ' A failing chapter, such as one with a bad path, is logged and skipped
                    ' instead of ending the scan.
                    Try
                        ' A video is listed at most once. After one chapter flags it, its other
                        ' chapters are skipped without a file check.
                        If Not lstRecordId.Contains(intRecordId) Then

                            ' An empty checksum means the chapter has no cached file yet, so the
                            ' video is listed without checking the disk.
                            If String.IsNullOrEmpty(strChapterCheckSum) Then
                                'New chapters added to the cached record(this the existing scenario in the current version)
                                ServiceLog.RecordMessage(Nothing, String.Format("New chapter is found. Record ID: {0}; Chapter: ({1}){2}", intRecordId, chapterRow.ID, chapterRow.ChapterTitle), "{6B85B69E-5A7F-4701-8C55-164AF3627E0F}")
                                lstRecordId.Add(intRecordId)

                            Else

                                If File.Exists((Components.Data.FilePathFinder.GetCachedFilePath(strCachedDataPath, strChapterCheckSum, location))) = False Then
                                    'cached records with missing file
                                    lstRecordId.Add(intRecordId)
                                End If
                            End If
                        End If

                    Catch ex1 As Threading.ThreadAbortException
                        Throw

                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, , "{9C12E63D-E3D0-457b-9CDD-A7C52EBBBF0A}")
                    End Try
                Next

                Return lstRecordId

            Catch ex1 As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{CFF62C97-B22A-499a-AC21-F27A88098ED1}")
                ' Nothing, not an empty list, signals failure, so the caller can tell the two
                ' cases apart.
                Return Nothing

            Finally
                If (cvVideoDS IsNot Nothing) Then cvVideoDS.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Convert the home links from version 1 to version 2; simplify the structure, i.e., reduce
        ''' all the '/' to just two: url separator & files separator.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UpdateHomeLinkFromVersion1ToVersion2()

            Try
                ' Using disposes the updater even when the conversion throws. The error is logged,
                ' so the steps after this one still run.
                Using linkUpdater As New ElvaRia.Upload.Components.Controller.Database.LinkUpdater(libInfo.DatabasePath)
                    linkUpdater.UpdateLinksFromVersion1ToVersion2()
                End Using
            Catch ex1 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{5E7C4519-36EE-42F1-88B7-55779B562B60}")
            End Try

        End Sub

    End Class
End Namespace
