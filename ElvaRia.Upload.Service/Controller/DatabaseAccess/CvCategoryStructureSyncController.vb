' Finds library categories whose metadata no longer matches the recorded sync state, sends them to
' the remote side, and then resyncs the videos in those categories. Both steps get their sync
' managers from a ServiceContainer chained to the caller's provider, and the constructor fails
' unless both managers resolve. The category step returns the list of changed categories, and the
' video step takes that list as input, so the category step runs first.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log
Imports Cat = FenviNor.CvCategory

Namespace Controller.DatabaseAccess
    ''' <summary>
    ''' GetService looks in the class's own container, which passes unresolved requests on to the
    ''' parent provider given at construction.
    ''' </summary>
    Friend Class CvCategoryStructureSyncController

        Implements IDisposable, IServiceProvider

        ''' <summary>
        ''' Guards Dispose so the container is disposed at most once.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls
        Private services As System.ComponentModel.Design.ServiceContainer

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                Try
                    ' Errors from disposing the container are swallowed so that disposal finishes
                    ' and the flag is still set.
                    services.Dispose()
                Catch
                    ' dispose the service silently.
                End Try
            End If

            Me.disposedValue = True
        End Sub
#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "IServiceProvider Support"
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If Not services Is Nothing Then
                Return services.GetService(serviceType)
            Else
                Return Nothing
            End If
        End Function
#End Region

#Region "Constructor"
        Public Sub New(ByVal parentProvider As IServiceProvider)
            services = New System.ComponentModel.Design.ServiceContainer(parentProvider)

            ' Both sync managers are checked here so the private steps can use them without null
            ' checks; if either is missing, construction fails with a plain Exception.
            If Me.GetService(Of Upload.Components.Controller.Database.CategorySyncManager)() Is Nothing Then
                Throw New Exception("no category sync service is provided.")
            End If

            If Me.GetService(Of Upload.Components.Controller.Database.RecordSyncManager)() Is Nothing Then
                Throw New Exception("no record sync service is provided.")
            End If
        End Sub
#End Region

#Region "Control function"
        Private Function TryToUpdateCategoryInfo(ByVal datasource As CvLibraryDataSource) As List(Of Cat)
            Dim syncMgr As Upload.Components.Controller.Database.CategorySyncManager = Me.GetService(Of Upload.Components.Controller.Database.CategorySyncManager)()

            ' Step 1: Create local category info linked with the categories in library.
            ServiceLog.RecordMessage(Nothing, "Retrieving library category information...", "{D6F9DEC5-31EE-4308-95C1-B6F9946B9362}")

            Dim libraryCategoryList As Dictionary(Of Integer, Cat) = datasource.GetLibraryCategoryList(Of Cat)()
            Dim updatedLibraryCategoryList As New List(Of Cat)
            For Each catKeyValue As KeyValuePair(Of Integer, Cat) In libraryCategoryList
                Dim strMetaValue As String = catKeyValue.Value.MetaValue
                ' A category counts as changed when IsCategorySync rejects its ID with the current
                ' MetaValue; unchanged categories are skipped, so the list may end up empty.
                If Not syncMgr.IsCategorySync(catKeyValue.Value.ID, strMetaValue) Then
                    ' Category has been updated
                    ServiceLog.RecordMessage(Nothing, String.Format("Category {0} ({1}) has been updated.", catKeyValue.Value.ID, catKeyValue.Value.Title), "{2A24B9EE-C539-4B1C-A95F-1DD173BD938C}")
                    updatedLibraryCategoryList.Add(catKeyValue.Value)
                End If
            Next

            ' SyncUpdatedCategories gets the list even when it is empty; a False result with an
            ' empty list is logged as no changes rather than as a failure.
            If syncMgr.SyncUpdatedCategories(updatedLibraryCategoryList) Then
                ServiceLog.RecordMessage(Nothing, String.Format("Category information has been sent to remote server. {0} updated.", updatedLibraryCategoryList.Count), "{D439848B-4941-4329-B7ED-1451821509DE}")
            Else
                If updatedLibraryCategoryList.Count > 0 Then
                    ServiceLog.RecordMessage(Nothing, "Unable to update category with remote server.", "{437DCB31-70EE-47DB-8FA0-0BBF6961B2AB}")
                Else
                    ServiceLog.RecordMessage(Nothing, "No category changes found.", "{4C261BD6-DB5B-494B-BA81-CE26B2A14315}")
                End If
            End If

            ' The changed list is returned whether or not the remote sync succeeded, so the video
            ' step can still run on it.
            Return updatedLibraryCategoryList
        End Function

        Private Sub TryToUpdateVideoInfoWithUpdatedCategory(ByVal datasource As CvLibraryDataSource, ByVal updatedLibraryCategoryList As List(Of Cat))
            Dim syncMgr As Upload.Components.Controller.Database.RecordSyncManager = Me.GetService(Of Upload.Components.Controller.Database.RecordSyncManager)()

            ' Update all video info. for all updated categories.
            For Each libraryCategory As Cat In updatedLibraryCategoryList
                ' For each changed category, the IDs of its library videos are fetched and passed
                ' with the category to the record sync manager in one call per category; an empty
                ' list makes no calls.
                Dim recordIdList As List(Of Integer) = datasource.GetLibraryVideoIDList(libraryCategory.ID)
                syncMgr.SyncUpdatedCategoryWithVideo(libraryCategory, recordIdList)
            Next
        End Sub

#End Region
    End Class
End Namespace
