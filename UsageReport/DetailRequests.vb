''' <summary>
''' The request type for CvTransferCmd with Stream
''' </summary>
''' <remarks></remarks>
Enum DetailRequests
    ''' <summary>
    ''' Values equal the SVC_REQUEST_*_DETAILS_CMD constants, for example Lesson = 6. Change both
    ''' sides together.
    ''' </summary>
    Video = 2 'video details request
    Audio = 22 'audio details request
    ImageCollection = 23 'ImageCollection details request
    LearningObject = 24 'learning object details request
    Lesson = 6 'lesson details request
End Enum
