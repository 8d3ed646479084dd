Imports ElvaRia.Data.Local
Imports FenviNor
Imports FenviNor.ClkPackage

Namespace Data

    ''' <summary>
    ''' CV_LessonContent.Type: what ContentID of a lesson entry points at.
    ''' </summary>
    Friend Enum LessonContentTypeEnum
        Video = 1
        Resource = 2
        Audio = 3
        MultimediaImage = 4
        LearningObject = 5
        Podcast = 6
    End Enum

    ''' <summary>
    ''' Single items and ID lists read from the cached library DataSet (LibraryDataSource.RawData).
    ''' A getter returns Nothing when no row has the ID.
    ''' </summary>
    Friend Module LibraryDataSourceGetData

        Public Function GetAllRecords(Of T As {ICvdbRecord, New})(ByVal datasource As LibraryDataSource) As List(Of T)
            Return datasource.GetRecordMainInfo(Of T)(datasource.RawData.CV_Videos)
        End Function

        Public Function GetRecord(Of T As {ICvdbRecord, New})(ByVal datasource As LibraryDataSource, ByVal recordID As Integer) As T
            Dim record As New T
            If datasource.LoadRecordMainInfo(recordID, record) Then
                Return record
            End If
            Return Nothing
        End Function

        Public Function GetVideoChapter(Of T As {Chapter, New})(ByVal datasource As LibraryDataSource, ByVal chapterID As Integer) As T
            Dim row = datasource.RawData.CV_VideoChapters.FirstOrDefault(Function(r) r.ID = chapterID)
            Return If(row Is Nothing, Nothing, CvdbReader.TransformVideoChapterInfo(Of T)(row))
        End Function

        Public Function GetAudioChapter(Of T As {Audio, New})(ByVal datasource As LibraryDataSource, ByVal audioID As Integer) As T
            Dim row = datasource.RawData.CV_AudioChapters.FirstOrDefault(Function(r) r.ID = audioID)
            Return If(row Is Nothing, Nothing, CvdbReader.TransformAudioChapterInfo(Of T)(row))
        End Function

        Public Function GetImageFile(Of T As {Image, New})(ByVal datasource As LibraryDataSource, ByVal imageID As Integer) As T
            Dim row = datasource.RawData.CV_ImageFiles.FirstOrDefault(Function(r) r.ID = imageID)
            Return If(row Is Nothing, Nothing, CvdbReader.TransformImageCollectionInfo(Of T)(row))
        End Function

        Public Function GetResourceFile(Of T As {Resource, New})(ByVal datasource As LibraryDataSource, ByVal resourceID As Integer) As T
            Dim row = datasource.RawData.CV_Resources.FirstOrDefault(Function(r) r.ID = resourceID)
            Return If(row Is Nothing, Nothing, CvdbReader.TransformResourceInfo(Of T)(row))
        End Function

        Public Function GetLessonDetails(Of T As {CvLesson, New})(ByVal datasource As LibraryDataSource, ByVal lessonID As Integer) As T
            Dim row = datasource.RawData.CV_Lessons.FirstOrDefault(Function(r) r.LessonID = lessonID)
            Return If(row Is Nothing, Nothing, CvdbReader.TransformLessonInfo(Of T)(row))
        End Function

        ''' <summary>
        ''' IDs of the records of objectType whose resources the lesson lists under contentType
        ''' (CV_LessonContent.ContentID = CV_Resources.ID, CV_Resources.VideoID = record).
        ''' </summary>
        Public Function GetLessonResourceRecordIDList(ByVal datasource As LibraryDataSource, ByVal lessonID As Integer, ByVal contentType As Integer, ByVal objectType As ObjectType) As List(Of Integer)
            With datasource.RawData
                Return (From content In .CV_LessonContent Where content.LessonID = lessonID AndAlso content.Type = contentType
                        Join resource In .CV_Resources On content.ContentID Equals resource.ID
                        Join record In .CV_Videos On resource.VideoID Equals record.ID
                        Where record.ObjectTypeID = objectType
                        Select record.ID).ToList()
            End With
        End Function

        ''' <summary>
        ''' IDs of the records of objectType whose chapters, episodes or files the lesson lists directly.
        ''' </summary>
        Public Function GetLessonChildRecordIDList(ByVal datasource As LibraryDataSource, ByVal lessonID As Integer, ByVal objectType As ObjectType) As List(Of Integer)
            With datasource.RawData
                Dim contentIDs As IEnumerable(Of Integer)
                Dim parents As IEnumerable(Of KeyValuePair(Of Integer, Integer))
                Select Case objectType
                    Case ObjectType.Audio
                        contentIDs = GetLessonContentIDs(datasource, lessonID, LessonContentTypeEnum.Audio)
                        parents = From r In .CV_AudioChapters Select New KeyValuePair(Of Integer, Integer)(r.ID, r.AudioID)
                    Case ObjectType.ImageCollection
                        contentIDs = GetLessonContentIDs(datasource, lessonID, LessonContentTypeEnum.MultimediaImage)
                        parents = From r In .CV_ImageFiles Select New KeyValuePair(Of Integer, Integer)(r.ID, r.ImageID)
                    Case ObjectType.LearningObject
                        contentIDs = GetLessonContentIDs(datasource, lessonID, LessonContentTypeEnum.LearningObject)
                        parents = From r In .CV_LearningObjectFiles Select New KeyValuePair(Of Integer, Integer)(r.ID, r.LearningObjectID)
                    Case ObjectType.Podcast
                        contentIDs = GetLessonContentIDs(datasource, lessonID, LessonContentTypeEnum.Podcast)
                        parents = From r In .CV_PodcastEpisodes Select New KeyValuePair(Of Integer, Integer)(r.ID, r.VideoID)
                    Case Else
                        contentIDs = GetLessonContentIDs(datasource, lessonID, LessonContentTypeEnum.Video)
                        parents = From r In .CV_VideoChapters Select New KeyValuePair(Of Integer, Integer)(r.ID, r.VideoID)
                End Select

                Return (From contentID In contentIDs
                        Join child In parents On contentID Equals child.Key
                        Join record In .CV_Videos On child.Value Equals record.ID
                        Select record.ID).ToList()
            End With
        End Function

        Private Function GetLessonContentIDs(ByVal datasource As LibraryDataSource, ByVal lessonID As Integer, ByVal contentType As LessonContentTypeEnum) As IEnumerable(Of Integer)
            Return From content In datasource.RawData.CV_LessonContent Where content.LessonID = lessonID AndAlso content.Type = contentType Select content.ContentID
        End Function

        ''' <summary>
        ''' The video records that are synchronized and uploaded (HomeStatus bits 1 and 4; with the
        ''' wireless generator also those cached, bit 32), as table CV_Videos of a new DataSet: the
        ''' cached-data form of CvVideoDetailsAdapter.GetVideosWithLink.
        ''' </summary>
        Public Function GetVideosWithLink(ByVal datasource As LibraryDataSource) As DataSet
            Dim hasBits = Function(status As Integer, bits As Integer) (status And bits) = bits
            Dim wireless As Boolean = ElvaRia.Settings.Default.EnableWirelessGenerator
            Dim rows = (From r In datasource.RawData.CV_Videos
                        Where r.ObjectTypeID = ObjectType.Video AndAlso
                              (hasBits(r.HomeStatus, CvDbConstants.HomeStatus.Synchronized Or CvDbConstants.HomeStatus.Uploaded) OrElse (wireless AndAlso hasBits(r.HomeStatus, CvDbConstants.HomeStatus.Cached)))
                        Select r).ToArray()

            Dim result As New DataSet()
            result.Tables.Add(datasource.RawData.CV_Videos.Clone())
            For Each row In rows
                result.Tables(0).ImportRow(row)
            Next
            Return result
        End Function

    End Module

End Namespace
