Imports ElvaRia.Data.Local

Friend Class CvLibraryData
    Private Shared libraryDataMgr As LibraryDataProvider(Of LibraryDataSource)

    ''' <summary>
    ''' Runs once per application domain before first use, so every caller shares one provider
    ''' and its timeout.
    ''' </summary>
    Shared Sub New()
        libraryDataMgr = New LibraryDataProvider(Of LibraryDataSource)
        ' change to 20s , the member have too much data to load. 
        libraryDataMgr.LoadTimeout = 20000
    End Sub

    ''' <summary>
    ''' Get LibraryDataSource
    ''' </summary>
    ''' <param name="getLatestVersion">Determine trying to load latest version of data which is saved in remote server or not.</param>
    <Obsolete("using too much time to load.")> _
    Public Shared Function GetLibraryDataSource(getLatestVersion As Boolean) As LibraryDataSource
        Return libraryDataMgr.GetLibraryDataSource(getLatestVersion)
    End Function

    ''' <summary>
    ''' Get LibraryDataSource
    ''' </summary>
    <Obsolete("using too much time to load.")> _
    Public Shared Function GetLibraryDataSource() As LibraryDataSource
        ' Defaults to the local copy rather than the latest remote version.
        Return GetLibraryDataSource(False)
    End Function

    ''' <summary>
    ''' Returns that shared instance, so changing its settings affects every caller.
    ''' </summary>
    Public Shared ReadOnly Property LibraryDataProvider() As LibraryDataProvider(Of LibraryDataSource)
        Get
            Return libraryDataMgr
        End Get
    End Property

End Class
