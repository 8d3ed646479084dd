''' <summary>
''' Values every class of the program reads without naming LibraryMain: the library database
''' path, the content types the library supports, and the constants of the library tables.
''' </summary>
Public Module common

    ''' <summary>Bytes per KB, for the sizes stored in the library tables.</summary>
    Public Const Div_Kb As Integer = 1024

    Public ReadOnly Property LibraryDatabasePath As String
        Get
            Return LibraryMain.LibraryDatabasePath
        End Get
    End Property

    Public ReadOnly Property supportAudio As Boolean
        Get
            Return LibraryMain.supportAudio
        End Get
    End Property

    Public ReadOnly Property supportImageCollections As Boolean
        Get
            Return LibraryMain.supportImageCollections
        End Get
    End Property

    Public ReadOnly Property supportLearningObjects As Boolean
        Get
            Return LibraryMain.supportLearningObjects
        End Get
    End Property

    ''' <summary>Error numbers shown (negated) in the file copy messages.</summary>
    Public Enum IOExceptionErrorCode
        GenericError = 1600
    End Enum

    ''' <summary>Image indexes of the library tree's node types.</summary>
    Public Enum ClbTvItemType
        Video = 0
        CategoryContainer = 1
        Folder = 2
        Audio = 3
        Podcast = 4
        ImageCollection = 5
        LearningObject = 6
    End Enum

    ''' <summary>Names of the library tables.</summary>
    Public NotInheritable Class LibraryMainDb
        Public Const tnVideos As String = "CV_Videos"
        Public Const tnAudioChapters As String = "CV_AudioChapters"
        Public Const tnResources As String = "CV_Resources"
    End Class

    ''' <summary>Formats of the library tree's node keys (contentNodeList).</summary>
    Public NotInheritable Class SharedConstantResources
        ''' <summary>Record nodes: object type name and record ID, e.g. "Video_12" (categories use "Category_{0}").</summary>
        Public Const LIBRARY_TREE_LEAF_NODE_KEY_FORMAT As String = "{0}_{1}"
    End Class

    ''' <summary>Result codes of the network share calls (NetApi32 / Win32_Share).</summary>
    Public NotInheritable Class NetApi32
        Public Const NERR_Success As Integer = 0
    End Class

End Module
