Imports ElvaRia.Upload.Components
Imports FenviNor

''' <summary>
''' Server paths, user and licence, set up by CvSyncState.InitializeLibraryInfo.
''' </summary>
Friend Interface ILibraryServerInfo

    Property DatabasePath As String

    Property BinaryDataPath As String

 ''' <summary>
 ''' Never left empty when a binary path is known, because it falls back to BinaryDataPath.
 ''' </summary>
 Property LocalCacheDataPath As String

 Property HomeUser As CvHomeUser

    Property Licence As CvLicense

    ''' <summary>
    ''' HomeStatus bits of a record: shared with Home, resource checksums known, category deleted.
    ''' </summary>
    ReadOnly Property RecordHomeBitMaskIsActive As Integer
    ReadOnly Property RecordHomeBitMaskIsResourceChecksumAvailable As Integer
    ReadOnly Property RecordHomeBitMaskIsCategoryDeleted As Integer

End Interface
