' Plays or displays the library item chosen in the tree view, and routes the add-chapter buttons
' and menu item. Video chapters go to the embedded media player. It keeps its loaded data provider
' when the chapter belongs to the CLK already loaded, and is stopped otherwise. Audio files, audio
' chapters and podcast episodes go to the audio player, and images go to the preview panel. Local
' audio and image files are copied into the ElvaRia folder under the system temp path and
' decrypted there, so the players read only the temp copy. Each lookup helper uses the
' DirectLibraryDataSource service when it gets one, and otherwise runs its own OLE DB query.
#Region "Compile Options"
Option Explicit On
Option Strict On
Option Infer Off
#End Region

#Region "Imports"
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports ElvaRia
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.UI.Classic
Imports ElvaRia.Library.DownloadService.UI.Logic
Imports ElvaRia.Library.Servers
Imports ElvaRia.Library.Ui.CommonComponent.ServiceProviders
Imports ElvaRia.Library.Workflows
Imports ElvaRia.Player.Ui.Windows
Imports ElvaRia.PlayerComponent
Imports ElvaRia.PlayerComponent.Model
Imports ElvaRia.PlayerComponent.Views
Imports ElvaRia.Upload.Components
Imports ElvaRia.Workspace.Components
Imports FenviNor.ClkPackage
Imports FenviNor.Log
Imports ElvaRia.BuffetInterop
Imports FenviNor
#End Region

Partial Public Class LibraryMain
   Inherits System.Windows.Forms.Form
   Implements ILibraryTreeView, IServiceProvider

#Region "Implements ILibraryTreeView"

#Region "Variables"

   'preview pane beside chapterlist

