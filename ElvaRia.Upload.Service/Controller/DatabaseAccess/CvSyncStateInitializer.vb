' Fills the shared sync state with the local video records the upload service should process,
' querying the local database through the connection and library settings inherited from
' CvDatabaseController. PopulateSyncRecordResourceUploadList adds the IDs of active records whose
' resource is not yet marked uploaded. PopulateRecordProcessingOrder picks a query by account
' type, turns the matching rows into checksum and ID pairs, stores them as the sync or cache
' order, and broadcasts the new queue. The pairs are built by walking the category tree from root
' ID 0, so records follow category order rather than ID order.
Imports FenviNor
Imports ElvaRia.Upload.Components

Namespace Controller.DatabaseAccess
    ''' <summary>
    ''' Provides ability to initialize ElvaRia sync state in database transaction.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class CvSyncStateInitializer
        Inherits CvDatabaseController


#Region " CONST Flags Logic "

#Region " CONST Type and Variables "

        ''' <summary>
        ''' Flags so that both kinds can be requested together; GetRecordChecksumIdPair adds no
        ''' license filter when both are set or when neither is.
        ''' </summary>
        <Flags()>
        Private Enum LicenseTypes As Integer
            Licensed = 1
            Free = 2
        End Enum

#End Region

#End Region


        ''' <summary>
        ''' Creates an instance of sync state initializer.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(parentProvider As IServiceProvider)

            MyBase.New(True, parentProvider)

        End Sub


#Region " IDisposable Support "

        Protected Overrides Sub Dispose(blDisposing As Boolean)
            If (Not Me.blDisposed) Then
                If (blDisposing) Then
                End If
            End If
            MyBase.Dispose(blDisposing)
        End Sub

