''' <summary>
''' Exposes the directory containing the base class's database file, set once by the shared
''' constructor before first use.
''' </summary>
Class CvLibraryInfo

    Inherits ElvaRia.Data.Local.LibraryInfo

    Public Shared Property DatabaseDirPath As String

    Shared Sub New()
        DatabaseDirPath = System.IO.Path.GetDirectoryName(ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath)
    End Sub

End Class