#End Region

   'Play video
   Private Sub PlayVideo(ByVal workingChapter As CLKChapter)
      Dim workingCLK As CLK = Nothing
      Dim videoview As IVideoView = Nothing
      Dim datasource As ShareFolderVideoDataProvider = Nothing
      Try
         ' Each guard below returns with no message when something is missing: the player, its
         ' data controller, the selected node, or a CLK in the node's Tag.
         If (embeddedMediaPlayer Is Nothing) Then
            Return
         End If
         embeddedMediaPlayer.Enabled = True    ' make sure the video player is enabled
         videoview = embeddedMediaPlayer
         If (videoview.DataController Is Nothing) Then
            Return
         End If
         If libraryTreeView.SelectedNode Is Nothing OrElse libraryTreeView.SelectedNode.Tag Is Nothing Then
            Return
         End If
         ' TryCast turns a node tagged with any other type into Nothing, so that case also returns
         ' quietly instead of throwing.
         workingCLK = TryCast(libraryTreeView.SelectedNode.Tag, CLK)
         If workingCLK Is Nothing Then
            Return
         End If
         ' The first stage only decides whether the loaded provider can stay. A failure here is
         ' logged and does not stop the second stage from running.
         Try
            Cursor = Cursors.AppStarting
            If videoview.DataController.DataModel.DataProvider IsNot Nothing Then
               'previous play in this clk
               If TypeOf videoview.DataController.DataModel.DataProvider Is ShareFolderVideoDataProvider Then
                  datasource = CType(videoview.DataController.DataModel.DataProvider, ShareFolderVideoDataProvider)
                  ' Tag is compared by reference, so a different CLK instance stops the player
                  ' even if its content is the same.
                  If datasource.Tag Is Nothing OrElse datasource.Tag IsNot workingCLK Then
                     'previous play is not in this clk
                     StopVideoPlayer()
                  Else
                     Dim clk As CLK = CType(datasource.Tag, CLK)
                     Dim hitFlag As Boolean = False
                     ' The chapter is matched by its Path string, not by object, to confirm it
                     ' belongs to the loaded CLK.
                     For Each ch As CLKChapter In clk.Chapters
                        If ch.Path = workingChapter.Path Then
                           hitFlag = True
                           Exit For
                        End If
                     Next
                     If Not hitFlag Then
                        'previous play is not in this clk
                        StopVideoPlayer()
                     End If
                  End If
               Else
                  ' A provider of any type other than ShareFolderVideoDataProvider is always
                  ' stopped.
                  StopVideoPlayer()
               End If
            End If
         Catch extStart As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(extStart, Nothing, "{54444566-183B-425C-9F08-5641143C86B8}")
         Finally
            Cursor = Cursors.Default
         End Try

         ' The second stage creates a provider for the selected CLK only when the player has none.
         ' It then starts the clip for the chapter.
         Try
            Cursor = Cursors.AppStarting

            If videoview.DataController.DataModel.DataProvider Is Nothing Then
               Cursor = Cursors.AppStarting
               datasource = New ShareFolderVideoDataProvider(workingCLK)
               videoview.DataController.LoadDataProvider(datasource)
            End If

            ' Clips are matched by reference to the chapter object passed in, unlike the Path
            ' match above. For example, if three clips are loaded and the second clip's Tag is
            ' workingChapter, NavigateToClip(1) runs and then Play. If no Tag matches, nothing
            ' plays and no message appears.
            For clipIndex As Integer = 0 To videoview.DataController.DataModel.DataProvider.DataList.Count - 1
               If videoview.DataController.DataModel.DataProvider.DataList(clipIndex).Tag Is workingChapter Then
                  videoview.DataController.NavigateToClip(clipIndex)
                  videoview.DataController.Play()
                  Exit For
               End If
            Next

         Catch extStart As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(extStart, Nothing, "{78D5BB29-F4B0-4A0F-AB3E-16D9A0641618}")
         Finally
            Cursor = Cursors.Default
         End Try

      Catch ex As Exception
         ' Only exceptions from the guards reach this handler, because both stages catch their own
         ' exceptions.
         Cursor = Cursors.Default
         MsgBox(String.Format("ElvaRia Publisher cannot display the selected video chapter. Error: -1800{0}" & vbCrLf & _
                              "Error: {1}{2}" & vbCrLf & _
                              "Please restart ElvaRia Publisher and try again.{3}{4}" & _
                              "If the problem persists please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13)), MsgBoxStyle.Exclamation, Me.Text)
      End Try
   End Sub

   ''' <summary>
   ''' The view switches to the audio player before the lookup, so the audio player stays shown even
   ''' if the lookup fails. The episode's SourceURL is given straight to the player, with no temp
   ''' copy or decryption.
   ''' </summary>
   Private Sub PlayPodcast(ByVal vid As String)
      StopVideoPlayer()
      embeddedMediaPlayer.Visible = False
      audioPlayer.Visible = True
      audioPlayer.Enabled = True
      audioPlayer.BringToFront()
      Try
         ' If the service lookup yields Nothing, GetClkPodcast falls back to its database query.
         Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
         ' A vid that is not numeric makes CInt throw, and the catch below shows the podcast
         ' message.
         Dim podcastID As Integer = CInt(vid)
         Dim workingPodcast As PodcastEpisode = GetClkPodcast(podcastID, source)
         ' The current audio is stopped only after the episode has been found, so a failed lookup
         ' leaves it untouched.
         StopAudioPlayer()
         Cursor = Cursors.AppStarting
         audioPlayer.FileName = workingPodcast.SourceURL
         Cursor = Cursors.Default
      Catch ex As Exception
         Cursor = Cursors.Default
         MsgBox(String.Format("ElvaRia Publisher cannot play the selected podcast episode. The episode may no longer be available. Please ensure that you are connected to the internet and that your proxy server settigs are correct.{0}" & vbCrLf & _
                              "Error: {1}{2}" & vbCrLf & _
                              "If the problem persists please contact your system administrator.", Chr(13), ex.Message, Chr(13)), MsgBoxStyle.Exclamation, Me.Text)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the episode from the data source when one is given. Otherwise it reads the
   ''' CV_PodcastEpisodes row with the matching ID and fills only SourceURL. If no row matches,
   ''' Rows(0) throws. A NULL SourceURL makes CStr throw. Callers catch both.
   ''' </summary>
   Private Function GetClkPodcast(ByVal podcastID As Integer, _
ByVal datasource As ILibraryDataSource) As PodcastEpisode
      Dim result As PodcastEpisode = Nothing
      If datasource Is Nothing Then
         Dim strSQL As String = "SELECT * FROM CV_PodcastEpisodes WHERE ID=" & podcastID & ";"
         Dim db As New Database
         Dim ds As DataSet = db.GetDataOC(strSQL, "PodcastEpisodes")
         Dim dr As DataRow = ds.Tables("PodcastEpisodes").Rows(0)
         ' The row was taken out before disposal and is read just after.
         ds.Dispose()
         result = New PodcastEpisode With { _
           .SourceURL = CStr(dr("SourceURL"))}
      Else
         result = datasource.GetPodcastEpisode(podcastID)
      End If
      Return result
   End Function

   'play audio by audi is

   Private Sub PlayAudio(ByVal vid As String)

      ' Plays a library audio file by its numeric ID string. The view switch matches PlayPodcast.
      ' The file is then looked up, copied to the temp folder and decrypted there.
      StopVideoPlayer()
      embeddedMediaPlayer.Visible = False
      audioPlayer.Visible = True
      audioPlayer.Enabled = True
      audioPlayer.BringToFront()

      Try
         Dim audioId As Integer = CInt(vid)
         StopAudioPlayer()
         Cursor = Cursors.AppStarting
         Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

         Dim workingAudio As Audio = GetClkAudio(audioId, source)

         ' DataPath must end with a separator. For example, DataPath "C:\Lib\", ID 42 and
         ' extension ".mp3" give "C:\Lib\Audio\42.mp3" and "%TEMP%\ElvaRia\42.mp3".
         Dim audioPath As String = String.Format("{0}Audio\{1}{2}", DataPath, workingAudio.ID, workingAudio.Extension)
         Dim tempAudioPath As String = String.Format("{0}ElvaRia\{1}{2}", Path.GetTempPath, workingAudio.ID, workingAudio.Extension)

         Try
            ' Copying and decryption happen only the first time a given ID and extension are
            ' played. Later plays reuse the decrypted temp file as it is.
            If Not File.Exists(tempAudioPath) Then
               ' File.Copy fails if the ElvaRia temp folder does not exist, and this method does
               ' not create it. Decryption runs on the temp copy only, so the library file stays
               ' encrypted.
               File.Copy(audioPath, tempAudioPath)
               Dim Encryptor As New Encryption
               Encryptor.DecryptFile(tempAudioPath)
            End If

            'detail exception on file access
         Catch ex As UnauthorizedAccessException
            ' Access errors are logged and reported, and the player is not pointed at the temp
            ' path.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A1BF44AD-ABF2-4FDB-AFE7-4F40BAC1C5A2}")
            MsgBox(String.Format("ElvaRia Publisher cannot access the audio file.{0}" & vbCrLf & _
                                 "Error: {1}{2}{3}" & _
                                 "Please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13)), MsgBoxStyle.Critical, Me.Text)
            Exit Sub
         Catch ex As Exception
            ' Other failures, such as a missing library file or temp folder, are shown but not
            ' logged.
            MsgBox(String.Format("An error has occurred whilst trying to transfer data" & _
                                 " to the temporary directory. Error: -1080{0}" & vbCrLf & _
                                 "Error: {1}{2}{3}" & _
                                 "Please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13)), MsgBoxStyle.Critical, Me.Text)
            Exit Sub
         End Try

         ' Reached only when the temp copy already existed or has just been made and decrypted.
         audioPlayer.FileName = tempAudioPath

      Catch ex As Exception
         ' Catches a vid that is not numeric, a failed lookup, and errors while building the
         ' paths.
         Cursor = Cursors.Default
         MsgBox(String.Format("ElvaRia Publisher cannot play the selected audio chapter. Error: -1800{0}" & vbCrLf & _
                              "Error: {1}{2}{3}" & _
                              "Please restart ElvaRia Publisher and try again.{4}{5}" & _
                              "If the problem persists please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13), Chr(13)), MsgBoxStyle.Exclamation, Me.Text)
      Finally
         Cursor = Cursors.Default
      End Try

   End Sub

   'paly audio by clk chapter
   Private Sub PlayAudio(ByVal workingChapter As CLKChapter)
      ' Plays an audio chapter of the CLK selected in the tree. Unlike PlayAudio(vid), it finds
      ' the file next to the CLK instead of in the library data folder. A Return inside the Try
      ' still runs the Finally, so the cursor is always reset.
      Dim workingCLK As CLK = Nothing
      Dim audioFilePath As String = Nothing
      Dim tempAudioPath As String = Nothing
      Try
         StopVideoPlayer()
         embeddedMediaPlayer.Visible = False
         audioPlayer.Visible = True
         audioPlayer.Enabled = True
         audioPlayer.BringToFront()

         If workingChapter Is Nothing Then
            Return
         End If
         If libraryTreeView.SelectedNode Is Nothing OrElse libraryTreeView.SelectedNode.Tag Is Nothing Then
            Return
         End If
         ' Unlike the TryCast in PlayVideo, DirectCast throws when the Tag is not a CLK. That case
         ' reaches the outer catch and shows the error message instead of returning quietly.
         workingCLK = DirectCast(libraryTreeView.SelectedNode.Tag, CLK)
         If workingCLK Is Nothing Then
            Return
         End If

         StopAudioPlayer()
         Cursor = Cursors.AppStarting

         ' Chapter paths are relative to the folder of the CLK's BaseUrl. For example,
         ' "D:\Lib\pack\main.clk" with "audio\c1.wma" gives "D:\Lib\pack\audio\c1.wma", copied to
         ' a file in "%TEMP%\ElvaRia\" whose name ends in "c1.wma".
         audioFilePath = Path.Combine(Path.GetDirectoryName(workingCLK.BaseUrl), workingChapter.Path)
         ' The temp name is prefixed with a hash of the full source path, so chapters with the
         ' same file name in different CLKs use separate temp files.
         tempAudioPath = String.Format("{0}ElvaRia\{1}_{2}", Path.GetTempPath, audioFilePath.GetHashCode().ToString("X8"), Path.GetFileName(audioFilePath))
         Try
            ' As in PlayAudio(vid), an existing temp file is used without copying or decrypting it
            ' again.
            If Not File.Exists(tempAudioPath) Then
               File.Copy(audioFilePath, tempAudioPath)
               Dim encryptor As New Encryption
               encryptor.DecryptFile(tempAudioPath)
            End If
            'detail exception on file access
         Catch ex As UnauthorizedAccessException
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7A5186FE-3E70-4DD4-8DC4-23E6A881FE59}")
            MsgBox(String.Format("ElvaRia Publisher cannot access the audio chapter file.{0}" & vbCrLf & _
                                 "Error: {1}{2}{3}" & _
                                 "Please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13)), MsgBoxStyle.Critical, Me.Text)
            ' Exit Sub inside the outer Try still runs its Finally, so the cursor goes back to
            ' default.
            Exit Sub
         Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst transferring data to the" & _
                                 " temporary directory. Error: -1080{0}" & vbCrLf & _
                                 "Error: {1}{2}{3}" & _
                                 "Please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13)), MsgBoxStyle.Critical, Me.Text)
            Exit Sub
         End Try

         audioPlayer.FileName = tempAudioPath
      Catch ex As Exception
         Cursor = Cursors.Default
         MsgBox(String.Format("ElvaRia Publisher cannot play the selected audio chapter. Error: -1800{0}" & vbCrLf & _
                              "Error: {1}{2}{3}" & _
                              "Please restart ElvaRia Publisher and try again.{4}{5}" & _
                              "If the problem persists please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13), Chr(13)), MsgBoxStyle.Exclamation, Me.Text)
      Finally
         Cursor = Cursors.Default
      End Try
   End Sub

   ''' <summary>
   ''' Returns the audio chapter from the data source when one is given. Otherwise it builds an
   ''' Audio with only ID and FileExtension, the two values PlayAudio(vid) needs for its paths. The
   ''' ID comes from the argument, not the row. "Videos" is only the local table name that Fill and
   ''' the next line share.
   ''' </summary>
   Private Function GetClkAudio(ByVal audioID As Integer, _
                                ByVal datasource As ILibraryDataSource) As Audio
      Dim result As Audio = Nothing
      If datasource Is Nothing Then
         Dim strSQL As String = String.Format("SELECT * FROM CV_AudioChapters WHERE ID={0};", audioID)
         Dim db As New Database
         Dim cn As OleDbConnection = db.GetConnection
         Dim oledbcmd As OleDbCommand = New OleDbCommand(strSQL, cn)
         oledbcmd.CommandTimeout = 30
         Dim da As OleDbDataAdapter = New OleDbDataAdapter With {.SelectCommand = oledbcmd}
         Dim ds As DataSet = New DataSet
         Dim dr As DataRow = Nothing
         ' The Finally runs whether or not Fill and Rows(0) succeed. When no row matches, Rows(0)
         ' throws after this cleanup, and the caller's catch reports it.
         Try
            da.Fill(ds, "Videos")
            dr = ds.Tables("Videos").Rows(0)
         Finally
            ' oledbcmd.Connection is cn, so both Close calls act on the same connection. A second
            ' Close on a closed connection has no effect.
            ds.Dispose() : da.Dispose() : oledbcmd.Connection.Close()
            cn.Close()
         End Try

         ' ToString is used here where GetImageFileInfo uses CStr, so a NULL FileExtension does
         ' not throw on this path.
         result = New Audio With { _
           .ID = audioID, _
           .Extension = dr("FileExtension").ToString()}
      Else
         result = datasource.GetAudioChapter(audioID)
      End If
      Return result
   End Function

   'open image file
   Private Sub ImageOpenFile(ByVal vid As String)
      'first we want to clear the temp folder
      previewImagePanel.Clear()
      ' Every file in the ElvaRia temp folder is deleted before each image is shown, including
      ' decrypted audio copies that PlayAudio would otherwise reuse. If the folder is missing,
      ' GetFiles throws, and the empty catch below ignores it.
      Try
         Dim filename As String
         For Each filename In Directory.GetFiles(Path.GetTempPath + "ElvaRia\")
            If File.Exists(filename) Then
               Try
                  ' The file is reset to Normal first so that a read-only file can still be
                  ' deleted. A file still in use is skipped without a message.
                  File.SetAttributes(filename, FileAttributes.Normal)
                  File.Delete(filename)
               Catch eError As Exception
                  'Don't show the error to the user at the minute, it's just a minor error which won't dealy the user from carrying on
               End Try
            End If
         Next filename
      Catch ex As Exception
      End Try

      Try
         Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
         Dim imageId As Integer = CInt(vid)
         Dim workingImage As Image = GetImageFileInfo(imageId, source)
         If workingImage Is Nothing Then
            Exit Sub    'could not get image file info from database 
         End If
         Dim defaultFileName As String
         Dim tempFileName As String

         Try
            ' The folder is created here because it may not exist yet. CreateDirectory does
            ' nothing if it already exists.
            Directory.CreateDirectory(Path.GetTempPath() + "ElvaRia\")
         Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(String.Format("Error whilst initializing the ElvaRia Publisher temporary directory. Error: -1050{0}" & vbCrLf & _
                              "Error: {1}{2}" & vbCrLf & _
                              "Please contact your system administrator.{3}{4}" & _
                              "For more information please visit ", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13)) & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
         End Try

         defaultFileName = String.Format("{0}Images\{1}{2}", DataPath, workingImage.ID, workingImage.Extension)
         tempFileName = String.Format("{0}ElvaRia\{1}{2}", Path.GetTempPath, workingImage.ID, workingImage.Extension)

         Try
            ' Overwrite is on, so the image is always copied again and decrypted again. For
            ' example, DataPath "C:\Lib\", ID 7 and ".jpg" copy "C:\Lib\Images\7.jpg" to
            ' "%TEMP%\ElvaRia\7.jpg".
            File.Copy(defaultFileName, tempFileName, True)
         Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(String.Format("ElvaRia Publisher cannot copy image file to temporary directory{0}" & vbCrLf & "{1}{2}" & vbCrLf & _
                                 "Please contact your system administrator.", Chr(13), CvUiUtil.GetIOExcpetionDesription(defaultFileName, tempFileName, ex, "image"), Chr(13)), MsgBoxStyle.Critical, Me.Text)
            Exit Sub
         End Try

         Dim encryptor As New Encryption
         ' Decryption is not wrapped by its own Try, so a failure here goes to the outer catch and
         ' its restart message.
         encryptor.DecryptFile(tempFileName)


         Try
            ' If the decrypted file is missing, the method ends without showing anything or any
            ' message.
            If File.Exists(Path.GetFullPath(tempFileName)) Then
               ' The panel is 10 pixels smaller in each dimension than the media player and sits
               ' at its location. For example, a 640x480 player gives a 630x470 panel.
               previewImagePanel.Size = New System.Drawing.Size(embeddedMediaPlayer.Size.Width - 10, embeddedMediaPlayer.Size.Height - 10)
               previewImagePanel.Location = embeddedMediaPlayer.Location
               previewImagePanel.displayPreviewImage(tempFileName, workingImage.Rotate, workingImage.ID)
               embeddedMediaPlayer.Visible = False
               audioPlayer.Visible = False
               previewImagePanel.BringToFront()

            End If
         Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher cannot display image file{0}" & vbCrLf & _
                                 "Error: {1}", Chr(13), ex.Message), MsgBoxStyle.Exclamation, Me.Text)
         End Try
      Catch ex As Exception
         MsgBox(String.Format("ElvaRia Publisher cannot display the selected image. Error: -1800{0}" & vbCrLf & _
                              "Error: {1}{2}" & vbCrLf & _
                              "Please restart ElvaRia Publisher and try again.{3}{4}" & _
                              "If the problem persists please contact your system administrator.", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13)), MsgBoxStyle.Exclamation, Me.Text)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the image info from the data source when one is given. Otherwise it reads the
   ''' CV_ImageFiles row for ID, FileExtension and Rotate. Rotate is passed on to
   ''' displayPreviewImage. A missing row, or NULL in any of these columns, throws to the caller.
   ''' </summary>
   Private Function GetImageFileInfo(ByVal imageID As Integer, _
 ByVal datasource As ILibraryDataSource) As Image
      Dim result As Image = Nothing
      If datasource Is Nothing Then
         Dim strSQL As String = String.Format("SELECT * FROM CV_ImageFiles WHERE ID= {0};", imageID)
         Dim db As New Database
         Dim cn As OleDbConnection = db.GetConnection
         Dim oledbcmd As OleDbCommand = New OleDbCommand(strSQL, cn)
         oledbcmd.CommandTimeout = 30
         Dim da As OleDbDataAdapter = New OleDbDataAdapter With {.SelectCommand = oledbcmd}
         Dim ds As DataSet = New DataSet
         Dim dr As DataRow = Nothing
         Try
            da.Fill(ds, "Images")
            dr = ds.Tables("Images").Rows(0)
         Finally
            ds.Dispose() : da.Dispose() : oledbcmd.Connection.Close() : cn.Close()
         End Try
         result = New Image With { _
                  .ID = CInt(dr("ID")), _
                  .Extension = CStr(dr("FileExtension")), _
                  .Rotate = CInt(dr("Rotate"))}
      Else
         result = datasource.GetImageFileInfo(imageID)
      End If
      Return result
   End Function


   ''' <summary>
   ''' When nothing is being browsed, or the browsed object is not a CLK, the general AddChapter
   ''' path runs. A browsed CLK gets chapters added through the video chapters list view.
   ''' </summary>
   Private Sub AddChapterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addChapterButton.Click
      If _browsingObject Is Nothing OrElse Not TypeOf _browsingObject Is CLK Then
         AddChapter()
      Else
         AddClkChapters(chaptersListView)
      End If
   End Sub

   ''' <summary>
   ''' The audio counterpart of the button above. A browsed CLK uses the audio chapters list view
   ''' instead.
   ''' </summary>
   Private Sub AudioAddChapterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioAddChapterButton.Click
      If _browsingObject Is Nothing OrElse Not TypeOf _browsingObject Is CLK Then
         AudioAddChapter()
      Else
         AddClkChapters(audioChaptersListView)
      End If
   End Sub

   Private Sub ImageAddFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageAddFileButton.Click
      ImageAddFile()
   End Sub

   ''' <summary>
   ''' The podcast manager opens modally with a cache folder under the application's startup path.
   ''' Using disposes the dialog after it closes, and the tree is then refreshed so changes made in
   ''' the dialog appear.
   ''' </summary>
   Private Sub AddPodcastButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPodcastAdd.Click
      Dim podCacheDir As String = Application.StartupPath & "\PodcastManagerCache\"

      Using podcastChannelManager As New DalneZo.PodcastChannelManager( _
            LibraryDatabasePath, podCacheDir)
         podcastChannelManager.ShowDialog()
      End Using

      RefreshTreeViewInThread()
   End Sub

   ''' <summary>
   ''' Uses the same routing as the add chapter button.
   ''' </summary>
   Private Sub AddChapterMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddChapterMenuItem.Click
      If _browsingObject Is Nothing OrElse Not TypeOf _browsingObject Is CLK Then
         AddChapter()
      Else
         AddClkChapters(chaptersListView)
      End If
   End Sub

#End Region

End Class