#End Region

        ''' <summary>
        ''' SyncResourceNeedUpload is not cleared first, so matching IDs are added to whatever it
        ''' already holds.
        ''' </summary>
        Public Function PopulateSyncRecordResourceUploadList() As Boolean

            Dim strSqlOther As String

            Dim syncState As CvSyncState = CvSyncState.GetSyncState()

            Try

                Using dsSource As New ElvaRiaVideo

                    ' Constraints are off so the rows of this filtered query load without the
                    ' typed dataset's constraint checks.
                    dsSource.EnforceConstraints = False

                    ' Obtain records from local database.
                    strSqlOther = String.Format(
                                            "SELECT * FROM {0} b WHERE b.ObjectTypeID IN(1, 3) AND " _
                                            & "(b.HomeStatus \ {1}) MOD 2 = 1 AND (b.HomeStatus \ {2}) MOD 2 = 0 AND " _
                                            & "b.HomeStatus IS NOT NULL " _
                                            & "ORDER BY b.ID ASC; " _
                                            , dsSource.CV_Videos.TableName _
                                            , libInfo.RecordHomeBitMaskIsActive _
                                            , CInt(CvDbConstants.HomeStatus.ResourceUploaded))
                    ' Each (HomeStatus \ mask) MOD 2 term reads one bit when the mask is a single
                    ' power of two. With HomeStatus 5, a mask of 4 gives 5\4 = 1, which is odd, so
                    ' that bit is set; a mask of 2 gives 5\2 = 2, which is even, so that bit is
                    ' clear. Rows kept are object types 1 and 3 with the active bit set and the
                    ' resource-uploaded bit clear, in ascending ID order.
                    hdlDbConn.Fill(dsSource, dsSource.CV_Videos.TableName, strSqlOther)

                    For Each row As ElvaRiaVideo.CV_VideosRow In dsSource.CV_Videos.Rows

                        ' Populate home ID list
                        syncState.SyncResourceNeedUpload.Add(row.ID)

                    Next

                End Using

                Return True

            Catch ex As Threading.ThreadAbortException

                ' On .NET Framework a thread abort is raised again at the end of this catch, so
                ' this block only logs the stop.
                Log.ServiceLog.RecordMessage(
                                    Nothing _
                                    , "Populate resource checksum hash process is stopped." _
                                    , "{3767E1BC-072A-4ca2-8762-01A773A83DD9}" _
                                    , 2 _
                                    )

            Catch ex As Exception

                Log.ServiceLog.RecordMessage(
                                    ex _
                                    , "An error occurred while trying to populate the resource hash for upload purpose." _
                                    , "{C03C3751-1EBA-41eb-AD82-D9E1CCA52684}" _
                                    )

                ' Other errors are logged and reported as False; IDs added before the failure stay
                ' in the sync state.
                Return False

            Finally

            End Try

        End Function


        ''' <summary>
        ''' Account types that include CvHome fill SyncRecordOrder with free-license checksum and ID
        ''' pairs. All others fill CacheRecordOrder with only the IDs of licensed and free records,
        ''' and log the count. Each list is cleared first, so a query that returns Nothing leaves it
        ''' empty rather than stale.
        ''' </summary>
        Public Function PopulateRecordProcessingOrder(intUserType As AccountType) As Boolean

            Dim lsRe As List(Of CvRecordChecksumIDPair) = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()

            Try

                If (intUserType And AccountType.CvHome) = AccountType.CvHome Then

                    lsRe = GetRecordChecksumIdPair(intUserType, LicenseTypes.Free)
                    syncState.SyncRecordOrder.Clear()
                    If (lsRe IsNot Nothing) Then
                        syncState.SyncRecordOrder.AddRange(lsRe)
                    End If

                Else

                    lsRe = GetRecordChecksumIdPair(intUserType, LicenseTypes.Licensed Or LicenseTypes.Free)
                    syncState.CacheRecordOrder.Clear()
                    If (lsRe IsNot Nothing) Then
                        For Each rec As CvRecordChecksumIDPair In lsRe
                            syncState.CacheRecordOrder.Add(rec.ID)
                        Next
                    End If

                    Log.ServiceLog.RecordMessage(
                                Nothing _
                                , String.Format(
                                            "Total number of video records pending for cache processing: {0}" _
                                            , syncState.CacheRecordOrder.Count) _
                                , "{5BA41BE3-3ADF-4ECA-8168-6DC900AA9022}" _
                                )

                End If

                ' Broadcast out.
                Service.ServiceIPC.ProcessingQueueBroadcaster.SendRecordQueueOrder()

                Return True

            Catch ex As Threading.ThreadAbortException

                Throw

            Catch ex As Exception

                ' Thread aborts pass up; other failures are logged with the account type and give
                ' False.
                Log.ServiceLog.RecordMessage(
                                    ex _
                                    , (String.Format("User Type: {0}", intUserType)) _
                                    , "{E1AE80BA-0C61-4f25-9E82-326F2A0F6788}" _
                                    )

                Return False

            Finally

            End Try

        End Function


        ''' <summary>
        ''' Business is tested before CvHome, so a type carrying both flags gets the Business query
        ''' even when the caller took its CvHome branch. Business selects active records whose
        ''' checksum-available bit is set and category-deleted bit is clear. CvHome selects active
        ''' records whose checksum-available bit is still clear. Both keep only object types 1 and
        ''' 3, drop source URLs matching the fixed home-server prefix, and a type with neither flag
        ''' builds no SQL and returns Nothing.
        ''' </summary>
        Private Function GetRecordChecksumIdPair(intUserType As AccountType, licTypes As LicenseTypes) As List(Of CvRecordChecksumIDPair)

            Dim strSql As String = Nothing

            Try

                If (intUserType And AccountType.Business) > 0 Then
                    ' Return records without home resource.

                    strSql = "SELECT b.* FROM CV_Categories a, CV_Videos b " _
                            & "WHERE a.ID = b.CategoryID AND " _
                            & "b.ObjectTypeID IN(1, 3) AND " _
                            & "(b.HomeStatus \ {0}) MOD 2 = 1 AND " _
                            & "(b.HomeStatus \ {1}) MOD 2 = 1 AND " _
                            & "(b.HomeStatus \ {2}) MOD 2 = 0 AND " _
                            & "(b.SourceURL NOT LIKE '{3}') " _
                            & ""
                    ' Licensed alone keeps rows whose license key is neither empty nor '0'; Free
                    ' alone keeps null, empty or '0' keys; both or neither add no filter.
                    If (licTypes And LicenseTypes.Licensed) > 0 AndAlso _
                        (licTypes And LicenseTypes.Free) = 0 Then
                        strSql &= "AND (b.LicenseKey IS NOT NULL AND b.LicenseKey <> '' AND b.LicenseKey <> '0') " _
                                & ""
                    ElseIf (licTypes And LicenseTypes.Licensed) = 0 AndAlso _
                            (licTypes And LicenseTypes.Free) > 0 Then
                        strSql &= "AND (b.LicenseKey IS NULL OR b.LicenseKey = '' OR b.LicenseKey = '0') " _
                                & ""
                    End If
                    strSql &= "ORDER BY b.ID ASC"

                    ' Placeholders are filled only after all fragments are joined, so {0} to {2}
                    ' become the three bit masks and {3} becomes the URL prefix.
                    strSql = String.Format(strSql _
                                            , libInfo.RecordHomeBitMaskIsActive _
                                            , libInfo.RecordHomeBitMaskIsResourceChecksumAvailable _
                                            , libInfo.RecordHomeBitMaskIsCategoryDeleted _
                                            , "http://home.elvaria.com.au/" _
                                            )


                ElseIf (intUserType And AccountType.CvHome) > 0 Then
                    ' Return records with home resource, but has not been confirmed by ElvaRia online yet.

                    strSql = "SELECT b.* FROM CV_Categories a, CV_Videos b " _
                            & "WHERE a.ID = b.CategoryID AND " _
                            & "b.ObjectTypeID IN(1, 3) AND " _
                            & "(b.HomeStatus \ {0}) MOD 2 = 1 AND " _
                            & "(b.HomeStatus \ {1}) MOD 2 = 0 AND " _
                            & "(b.SourceURL NOT LIKE '{2}') " _
                            & ""
                    If (licTypes And LicenseTypes.Licensed) > 0 AndAlso _
                        (licTypes And LicenseTypes.Free) = 0 Then
                        strSql &= "AND (b.LicenseKey IS NOT NULL AND b.LicenseKey <> '' AND b.LicenseKey <> '0') " _
                                & ""
                    ElseIf (licTypes And LicenseTypes.Licensed) = 0 AndAlso _
                            (licTypes And LicenseTypes.Free) > 0 Then
                        strSql &= "AND (b.LicenseKey IS NULL OR b.LicenseKey = '' OR b.LicenseKey = '0') " _
                                & ""
                    End If
                    strSql &= "ORDER BY b.ID ASC"

                    ' Only two masks are used in this branch, so the URL prefix fills {2}.
                    strSql = String.Format(strSql _
                                            , libInfo.RecordHomeBitMaskIsActive _
                                            , libInfo.RecordHomeBitMaskIsResourceChecksumAvailable _
                                            , "http://home.elvaria.com.au/" _
                                            )

                End If

                If (Not String.IsNullOrEmpty(strSql)) Then
                    Return GetRecordChecksumIdPair(strSql)
                Else
                    Return Nothing
                End If

            Catch ex As Threading.ThreadAbortException

                Throw

            Catch ex As Exception

                Log.ServiceLog.RecordMessage(
                                    ex _
                                    , (String.Format("User Type: {0}", intUserType)) _
                                    , "{ECE3A546-A1C7-4e98-890F-FC175A283679}" _
                                    )

                ' Errors are logged with the account type and turned into Nothing, which the
                ' caller treats as an empty order.
                Return Nothing

            Finally

            End Try

        End Function


        ''' <summary>
        ''' Provides ability to return the full list of record GUID and corresponding ID.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetRecordChecksumIdPair(lpStrSqlRecords As String) As List(Of CvRecordChecksumIDPair)

            Dim lsRe As List(Of CvRecordChecksumIDPair) = Nothing
            Dim lpHdlDsLib As ElvaRiaVideo = Nothing

            Try

                ' A missing database file is raised as FileNotFoundException and handled by the
                ' catch below, so the caller gets Nothing and a log entry.
                If (Not IO.File.Exists(libInfo.DatabasePath)) Then
                    Throw New IO.FileNotFoundException(String.Format("Cannot find database file. File: {0}", libInfo.DatabasePath))
                End If

                lsRe = New List(Of CvRecordChecksumIDPair)

                lpHdlDsLib = New ElvaRiaVideo
                lpHdlDsLib.EnforceConstraints = False

                Dim strSql As String = String.Format("SELECT * FROM CV_Categories")
                ' All categories are loaded whatever the video filter, so AddPairToHash can walk
                ' the full tree; only the videos come from the caller's query.
                hdlDbConn.Fill(lpHdlDsLib, lpHdlDsLib.CV_Categories.TableName, strSql)
                hdlDbConn.Fill(lpHdlDsLib, lpHdlDsLib.CV_Videos.TableName, lpStrSqlRecords)

                ' The walk starts at parent ID 0, so videos whose category cannot be reached from
                ' there are never added.
                AddPairToHash(lsRe, lpHdlDsLib, 0)

                Return lsRe

            Catch ex As Threading.ThreadAbortException

                Throw

            Catch ex As Exception

                Log.ServiceLog.RecordMessage(
                                ex _
                                , "An error occurred while getting record checksum-ID pair." _
                                , "{A0C5C572-E0F8-41b7-BFAA-CB4DA5CE8DD5}" _
                                )

                Return Nothing

            Finally
                ' The dataset is disposed on every path; on the early throw it is still Nothing
                ' and is skipped.
                If (lpHdlDsLib IsNot Nothing) Then
                    lpHdlDsLib.Dispose()
                End If
            End Try

        End Function


        ''' <summary>
        ''' Provides ability to evaluate the parent category and its children categories for the videos that
        ''' will be uploaded to remote server, and add them to the system hash list.
        ''' </summary>
        ''' <param name="lpHdlLstPair">Handler of list of GUID and record ID pair.</param>
        ''' <param name="lpHdlDsLib">Handler of ElvaRia library dataset that contains all information of categories and videos.</param>
        ''' <param name="intParentCateID">Parent category ID.</param>
        ''' <remarks></remarks>
        Private Sub AddPairToHash(lpHdlLstPair As List(Of CvRecordChecksumIDPair) _
                                  , lpHdlDsLib As ElvaRiaVideo _
                                  , intParentCateID As Integer)

            ' Works depth-first: for each child category of intParentCateID, sorted by title and
            ' then ID, its subcategories are processed before its own videos. If root category A
            ' holds video a1 and its child B holds b1, the list becomes b1 then a1. Each pair
            ' carries the row ID and the checksum from CvHomeCalculator.
            Dim objCalculator As CvHomeCalculator = Nothing

            Try

                Dim lpHdlToProcessCategory() As ElvaRiaVideo.CV_CategoriesRow = _
                                        lpHdlDsLib.CV_Categories.Select(String.Format("ParentID='{0}'", intParentCateID), "CategoryTitle ASC, ID ASC")

                If (lpHdlToProcessCategory.Length > 0) Then
                    ' The calculator is built only when this level has child categories, the only
                    ' case that uses it; each recursion level creates and disposes its own.
                    objCalculator = New CvHomeCalculator(libInfo.HomeUser)
                End If

                For Each rowToProcess As ElvaRiaVideo.CV_CategoriesRow In lpHdlToProcessCategory

                    ' Process categories that need to be uploaded to the server.

                    AddPairToHash(lpHdlLstPair, lpHdlDsLib, rowToProcess.ID)

                    ' A failure while selecting or processing one category's videos is logged, and
                    ' the walk moves on to the next sibling.
                    Try

                        Dim lpHdlToProcessVideo() As ElvaRiaVideo.CV_VideosRow = _
                                                lpHdlDsLib.CV_Videos.Select(String.Format("CategoryID='{0}'", rowToProcess.ID), "VideoTitle ASC, ID ASC")
                        For Each rowVideo As ElvaRiaVideo.CV_VideosRow In lpHdlToProcessVideo

                            Dim guidVideo As Guid = Guid.Empty

                            Try

                                ' A failed checksum is logged and leaves out only this video; the
                                ' rest of the category continues.
                                guidVideo = objCalculator.CalculateRecordChecksum(rowVideo.ID)
                                lpHdlLstPair.Add(New CvRecordChecksumIDPair(guidVideo, rowVideo.ID))

                            Catch taEx As Threading.ThreadAbortException
                                Throw
                            Catch ex As Exception

                                Log.ServiceLog.RecordMessage(
                                ex _
                                , Nothing _
                                , "{62CE9545-ED45-4c50-80E4-1E9F66E0548D}" _
                                )

                            End Try

                        Next

                    Catch taEx As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception

                        Log.ServiceLog.RecordMessage(
                                        ex _
                                        , Nothing _
                                        , "{4F0260BC-3F2C-47c4-8F65-F00AC470C9C4}" _
                                        )

                    End Try

                Next

            Catch taEx As Threading.ThreadAbortException
                Throw
            Catch ex As Exception

                ' Errors outside the per-category block end this level only, and the calling level
                ' carries on with its own videos.
                Log.ServiceLog.RecordMessage(
                            ex _
                            , Nothing _
                            , "{63D07F41-556A-454a-8C6C-9C37A53354F0}" _
                            )

            Finally
                If (objCalculator IsNot Nothing) Then
                    objCalculator.Dispose()
                End If
            End Try

        End Sub

    End Class

End Namespace
