' Holds one file attached to a record: its identity, position, title, extension, checksum and
' whether it was found on disk.
Namespace DataManagement

Friend Class CvdvAttachedFile

    Public Property Parent As CvdvRecord
    Public Property ID As Integer
    Public Property Number As Integer
    Public Property Title As String
    Public Property FileExtension As String
    Public Property Checksum As String
    Public Property Exists As Boolean

End Class

End Namespace
