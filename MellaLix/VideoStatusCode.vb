''' <summary>
''' Result codes for video file checks: negative values report errors, zero reports none, and
''' positive values classify imported files by type against existing chapters.
''' </summary>
Public Enum VideoStatusCode
    InvalidNonMP4Files = -6
    InvalidMP4Files = -5
    NotMatchedWithExistingNonMP4Chapters = -4
    MixedFileTypeForExistingChapters = -3
    MixedFileTypeForImportingFiles = -2
    Exception = -1
    NoError = 0
    MatchedWithExistingNonMP4Chapters = 1
    MatchedWithExistingMP4Chapters = 2
    NotMatchedWithExistingMP4Chapters = 3
    NewMP4ImportingFiles = 4
    NewNonMP4ImportingFiles = 5
    NewMixedTypeImportingFiles = 6
    MixedTypeImportingFilesWithExistingMP4Chapters = 7
    NewNonH264ImportingMP4Files = 8
    NonH264AddingToExistingMP4Chapters = 9
End Enum
