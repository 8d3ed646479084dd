''' <summary>
''' The type for binary request 
''' </summary>
''' <remarks></remarks>
Enum BinaryRequests
    ''' <summary>
    ''' Values equal the SVC_REQUEST_*_BINARY_CMD constants and must stay in step with them.
    ''' </summary>
    VideoChapter = 1 'chapter binary request
    AudioChapter = 25 'audio binary 
    ImageFile = 26 'image file request
    LearningObjectFile = 27 'learning object file request
    ResourceFile = 3 'resource file request
End Enum
