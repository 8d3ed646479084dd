' Binds the library data provider to CvLibraryDataSource; its data-source-changing override only
' passes the event on to the base class.
Imports ElvaRia.Data.Local

Namespace Controller.DatabaseAccess
Friend Class CvLibraryDataProvider
    Inherits ElvaRia.Data.Local.LibraryDataProvider(Of CvLibraryDataSource)

    Protected Overrides Sub OnDataSourceChanging(ByVal e As DataSourceChangingEventArgs)
        MyBase.OnDataSourceChanging(e)
    End Sub

End Class
End Namespace
