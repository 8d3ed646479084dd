''' <summary>
''' Holds what was probed from one video file on disk: its path, extension, duration, size and
''' whether it is an H.264 MP4. All of these are plain get/set properties with no checks.
''' </summary>
Public Class ExternalVideoFile
    Private _fullFilePath As String
    Private _fileExtension As String
    Private _videoDuration As Integer
    Private _fileSize As Long
    Private _isH264Encoded As Boolean

    Property FullFilePath() As String
        Get
            Return Me._fullFilePath
        End Get
        Set(ByVal value As String)
            Me._fullFilePath = value
        End Set
    End Property

    Property FileExtension() As String
        Get
            Return Me._fileExtension
        End Get
        Set(ByVal value As String)
            Me._fileExtension = value
        End Set
    End Property

    ''' <summary>
    ''' ImportVideo treats this value as seconds, passing it to TimeSpan.FromSeconds and copying it
    ''' into a chapter's Duration.
    ''' </summary>
    Property VideoDuration() As Integer
        Get
            Return Me._videoDuration
        End Get
        Set(ByVal value As Integer)
            Me._videoDuration = value
        End Set
    End Property

    Property FileSize() As Long
        Get
            Return Me._fileSize
        End Get
        Set(ByVal value As Long)
            Me._fileSize = value
        End Set
    End Property

    ''' <summary>
    ''' The property is typed Long over a Boolean field, so a stored True reads back as -1.
    ''' VideoImporterToCLK's AndAlso test treats any nonzero value as True.
    ''' </summary>
    Property H264Encoded() As Long
        Get
            Return Me._isH264Encoded
        End Get
        Set(ByVal value As Long)
            Me._isH264Encoded = value
        End Set
    End Property
End Class
