' Holds one cached XML file's path, last access time and raw bytes.
Namespace Data
    Friend Class CvCachedXmlData
        Public Property FilePath As String
        Public Property LastAccessTime As DateTime
        Public Property Data As Byte()
    End Class
End Namespace
