' Builds a direct online-service data source whose binary, database and local cache paths all come
' from the library info held in CvSyncState.
Imports ElvaRia.Data.Local

Namespace Controller.DatabaseAccess
Friend Class CvLibraryData

    Public Shared Function GetLibraryOnlineServiceDataSource(ByVal parentProvider As IServiceProvider) As DirectLibraryOnlineServiceDataSource
        Dim libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
        Dim folder As New DirectLibraryOnlineServiceDataSource(parentProvider)
        folder.BinaryDirPath = libInfo.BinaryDataPath
        folder.DatabaseFilePath = libInfo.DatabasePath
        folder.LocalCacheDirPath = libInfo.LocalCacheDataPath
        Return folder
    End Function

End Class
End Namespace
