' Moves subtitle files for a video's chapters into the data folder's Subtitles directory, naming
' each by chapter id, and flags those chapters as having subtitles. Chapter ids are read first,
' then paired with the given files by position.
Imports System.IO

Public Class SrtUploader

    Sub Run(ByVal dbPath As String, ByVal videoID As Integer, ByVal chapterFiles() As String, ByVal dataPath As String)
        Dim db As New Database(dbPath)
        Dim cn As IDbConnection = db.getConnection()
        Dim c As IDbCommand = cn.CreateCommand()

        Dim chapterIds As New ArrayList
        Try
            cn.Open()
            c.CommandText = String.Format("select id from CV_VideoChapters where VideoID = {0}", videoID)
            Dim r As IDataReader = c.ExecuteReader()
            While r.Read()
                chapterIds.Add(r.GetInt32(0))
            End While
            r.Dispose()

            Dim i As Integer
            ' File i pairs with the i-th id from the query; missing or empty files are skipped,
            ' leaving that chapter's flag unchanged.
            For i = 0 To chapterFiles.Length - 1 Step 1

                Dim srtPath As String = chapterFiles(i)
                Dim srtFile As FileInfo = New FileInfo(srtPath)
                If srtFile.Exists AndAlso srtFile.Length > 0 Then

                    Dim fileName As String = String.Format("{0}Subtitles\{1}.srt", dataPath, chapterIds(i))
                    ' File.Move throws if the destination exists, so any earlier subtitle is
                    ' deleted first.
                    If File.Exists(fileName) Then
                        File.Delete(fileName)
                    End If
                    File.Move(srtPath, fileName)
                    c.CommandText = String.Format("update CV_VideoChapters set subtitleAvailable = 1 where id = {0}", chapterIds(i))
                    c.ExecuteNonQuery()
                End If
            Next

            cn.Close()
        Finally
            cn.Dispose()
        End Try

    End Sub

End Class
