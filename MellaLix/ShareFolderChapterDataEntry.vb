''' <summary>
''' Chapter entry for a share-folder file: PrepareFile copies SourceFilePath to DataPath and
''' decrypts it in place, but only when DataPath does not exist yet. If decryption throws, the
''' copied file is deleted and the exception rethrown, so FileReady stays False.
''' </summary>
Class ShareFolderChapterDataEntry
    Inherits ChapterDataEntry

    Public Property SourceFilePath As String

    Public Overrides Sub PrepareFile()
        If Not String.IsNullOrEmpty(Me.SourceFilePath) AndAlso Not String.IsNullOrEmpty(Me.DataPath) Then

            If Not IO.File.Exists(Me.DataPath) Then

                Using hdlCrypto As New FenviNor.CvCrypto()

                    IO.File.Copy(Me.SourceFilePath, Me.DataPath)
                    Try
                        hdlCrypto.DecryptFile(Me.DataPath)
                    Catch
                        IO.File.Delete(Me.DataPath)
                        Throw
                    End Try

                End Using
            End If

            ' 設定不用再準備了
            MyBase.PrepareFile()

        End If
    End Sub
End Class
