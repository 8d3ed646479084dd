' Removes a video, audio item or image collection from the local library by its integer ID, first
' deleting the files on disk that belong to it and then its database rows. Each method reads the
' related rows through the shared OleDbConnection into short-lived DataSets. It builds each file
' path by joining DataPath, a folder name, the row's ID and a stored extension or filename, then
' clears the file's attributes before deleting it. After the files, three DELETE statements run in
' turn, each opening and closing the same connection, and a Finally block closes it. Last, the
' DirectLibraryDataSource service obtained from the form is asked to remove the record's content,
' with any error there ignored.
Imports System.Data.OleDb
Imports ElvaRia

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements IServiceProvider



#Region "Video Methods"

    ''' <summary>
    ''' Returns False, the Boolean default, unless all three DELETE statements run without an
    ''' exception; failed file deletions never change the result, since they are caught and
    ''' reported. Chapter files are kept under Files, subtitles under Subtitles, resources under
    ''' Resources and the cover image under CoverImages, all beneath DataPath.
    ''' </summary>
    Private Function RemoveVideoByID(ByVal ID As Integer, ByVal videoTitle As String, ByVal cn As OleDbConnection, ByVal db As Database) As Boolean
        'Get a list of chapters associated with this Video

        Dim strSQL1 As String = "SELECT ID, FileExtension FROM CV_VideoChapters WHERE VideoID = " & ID & ";"

        'Get any video resources associated with this Video
        Dim strSQL2 As String = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & ID & ";"
        'Get the cover image file associated with this Video
        Dim strSQL3 As String = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & ID & ";"

        ' An exception from a query or DataSet step here ends all remaining file lookups, but
        ' control still reaches the DELETE block below, so the rows can be removed while some of
        ' their files stay on disk.
        Try

            Dim cmd As OleDbCommand = New OleDbCommand(strSQL1, cn)
            cmd.CommandTimeout = 30
            Dim da As OleDbDataAdapter = New OleDbDataAdapter
            da.SelectCommand = cmd
            Dim ds1 As DataSet = New DataSet()
            ' Fill opens the connection if it is closed and returns it to its earlier state
            ' afterwards, so these reads need no explicit Open.
            da.Fill(ds1, "Chapters")
            Dim tb As DataTable = ds1.Tables("Chapters")
            For Each dr As DataRow In tb.Rows
                Try
                    ' ID and FileExtension are joined with nothing between them, so the stored
                    ' extension must carry its own dot: chapter 42 with ".mp4" gives DataPath &
                    ' "Files\42.mp4".
                    If System.IO.File.Exists(DataPath + "Files\" & dr("ID") & dr("FileExtension")) Then
                        ' File.Delete throws on a read-only file, so the attributes are reset to
                        ' Normal first.
                        System.IO.File.SetAttributes(DataPath + "Files\" & dr("ID") & dr("FileExtension"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Files\" & dr("ID") & dr("FileExtension"))
                    End If

                    'Now delete any subtitles associated with this chapter
                    Dim srt As String = ""
                    ' Subtitles are named by chapter ID alone, so chapter 42 gives
                    ' Subtitles\42.srt; this step is skipped when the chapter file delete above
                    ' throws, because both share one Try.
                    srt = DataPath + "Subtitles\" & dr("ID") & ".srt"
                    If System.IO.File.Exists(srt) Then
                        System.IO.File.SetAttributes(srt, System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(srt)
                    End If
                Catch ex As Exception
                    ' The per-row catch tells the user and moves on to the next chapter instead of
                    ' abandoning the whole removal.
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds1.Dispose()
            da.Dispose()
            ' The DELETE block calls Open on this same connection, and Open throws on a connection
            ' that is already open, so it must be closed before then.
            cmd.Connection.Close()
            cmd.Dispose()

            Dim cmd2 As OleDbCommand = New OleDbCommand(strSQL2, cn)
            cmd2.CommandTimeout = 30
            Dim da2 As OleDbDataAdapter = New OleDbDataAdapter
            da2.SelectCommand = cmd2
            Dim ds2 As DataSet = New DataSet()
            da2.Fill(ds2, "Resources")
            Dim tb2 As DataTable = ds2.Tables("Resources")
            For Each dr As DataRow In tb2.Rows
                Try
                    ' Resource files are stored as the row ID followed by the full original
                    ' filename, so ID 7 with "notes.pdf" becomes Resources\7notes.pdf.
                    If System.IO.File.Exists(DataPath + "Resources\" & dr("ID") & dr("Filename")) Then
                        System.IO.File.SetAttributes(DataPath + "Resources\" & dr("ID") & dr("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Resources\" & dr("ID") & dr("Filename"))
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds2.Dispose()
            da2.Dispose()
            cmd2.Connection.Close()
            cmd2.Dispose()

            Dim cmd3 As OleDbCommand = New OleDbCommand(strSQL3, cn)
            cmd3.CommandTimeout = 30
            Dim da3 As OleDbDataAdapter = New OleDbDataAdapter
            da3.SelectCommand = cmd3
            Dim ds3 As DataSet = New DataSet()
            da3.Fill(ds3, "Images")
            Dim tb3 As DataTable = ds3.Tables("Images")
            ' The query filters on the item's ID, so an ID with no row leaves this loop empty and
            ' no cover file is touched.
            For Each dr As DataRow In tb3.Rows
                Try
                    ' A DBNull value converts to an empty string, so a missing cover name, or one
                    ' of only spaces, is skipped rather than producing a path to the CoverImages
                    ' folder itself.
                    If dr("CoverImageFile").ToString.Trim(" "c) <> "" Then
                        If System.IO.File.Exists(DataPath + "CoverImages\" & dr("CoverImageFile")) Then
                            System.IO.File.SetAttributes(DataPath + "CoverImages\" & dr("CoverImageFile"), System.IO.FileAttributes.Normal)
                            System.IO.File.Delete(DataPath + "CoverImages\" & dr("CoverImageFile"))
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds3.Dispose()
            da3.Dispose()
            cmd3.Connection.Close()
            cmd3.Dispose()

        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The rows are deleted only after the files, because the lookups above need these rows to
        ' find out which files to remove.
        Dim strSQL4 As String = "DELETE FROM CV_Videos WHERE ID = " & ID & ";"

        'Now finally remove all the database records
        Dim strSQL5 As String = "DELETE FROM CV_Resources WHERE VideoID = " & ID & ";"
        Dim strSQL6 As String = "DELETE FROM CV_VideoChapters WHERE VideoID = " & ID & ";"
        ' The statements run in order with no transaction, so if one throws, the ones after it do
        ' not run and earlier deletions stay; in this method the empty catch leaves the failure
        ' unreported and the result False.
        Try
            Dim cmd4 As OleDbCommand = New OleDbCommand(strSQL4, cn)
            cmd4.Connection.Open()
            cmd4.ExecuteNonQuery()
            cmd4.Connection.Close()
            cmd4.Dispose()

            Dim cmd5 As OleDbCommand = New OleDbCommand(strSQL5, cn)
            cmd5.Connection.Open()
            cmd5.ExecuteNonQuery()
            cmd5.Connection.Close()
            cmd5.Dispose()

            Dim cmd6 As OleDbCommand = New OleDbCommand(strSQL6, cn)
            cmd6.Connection.Open()
            cmd6.ExecuteNonQuery()
            cmd6.Connection.Close()
            cmd6.Dispose()
            RemoveVideoByID = True
        Catch ex As Exception

        Finally
            ' Closes the shared connection whether or not the deletes succeeded, so the caller
            ' gets it back closed.
            cn.Close()
        End Try
        Try
            ' Runs after the database work whatever its outcome and passes the Video object type;
            ' any exception, from getting the service or from removing content, is swallowed and
            ' does not affect the result.
            Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)().RemoveRecordContent(ID, FenviNor.ClkPackage.ObjectType.Video)
        Catch ex As Exception

        End Try

    End Function
#End Region

#Region "Audio Methods"

    ''' <summary>
    ''' Follows the same steps as RemoveVideoByID, except that chapter rows come from
    ''' CV_AudioChapters keyed by AudioID, their files sit in the Audio folder, no subtitle files
    ''' are looked for, and a failing DELETE is reported to the user.
    ''' </summary>
    Private Function RemoveAudioByID(ByVal ID As Integer, ByVal videoTitle As String, ByVal cn As OleDbConnection, ByVal db As Database) As Boolean
        'Get a list of chapters associated with this Audio

        Dim strSQL1 As String = "SELECT ID, FileExtension FROM CV_AudioChapters WHERE AudioID = " & ID & ";"

        'Get any resources associated with this Audio
        Dim strSQL2 As String = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & ID & ";"
        'Get the cover image file associated with this Audio
        Dim strSQL3 As String = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & ID & ";"

        ' Resources and the cover image are looked up in CV_Resources and CV_Videos under the same
        ' ID used for videos, so audio items share those tables.
        Try

            Dim cmd As OleDbCommand = New OleDbCommand(strSQL1, cn)
            cmd.CommandTimeout = 30
            Dim da As OleDbDataAdapter = New OleDbDataAdapter
            da.SelectCommand = cmd
            Dim ds1 As DataSet = New DataSet()
            da.Fill(ds1, "Chapters")
            Dim tb As DataTable = ds1.Tables("Chapters")
            For Each dr As DataRow In tb.Rows
                Try
                    ' Chapter 5 with ".mp3" maps to DataPath & "Audio\5.mp3"; as with videos, the
                    ' extension must include the dot.
                    If System.IO.File.Exists(DataPath + "Audio\" & dr("ID") & dr("FileExtension")) Then
                        System.IO.File.SetAttributes(DataPath + "Audio\" & dr("ID") & dr("FileExtension"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Audio\" & dr("ID") & dr("FileExtension"))
                    End If

                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds1.Dispose()
            da.Dispose()
            ' The connection is left closed so the later Open calls in the DELETE block do not
            ' throw.
            cmd.Connection.Close()
            cmd.Dispose()

            Dim cmd2 As OleDbCommand = New OleDbCommand(strSQL2, cn)
            cmd2.CommandTimeout = 30
            Dim da2 As OleDbDataAdapter = New OleDbDataAdapter
            da2.SelectCommand = cmd2
            Dim ds2 As DataSet = New DataSet()
            da2.Fill(ds2, "Resources")
            Dim tb2 As DataTable = ds2.Tables("Resources")
            For Each dr As DataRow In tb2.Rows
                Try
                    If System.IO.File.Exists(DataPath + "Resources\" & dr("ID") & dr("Filename")) Then
                        System.IO.File.SetAttributes(DataPath + "Resources\" & dr("ID") & dr("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Resources\" & dr("ID") & dr("Filename"))
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds2.Dispose()
            da2.Dispose()
            cmd2.Connection.Close()
            cmd2.Dispose()

            Dim cmd3 As OleDbCommand = New OleDbCommand(strSQL3, cn)
            cmd3.CommandTimeout = 30
            Dim da3 As OleDbDataAdapter = New OleDbDataAdapter
            da3.SelectCommand = cmd3
            Dim ds3 As DataSet = New DataSet()
            da3.Fill(ds3, "Images")
            Dim tb3 As DataTable = ds3.Tables("Images")
            For Each dr As DataRow In tb3.Rows
                Try
                    ' Only space characters are trimmed, so a name of only spaces or a DBNull is
                    ' skipped, while other whitespace would still form a path.
                    If dr("CoverImageFile").ToString.Trim(" "c) <> "" Then
                        If System.IO.File.Exists(DataPath + "CoverImages\" & dr("CoverImageFile")) Then
                            System.IO.File.SetAttributes(DataPath + "CoverImages\" & dr("CoverImageFile"), System.IO.FileAttributes.Normal)
                            System.IO.File.Delete(DataPath + "CoverImages\" & dr("CoverImageFile"))
                        End If
                    End If

                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds3.Dispose()
            da3.Dispose()
            cmd3.Connection.Close()
            cmd3.Dispose()

        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The audio item's main row is removed from CV_Videos, then its resources, then its
        ' chapter rows from CV_AudioChapters.
        Dim strSQL4 As String = "DELETE FROM CV_Videos WHERE ID = " & ID & ";"

        'Now finally remove all the database records
        Dim strSQL5 As String = "DELETE FROM CV_Resources WHERE VideoID = " & ID & ";"
        Dim strSQL6 As String = "DELETE FROM CV_AudioChapters WHERE AudioID = " & ID & ";"
        Try
            Dim cmd4 As OleDbCommand = New OleDbCommand(strSQL4, cn)
            cmd4.Connection.Open()
            cmd4.ExecuteNonQuery()
            cmd4.Connection.Close()
            cmd4.Dispose()

            Dim cmd5 As OleDbCommand = New OleDbCommand(strSQL5, cn)
            cmd5.Connection.Open()
            cmd5.ExecuteNonQuery()
            cmd5.Connection.Close()
            cmd5.Dispose()

            Dim cmd6 As OleDbCommand = New OleDbCommand(strSQL6, cn)
            cmd6.Connection.Open()
            cmd6.ExecuteNonQuery()
            cmd6.Connection.Close()
            cmd6.Dispose()
            RemoveAudioByID = True
        Catch ex As Exception
            ' Unlike the video method, a failed DELETE is shown to the user; the result stays
            ' False and the Finally still closes the connection.
            MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
            cn.Close()
        End Try
        Try
            ' Content removal is asked for with the Audio object type even when the deletes above
            ' failed, and its errors are ignored.
            Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)().RemoveRecordContent(ID, FenviNor.ClkPackage.ObjectType.Audio)
        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Image Methods"

    ''' <summary>
    ''' Image collections have no cover image step: only the image files listed in CV_ImageFiles,
    ''' keyed by ImageID, and any resources are deleted from disk before the rows are removed.
    ''' </summary>
    Private Function RemoveImageCollectionByID(ByVal ID As Integer, ByVal videoTitle As String, ByVal cn As OleDbConnection, ByVal db As Database) As Boolean
        'Get a list of image files associated with this collection

        Dim strSQL1 As String = "SELECT ID, FileExtension FROM CV_ImageFiles WHERE ImageID = " & ID & ";"

        'Get any resources associated with this collection
        Dim strSQL2 As String = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & ID & ";"

        Try

            Dim cmd As OleDbCommand = New OleDbCommand(strSQL1, cn)
            cmd.CommandTimeout = 30
            Dim da As OleDbDataAdapter = New OleDbDataAdapter
            da.SelectCommand = cmd
            Dim ds1 As DataSet = New DataSet()
            da.Fill(ds1, "Chapters")
            Dim tb As DataTable = ds1.Tables("Chapters")
            For Each dr As DataRow In tb.Rows
                Try
                    ' Image file 12 with ".jpg" gives DataPath & "Images\12.jpg".
                    If System.IO.File.Exists(DataPath + "Images\" & dr("ID") & dr("FileExtension")) Then
                        System.IO.File.SetAttributes(DataPath + "Images\" & dr("ID") & dr("FileExtension"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Images\" & dr("ID") & dr("FileExtension"))
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds1.Dispose()
            da.Dispose()
            ' Closing here keeps the connection shut before the DELETE block opens it explicitly.
            cmd.Connection.Close()
            cmd.Dispose()

            Dim cmd2 As OleDbCommand = New OleDbCommand(strSQL2, cn)
            cmd2.CommandTimeout = 30
            Dim da2 As OleDbDataAdapter = New OleDbDataAdapter
            da2.SelectCommand = cmd2
            Dim ds2 As DataSet = New DataSet()
            da2.Fill(ds2, "Resources")
            Dim tb2 As DataTable = ds2.Tables("Resources")
            For Each dr As DataRow In tb2.Rows
                Try
                    ' Resource paths are built the same way as for videos and audio, as ID
                    ' followed by the stored filename.
                    If System.IO.File.Exists(DataPath + "Resources\" & dr("ID") & dr("Filename")) Then
                        System.IO.File.SetAttributes(DataPath + "Resources\" & dr("ID") & dr("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath + "Resources\" & dr("ID") & dr("Filename"))
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            ds2.Dispose()
            da2.Dispose()
            cmd2.Connection.Close()
            cmd2.Dispose()

        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The collection's own row is also deleted from CV_Videos, so image collections share that
        ' table with videos and audio items.
        Dim strSQL3 As String = "DELETE FROM CV_Videos WHERE ID = " & ID & ";"

        'Now finally remove all the database records
        Dim strSQL4 As String = "DELETE FROM CV_Resources WHERE VideoID = " & ID & ";"
        Dim strSQL5 As String = "DELETE FROM CV_ImageFiles WHERE ImageID = " & ID & ";"
        ' Same ordered, non-transactional sequence as the other methods; here cmd4, cmd5 and cmd6
        ' run strSQL3, strSQL4 and strSQL5, and the result becomes True only after all three.
        Try
            Dim cmd4 As OleDbCommand = New OleDbCommand(strSQL3, cn)
            cmd4.Connection.Open()
            cmd4.ExecuteNonQuery()
            cmd4.Connection.Close()
            cmd4.Dispose()

            Dim cmd5 As OleDbCommand = New OleDbCommand(strSQL4, cn)
            cmd5.Connection.Open()
            cmd5.ExecuteNonQuery()
            cmd5.Connection.Close()
            cmd5.Dispose()

            Dim cmd6 As OleDbCommand = New OleDbCommand(strSQL5, cn)
            cmd6.Connection.Open()
            cmd6.ExecuteNonQuery()
            cmd6.Connection.Close()
            cmd6.Dispose()
            RemoveImageCollectionByID = True
        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
            ' Closes the shared connection on both the success and failure paths.
            cn.Close()
        End Try
        Try
            ' Uses the ImageCollection object type; as in the other methods, any exception here is
            ' swallowed after the connection has been closed.
            Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)().RemoveRecordContent(ID, FenviNor.ClkPackage.ObjectType.ImageCollection)
        Catch ex As Exception

        End Try
    End Function

#End Region

End Class
