' Decides whether a library category sync should be triggered by comparing a fresh snapshot of the
' library with lists stored at the previous check. Each check loads the sync-uploaded and
' unsync-uploaded videos from the online-service data source and builds an id-to-category-path map
' for the sync-uploaded ones. It then compares these with three stored lists created in the
' constructor. An expired list, a changed category path, a removed sync-uploaded video or a video
' moving from unsync to sync calls the base class schedule start. Either way the three lists are
' then overwritten with the new snapshot, so each check compares against the one before it.
Imports System.Threading
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.LibraryStructureUpdate
    Friend Class CvLibraryStructureChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor


        ''' <summary>
        ''' Fixed id parsed into a Guid for the stored id-to-category-path list; the two ids below
        ''' do the same for the sync and unsync id lists, so each list gets its own identity.
        ''' </summary>
        Private Const SYNC_UPLOADED_CATEGORY_VIDEO_LIST_ID As String = "{C1E21DA4-BE77-47F9-A712-C5D818423088}"

        Private Const SYNC_UPLOADED_LIST_ID As String = "{F6B6E6CA-21E8-465E-8BBC-EE13F59C5805}"
        Private Const UNSYNC_UPLOADED_LIST_ID As String = "{73B37229-1D32-4D88-B48A-A9188C051098}"

        Private syncUploadedCategoryVideoList As DictionaryList
        Private syncUploadedVideoList As NumberList
        Private unsyncUploadedVideoList As NumberList


        ''' <summary>
        ''' Returns False after calling the base schedule start when a change is found, True when
        ''' nothing changed, and False if any step throws; ThreadAbortException is rethrown rather
        ''' than logged.
        ''' </summary>
        Protected Overrides Function TryToStartSyncSchedule() As Boolean
            Try
                Dim syncUploadedVideoDic As Dictionary(Of Integer, CvdbRecord) = Nothing
                Dim unsyncUploadedVideoDic As Dictionary(Of Integer, CvdbRecord) = Nothing
                Dim syncUploadedCategoryVideoDic As Dictionary(Of Integer, String) = Nothing

                ' The data source is disposed before any comparison runs, so every library read
                ' happens inside this block.
                Using dataSource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    dataSource.LoadAllLibraryVideos()
                    syncUploadedVideoDic = dataSource.GetSyncUploadedVideoList()
                    unsyncUploadedVideoDic = dataSource.GetUnsyncUploadedVideoList()
                    syncUploadedCategoryVideoDic = GetRecordCategoryList(dataSource, syncUploadedVideoDic)
                End Using

                ' The old values must be read here, before Initialize below replaces them with the
                ' new snapshot.
                Dim oldSyncUploadedCategoryVideoDic As Dictionary(Of Integer, String) = Me.syncUploadedCategoryVideoList.GetValues()
                Dim oldSyncUploadedVideoList As List(Of Long) = Me.syncUploadedVideoList.GetValues()
                Dim oldUnsyncUploadedVideoList As List(Of Long) = Me.unsyncUploadedVideoList.GetValues()
                ' The stored lists hold Long values, so the Integer record ids are widened to
                ' compare like with like.
                Dim newSyncUploadedVideoList As List(Of Long) = syncUploadedVideoDic.Keys.Select(Function(i) CLng(i)).ToList()
                Dim newUnsyncUploadedVideoList As List(Of Long) = unsyncUploadedVideoDic.Keys.Select(Function(i) CLng(i)).ToList()

                ' OrElse stops at the first test that is True, so the later per-id scans are
                ' skipped once an earlier test has already decided the result.
                If Me.syncUploadedCategoryVideoList.IsExpired() OrElse Me.syncUploadedVideoList.IsExpired() OrElse Me.unsyncUploadedVideoList.IsExpired() OrElse
                    Me.IsThereCategoryChanged(oldSyncUploadedCategoryVideoDic, syncUploadedCategoryVideoDic) OrElse
                    Me.IsThereVideoDeleted(oldSyncUploadedVideoList, newSyncUploadedVideoList) OrElse
                    Me.IsThereVideoReSync(oldSyncUploadedVideoList, oldUnsyncUploadedVideoList, newSyncUploadedVideoList) Then
                    Call MyBase.TryToStartSyncSchedule()

                    ' The snapshot is stored whether or not a sync was started, so a change
                    ' already acted on is not seen again on the next check.
                    Me.syncUploadedCategoryVideoList.Initialize(syncUploadedCategoryVideoDic)
                    Me.syncUploadedVideoList.Initialize(newSyncUploadedVideoList)
                    Me.unsyncUploadedVideoList.Initialize(newUnsyncUploadedVideoList)

                    Return False
                End If

                Me.syncUploadedCategoryVideoList.Initialize(syncUploadedCategoryVideoDic)
                Me.syncUploadedVideoList.Initialize(newSyncUploadedVideoList)
                Me.unsyncUploadedVideoList.Initialize(newUnsyncUploadedVideoList)

                Return True
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ' The error is logged and False is returned, and the stored lists keep their
                ' previous values because Initialize was not reached.
                ServiceLog.RecordMessage(ex, "Error occurred while trying to start structure sync process.", "{55B59936-733C-4431-AB07-38B1D4F65953}")
                Return False
            End Try
        End Function

#Region " Public Methods "
        ''' <summary>
        ''' Registers a CvCalculator in this monitor's service container, then creates the three
        ''' stored lists from their fixed ids.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)

            Dim hdlCvCalculator As New CvCalculator

            Me.services.AddService(GetType(CvCalculator), hdlCvCalculator)

            Me.syncUploadedCategoryVideoList = Me.CreateDictionaryList(SYNC_UPLOADED_CATEGORY_VIDEO_LIST_ID)
            Me.syncUploadedVideoList = Me.CreateNumberList(SYNC_UPLOADED_LIST_ID)
            Me.unsyncUploadedVideoList = Me.CreateNumberList(UNSYNC_UPLOADED_LIST_ID)
        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Names the list after the runtime type's full name and gives it a twelve-hour
        ''' ValidPeriod; recordListId must be in Guid format or New Guid throws.
        ''' </summary>
        Private Function CreateNumberList(ByVal recordListId As String) As NumberList
            Dim hdlNumberList As New NumberList(New Guid(recordListId))

            hdlNumberList.Name = Me.GetType().FullName
            hdlNumberList.ValidPeriod = New TimeSpan(12, 0, 0)

            Return hdlNumberList
        End Function

        ''' <summary>
        ''' Same setup as CreateNumberList, but for the id-to-category-path list.
        ''' </summary>
        Private Function CreateDictionaryList(ByVal listId As String) As DictionaryList
            Dim hdlDictionaryList As New DictionaryList(New Guid(listId))

            hdlDictionaryList.Name = Me.GetType().FullName
            hdlDictionaryList.ValidPeriod = New TimeSpan(12, 0, 0)

            Return hdlDictionaryList
        End Function

        ''' <summary>
        ''' Reads each record's package to find its category path and keys the path by record id. A
        ''' record with no category, or whose path is null or empty, is left out, so the result can
        ''' be smaller than recordList. For example, three records where one has no category give a
        ''' map of two. The count and the elapsed minutes are logged.
        ''' </summary>
        Private Function GetRecordCategoryList(ByVal datasource As DirectLibraryOnlineServiceDataSource,
                                               ByVal recordList As Dictionary(Of Integer, CvdbRecord)) As Dictionary(Of Integer, String)
            ServiceLog.RecordMessage(Nothing, String.Format("Getting record category list for {0}...", Me.GetType().Name), "{EEB222D7-14E3-4512-9CD9-45A0609A90F8}")

            Dim sw As New Stopwatch
            sw.Start()

            Dim retVal As New Dictionary(Of Integer, String)

            For Each pair In recordList
                Dim record As CvdbRecord = pair.Value

                ' A new package is read for each record and disposed at the end of that iteration.
                Using package As New ClkPackage
                    Dim id As Integer = record.ID

                    package.ReadLibraryRecord(id, datasource)

                    Dim categoryPath As String = String.Empty

                    If package.Category IsNot Nothing Then
                        categoryPath = CategorySyncManager.GetCategoryPath(package.Category)

                        If Not String.IsNullOrEmpty(categoryPath) Then
                            retVal.Add(id, categoryPath)
                        End If
                    End If
                End Using
            Next

            sw.Stop()
            Dim spanTime = sw.Elapsed

            ServiceLog.RecordMessage(Nothing, String.Format("Number of items in record category list: {0}, time elapsed: {1} minutes.", retVal.Count, spanTime.TotalMinutes), "{657D6EF0-7986-4C48-8001-919D5194406B}")

            Return retVal
        End Function

        ''' <summary>
        ''' Only ids present in both maps are compared, so an added or dropped id counts as no
        ''' change here. For example, old {5: path A} and new {5: path B} returns True, while old
        ''' {5: path A} and new {} returns False.
        ''' </summary>
        Private Function IsThereCategoryChanged(ByVal oldRecordCategoryList As Dictionary(Of Integer, String),
                                           ByVal newRecordCategoryList As Dictionary(Of Integer, String)) As Boolean
            For Each pair In oldRecordCategoryList
                Dim id As Integer = pair.Key
                Dim oldCategory As String = pair.Value

                If newRecordCategoryList.ContainsKey(id) Then
                    Dim newCategory As String = newRecordCategoryList(id)

                    If oldCategory <> newCategory Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Returns True as soon as any id from the previous sync-uploaded list is missing from the
        ''' current one; an empty old list returns False.
        ''' </summary>
        Private Function IsThereVideoDeleted(ByVal oldSyncUploadedVideoIdList As List(Of Long),
                                             ByVal newSyncUploadedVideoIdList As List(Of Long)) As Boolean
            For Each id In oldSyncUploadedVideoIdList
                If Not newSyncUploadedVideoIdList.Contains(id) Then
                    '
                    ' Video was sync uploaded but is now missing from the Library. 
                    ' 
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Only ids that are new to the sync-uploaded list and that were in the previous unsync
        ''' list count. For example, id 7 in the old unsync list that is now in the new sync list
        ''' returns True; an id never seen in either old list returns False.
        ''' </summary>
        Private Function IsThereVideoReSync(ByVal oldSyncUploadedVideoIdList As List(Of Long),
                                            ByVal oldUnsyncUploadedVideoIdList As List(Of Long),
                                            ByVal newSyncUploadedVideoIdList As List(Of Long)) As Boolean
            For Each id In newSyncUploadedVideoIdList
                If Not oldSyncUploadedVideoIdList.Contains(id) Then
                    If oldUnsyncUploadedVideoIdList.Contains(id) Then
                        '
                        ' Video was unsync locally, but now sync uploaded.
                        '
                        Return True
                    End If
                End If
            Next

            Return False
        End Function
#End Region

    End Class

End Namespace
