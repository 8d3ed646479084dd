Imports System.IO

Partial  Public Class AVISplitter

    Private firstStream As String
    Private startInput As String
    Private endInput As String
    Private totalFrames As String
    Private aviFileTextBox As String
    Private keyFrameLabel As String
    Private outputFileTextBox As String
    Private location As String
    Private owner As VideoEditFormForDrDivX
    Private idx1IndexPosition As Long
    Private noAudio As Boolean = False
    Private audioInitialisation As Byte()

    Public Sub New(ByVal loc As String, ByVal owner As VideoEditFormForDrDivX)

        location = loc
        idx1IndexPosition = 0
        Me.owner = owner

    End Sub

    Public Function SplitMovie(ByVal times As ArrayList, ByVal filename As String, ByVal timePerFrame As Double) As String()
        Dim ChapterCount As Integer = 1
        Dim FileCount As Integer = 0

        Dim NewVideoFiles As String()
        ' Four progress steps per chapter, so 5 time points give 4 chapters and 16 steps.
        Dim TotalSteps As Integer = (times.Count - 1) * 4

        Dim finalFiles As New ArrayList

        aviFileTextBox = filename
        Dim rand As Integer = CType(Rnd() * 100000, Integer)
        Try


            ' N time points give N-1 chapters; chapter i runs from times(i-1) to times(i) and is
            ' kept only if list item i-1 is ticked.
            Do While ChapterCount < times.Count

                ' Set before the split call and reused below, so the kept or deleted path matches
                ' this chapter.
                outputFileTextBox = location & "\" & System.IO.Path.GetFileNameWithoutExtension(filename) & "Chapter" & ChapterCount & "-" & rand & ".avi"
                If owner.ListViewChapterSplitTimes.Items(ChapterCount - 1).Checked = True Then
                    SplitMovieAt(CDbl(times(ChapterCount - 1).ToString) / 400000, CDbl(times(ChapterCount).ToString) / 400000, FileCount, TotalSteps)
                End If
                ' Reported even for unticked chapters; with 16 steps, the second chapter
                ' (FileCount 4) gives 8 / 16 * 100 = 50.
                owner.UpdateProgress((FileCount + 4) / TotalSteps * 100)

                If owner.ListViewChapterSplitTimes.Items(ChapterCount - 1).Checked = True Then
                    finalFiles.Add(outputFileTextBox)
                Else
                    Try
                        ' Failure to delete is ignored so the remaining chapters are still
                        ' processed.
                        File.Delete(outputFileTextBox)
                    Catch ex As Exception

                    End Try

                End If

                GC.Collect()
                ChapterCount += 1
                FileCount += 4
            Loop

            NewVideoFiles = finalFiles.ToArray(GetType(String))


        Catch ex As Exception

            If times Is Nothing Then Return Nothing

            MsgBox("ElvaRia Video Splitter encountered an error while splitting the video." & vbCr & vbCr & ex.Message & vbCrLf & vbCrLf & "Please contact your system administrator" & vbCr & vbCr & "For more information please visit: http://" & ElvaRia.Resources.LocalWebSite & "/support/", MsgBoxStyle.Exclamation, "ElvaRia Video Splitter")

            Console.WriteLine(ex)

            ' Callers get Nothing on any failure, not a partial list.
            Return Nothing

        End Try

        Return NewVideoFiles
    End Function

    Private Function DeleteFiles(ByVal filename As String, ByVal numberOfFiles As Integer) As Object
        Try

            Dim num As Integer

            Dim fileToDelete As String

            For num = 0 To numberOfFiles - 1 Step 1

                fileToDelete = location & "\" & System.IO.Path.GetFileNameWithoutExtension(filename) & "Chapter" & num & ".avi"

                If System.IO.File.Exists(fileToDelete) Then
                    ' Clears read-only so File.Delete does not throw.
                    System.IO.File.SetAttributes(fileToDelete, FileAttributes.Normal)
                    System.IO.File.Delete(fileToDelete)

                End If

            Next

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

        Return Nothing
    End Function
End Class
