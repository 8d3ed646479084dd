' Extends the message-and-progress contract with paired counters, a total and an existing count,
' for learning objects and each file or chapter kind, plus the existing data size.
Namespace DataManagement
Interface IDataVerificationProgressDisplayer : Inherits IProgressDisplayer
    Property TotalNumberOfLearningObjects() As Integer
    Property TotalNumberOfImageCollectionFiles() As Integer
    Property TotalNumberOfVideoChapters() As Integer
    Property TotalNumberOfAudioChapters() As Integer
    Property TotalNumberOfSubtitleFiles() As Integer
    Property TotalNumberOfResourceFiles() As Integer
    Property TotalNumberOfCoverImageFiles() As Integer

    Property NumberOfExistingLearningObjects() As Integer
    Property NumberOfExistingImageCollectionFiles() As Integer
    Property NumberOfExistingVideoChapters() As Integer
    Property NumberOfExistingAudioChapters() As Integer
    Property NumberOfExistingSubtitleFiles() As Integer
    Property NumberOfExistingResourceFiles() As Integer
    Property NumberOfExistingCoverImageFiles() As Integer

    ''' <summary>
    ''' A Double holds byte totals beyond the Integer range used by the counters.
    ''' </summary>
    Property ExistingDataSize() As Double ' as File.Length
End Interface
End Namespace
