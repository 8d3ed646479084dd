' Keeps one shared library data provider, created in the shared constructor, and passes data
' source requests through to it. The class subscribes to the provider's changing and changed
' events. On the changing event, it loads extra tables from the new source's database file and
' filters out expired licensed records. On the changed event, it clears the XML cache. Replacing
' the provider moves both handlers from the old instance to the new one.
Imports ElvaRia.Data.Local

Namespace Data
    Friend Class CvLibraryData

#Region "Constants & Variables"

        Private Const MAX_DATA_LOAD_TIMEOUT As Integer = 0

        ''' <summary>
        ''' Within this class, only the LibraryDataProvider setter assigns this field, so the event
        ''' handlers stay attached to whichever instance is current.
        ''' </summary>
        Private Shared libraryDataMgr As LibraryDataProvider(Of LibraryDataSource)

#End Region 'Constants & Variables

#Region "Properties"
        Public Shared ReadOnly Property LastDataWriteTime As Long
            Get
                Return CvLibraryData.libraryDataMgr.LastWriteTime
            End Get
        End Property

        <CLSCompliant(False)> _
        Public Shared Property LibraryDataProvider As LibraryDataProvider(Of LibraryDataSource)
            Get
                Return CvLibraryData.libraryDataMgr
            End Get
            Set(ByVal value As LibraryDataProvider(Of LibraryDataSource))
                ' Detaching from the old provider first stops it from calling these handlers after
                ' it has been replaced.
                If CvLibraryData.libraryDataMgr IsNot Nothing Then
                    RemoveHandler CvLibraryData.libraryDataMgr.DataSourceChanging, AddressOf LibraryDataMgr_DataSourceChanging
                    RemoveHandler CvLibraryData.libraryDataMgr.DataSourceChanged, AddressOf LibraryDataMgr_DataSourceChanged
                End If
                CvLibraryData.libraryDataMgr = value
                If CvLibraryData.libraryDataMgr IsNot Nothing Then
                    AddHandler CvLibraryData.libraryDataMgr.DataSourceChanging, AddressOf LibraryDataMgr_DataSourceChanging
                    AddHandler CvLibraryData.libraryDataMgr.DataSourceChanged, AddressOf LibraryDataMgr_DataSourceChanged
                End If
            End Set
        End Property
#End Region 'Properties

        ''' <summary>
        ''' Runs before any other shared member is used, so a provider with both handlers attached
        ''' exists from the first call.
        ''' </summary>
        Shared Sub New()
            CvLibraryData.LibraryDataProvider = New LibraryDataProvider(Of LibraryDataSource)()
        End Sub

        Public Shared Sub ResetDataSourceData()
            ' Passes True and discards the returned source, so the call is made only for its
            ' effect on the provider.
            CvLibraryData.libraryDataMgr.GetLibraryDataSource(True)
        End Sub

        Public Shared Function GetLibraryDataSource(ByVal getLatestVersion As Boolean) As LibraryDataSource
            Return CvLibraryData.libraryDataMgr.GetLibraryDataSource(getLatestVersion)
        End Function

        Public Shared Function GetLibraryDataSource() As LibraryDataSource
            Return CvLibraryData.GetLibraryDataSource(False)
        End Function

#Region "Library data cache re-initialization handlers"
        Private Shared Sub LibraryDataMgr_DataSourceChanging(ByVal sender As Object, ByVal e As LibraryDataProvider(Of LibraryDataSource).DataSourceChangingEventArgs)
            ' The Using block closes the database once the extra tables are loaded. The licence
            ' filtering that follows works only on the data source.
            Using db As FenviNor.Database = New FenviNor.Database(e.NewDataSource.DatabaseFilePath)
                LibraryDataSourceQuery.LoadAdditionalTables(e.NewDataSource, db)
            End Using
            CvContentLicenceManager.FilterExpiredLicensedRecords(e.NewDataSource)
        End Sub

        Private Shared Sub LibraryDataMgr_DataSourceChanged(ByVal sender As Object, ByVal e As LibraryDataProvider(Of LibraryDataSource).DataSourceChangedEventArgs)
            CvLibraryXmlCache.CleanCacheData()
        End Sub
#End Region 'Library data cache re-initialization handlers
    End Class
End Namespace
