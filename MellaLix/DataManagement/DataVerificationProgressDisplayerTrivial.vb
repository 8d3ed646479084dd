' Holds data-verification progress values without displaying them. Every member is an
' auto-property with no logic, so each value is stored as given and can be read back unchanged.
' Verification code can report progress through IDataVerificationProgressDisplayer with this class
' in place, and nothing is shown.
Namespace DataManagement
Friend Class DataVerificationProgressDisplayerTrivial
    Implements IDataVerificationProgressDisplayer

    ''' <summary>
    ''' Message and Progress implement IProgressDisplayer members. The class declares only
    ''' IDataVerificationProgressDisplayer, so that interface must inherit IProgressDisplayer for
    ''' these clauses to compile.
    ''' </summary>
    Public Property Message As String Implements IProgressDisplayer.Message
    ''' <summary>
    ''' ExistingDataSize is a Double, unlike the Integer counts, so it can hold a fractional size.
    ''' </summary>
    Public Property ExistingDataSize As Double Implements IDataVerificationProgressDisplayer.ExistingDataSize
    ''' <summary>
    ''' Each NumberOfExisting count pairs with a TotalNumberOf count below. The class never compares
    ''' a pair, so nothing keeps an existing count at or below its total.
    ''' </summary>
    Public Property NumberOfExistingAudioChapters As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingAudioChapters
    Public Property NumberOfExistingCoverImageFiles As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingCoverImageFiles
    Public Property NumberOfExistingImageCollectionFiles As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingImageCollectionFiles
    Public Property NumberOfExistingLearningObjects As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingLearningObjects
    Public Property NumberOfExistingResourceFiles As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingResourceFiles
    Public Property NumberOfExistingSubtitleFiles As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingSubtitleFiles
    Public Property NumberOfExistingVideoChapters As Integer Implements IDataVerificationProgressDisplayer.NumberOfExistingVideoChapters
    ''' <summary>
    ''' Progress is stored exactly as assigned: a negative value or one past any expected maximum is
    ''' neither rejected nor clamped.
    ''' </summary>
    Public Property Progress As Integer Implements IProgressDisplayer.Progress
    Public Property TotalNumberOfAudioChapters As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfAudioChapters
    Public Property TotalNumberOfCoverImageFiles As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfCoverImageFiles
    Public Property TotalNumberOfImageCollectionFiles As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfImageCollectionFiles
    Public Property TotalNumberOfLearningObjects As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfLearningObjects
    Public Property TotalNumberOfResourceFiles As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfResourceFiles
    Public Property TotalNumberOfSubtitleFiles As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfSubtitleFiles
    Public Property TotalNumberOfVideoChapters As Integer Implements IDataVerificationProgressDisplayer.TotalNumberOfVideoChapters
End Class
End Namespace
