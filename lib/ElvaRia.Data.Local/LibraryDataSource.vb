Imports FenviNor

Namespace ElvaRia.Data.Local

    ''' <summary>
    ''' The library database loaded into the typed DataSet RawData (see CvdbReaderFromDataSet;
    ''' LibraryDataProvider loads it), with the lists of library items read from it, each keyed by
    ''' item ID and limited to the records given.
    ''' </summary>
    Public Class LibraryDataSource
        Inherits CvdbReaderFromDataSet

        Public Function GetAudioChapterList(Of TRecord As ICvdbRecord, TAudio As {ClkPackage.Audio, New})(ByVal records As Dictionary(Of Integer, TRecord)) As Dictionary(Of Integer, TAudio)
            Return ToItemList(Of TAudio)(From row In RawData.CV_AudioChapters Where records.ContainsKey(row.AudioID) Select CvdbReader.TransformAudioChapterInfo(Of TAudio)(row))
        End Function

        Public Function GetImageFileList(Of TRecord As ICvdbRecord, TImage As {ClkPackage.Image, New})(ByVal records As Dictionary(Of Integer, TRecord)) As Dictionary(Of Integer, TImage)
            Return ToItemList(Of TImage)(From row In RawData.CV_ImageFiles Where records.ContainsKey(row.ImageID) Select CvdbReader.TransformImageCollectionInfo(Of TImage)(row))
        End Function

        Public Function GetLearningObjectList(Of TRecord As ICvdbRecord, TLearningObject As {ClkPackage.LearningObject, New})(ByVal records As Dictionary(Of Integer, TRecord)) As Dictionary(Of Integer, TLearningObject)
            Return ToItemList(Of TLearningObject)(From row In RawData.CV_LearningObjectFiles Where records.ContainsKey(row.LearningObjectID) Select CvdbReader.TransformLearningObjectInfo(Of TLearningObject)(row))
        End Function

        Public Function GetVideoChapterList(Of TRecord As ICvdbRecord, TChapter As {ClkPackage.Chapter, New})(ByVal records As Dictionary(Of Integer, TRecord)) As Dictionary(Of Integer, TChapter)
            Return ToItemList(Of TChapter)(From row In RawData.CV_VideoChapters Where records.ContainsKey(row.VideoID) Select CvdbReader.TransformVideoChapterInfo(Of TChapter)(row))
        End Function

        Public Function GetLessonList(Of TLesson As {CvLesson, New})() As Dictionary(Of Integer, TLesson)
            Dim result As New Dictionary(Of Integer, TLesson)
            For Each row In RawData.CV_Lessons
                Dim lesson = CvdbReader.TransformLessonInfo(Of TLesson)(row)
                If lesson IsNot Nothing AndAlso Not result.ContainsKey(lesson.ID) Then result.Add(lesson.ID, lesson)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Rows the transform turns down are left out; a repeated ID keeps the first row.
        ''' </summary>
        Private Shared Function ToItemList(Of TItem As ClkPackage.AttachedFile)(ByVal items As IEnumerable(Of TItem)) As Dictionary(Of Integer, TItem)
            Dim result As New Dictionary(Of Integer, TItem)
            For Each item In items
                If item IsNot Nothing AndAlso Not result.ContainsKey(item.ID) Then result.Add(item.ID, item)
            Next
            Return result
        End Function

    End Class

End Namespace
