''' <summary>
''' Receives backup progress for display: a status line, an overall progress number and the required
''' space in gigabytes. For each of eight item kinds it takes three counts: the total found, how
''' many need backing up, and how many have been processed so far. The kinds are video chapters,
''' audio chapters, image collection files, learning objects, resource files, cover images, subtitle
''' files and local cache items. Implementers decide how these appear. Every value is an Integer
''' except the space, which is a Long.
''' </summary>
Public Interface IBackupProgressDisplayer
    Sub SetStatusText(ByVal status As String)
    Sub SetProgress(ByVal number As Integer)
    Sub SetSpaceRequiredInGB(ByVal number As Long)
    Sub SetTotalNumberOfVideoChapters(ByVal number As Integer)
    Sub SetTotalNumberOfAudioChapters(ByVal number As Integer)
    Sub SetTotalNumberOfImageCollectionFiles(ByVal number As Integer)
    Sub SetTotalNumberOfLearningObjects(ByVal number As Integer)
    Sub SetTotalNumberOfResourceFiles(ByVal number As Integer)
    Sub SetTotalNumberOfCoverImages(ByVal number As Integer)
    Sub SetTotalNumberOfSubtitleFiles(ByVal number As Integer)
    Sub SetTotalNumberOfLocalCacheFiles(ByVal number As Integer)
    Sub SetNumberOfVideoChaptersToBackup(ByVal number As Integer)
    Sub SetNumberOfAudioChaptersToBackup(ByVal number As Integer)
    Sub SetNumberOfImageCollectionFilesToBackup(ByVal number As Integer)
    Sub SetNumberOfLearningObjectsToBackup(ByVal number As Integer)
    Sub SetNumberOfResourceFilesToBackup(ByVal number As Integer)
    Sub SetNumberOfCoverImagesToBackup(ByVal number As Integer)
    Sub SetNumberOfSubtitleFilesToBackup(ByVal number As Integer)
    Sub SetNumberOfLocalCacheChaptersToBackup(ByVal number As Integer)
    Sub SetNumberOfVideoChaptersProcessed(ByVal number As Integer)
    Sub SetNumberOfAudioChaptersProcessed(ByVal number As Integer)
    Sub SetNumberOfImageCollectionFilesProcessed(ByVal number As Integer)
    Sub SetNumberOfLearningObjectsProcessed(ByVal number As Integer)
    Sub SetNumberOfResourceFilesProcessed(ByVal number As Integer)
    Sub SetNumberOfCoverImagesProcessed(ByVal number As Integer)
    Sub SetNumberOfSubtitleFilesProcessed(ByVal number As Integer)
    Sub SetNumberOfLocalCacheFilesProcessed(ByVal number As Integer)
End Interface
