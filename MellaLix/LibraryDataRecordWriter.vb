' Registers a source audio file or resource file against a library video record. It picks the next
' sequence number, writes the database row through the inherited connection, gives the video's
' permissions to the new row, and copies the file into the library data directory under a name
' built from the new row ID. The steps run in a fixed order because both the file name and the
' permission call need the row ID, which exists only after the insert. Failures are shown to the
' user where a message box is raised, then rethrown to the caller.
Imports System.IO
Imports System.IO.File
Imports System.Data.OleDb
Imports ElvaRia.Upload.Components
Imports FenviNor
Imports ElvaRia.Components.PublishStructure
Imports CalnoRex

Friend Class LibraryDataRecordWriter
    Inherits CvAccessConnetion

    Private instanceName As String = "ElvaRia Publisher"

    ''' <summary>
    ''' Opens the base connection on the library database at LibraryMain.LibraryDatabasePath. The
    ''' queries and hdlDataConn used below come from that base class.
    ''' </summary>
    Public Sub New()
        MyBase.New(LibraryMain.LibraryDatabasePath)
    End Sub

    ''' <summary>
    ''' Adds the next audio chapter for video record recordId and returns its ID, number, stored
    ''' path, duration and title. The returned path points at the copy in the library audio folder,
    ''' not at sourceFilePath.
    ''' </summary>
    Public Function AddAudioChapter(ByVal recordId As Integer, _
                                    ByVal sourceFilePath As String _
                                    ) As ClkPackage.Audio
        ' These are declared outside the Try blocks so that later steps and the final Return can
        ' use values set by earlier steps.
        Dim audioId As Integer = 0
        Dim audioNumber As Integer = 0
        Dim audioTime As Integer = 0
        Dim audioTitle As String = Nothing
        Dim audioFile As FileInfo = Nothing
        Dim audioChecksum As String = String.Empty

        'Get audio number
        Try
            Dim query As String = String.Format( _
                                  "SELECT Max(ChapterNumber) as HighestChapterNumber FROM CV_AudioChapters " & _
                                  "WHERE AudioID={0};", _
                                  recordId)
            ' Chapter numbers are counted separately for each record, so only rows with this
            ' AudioID are considered.
            Dim highestNo As Integer = MyBase.ExecuteScalar(Of Integer)(query)
            ' If the highest existing number is 3, the new chapter becomes 4. A result of 0 or
            ' less starts numbering at 1.
            audioNumber = IIf(highestNo <= 0, 1, highestNo + 1)
        Catch ex As Exception
            Throw ex
        End Try

        'Insert record into the database
        Try
            Dim audioInfo As New FileInfo(sourceFilePath)
            audioTitle = Path.GetFileNameWithoutExtension(sourceFilePath)
            ' The title is the source file name without its extension, and the duration comes from
            ' VideoUtility.
            audioTime = VideoUtility.GetAudioDuration(sourceFilePath)

            'add the file checksum value into database
            Using calculator As New CvCalculator
                ' The MD5 checksum is taken from the source file before copying and is stored with
                ' the row.
                audioChecksum = calculator.MD5CalcFile(sourceFilePath)
            End Using

            ' Apostrophes in the text values are doubled so they stay inside the quoted SQL
            ' literals. The file size is the byte length divided by Div_Kb and rounded down by
            ' Int. ChapterTime is written as a quoted value.
            Dim query As String = String.Format( _
                                  "INSERT INTO CV_AudioChapters " & _
                                  "(AudioID, ChapterNumber, ChapterTime, ChapterTitle, FileExtension, FileSize, Checksum) " & _
                                  "VALUES ({0}, {1},'{2}', '{3}', '{4}', {5}, '{6}');", _
                                  recordId, _
                                  audioNumber, _
                                  audioTime.ToString(), _
                                  audioTitle.Replace("'", "''"), _
                                  audioInfo.Extension.Replace("'", "''"), _
                                  Int(audioInfo.Length / Div_Kb), _
                                  audioChecksum)
            MyBase.ExecuteNonQuery(query)
        Catch ex As Exception
            Throw ex
        End Try

        'Get audio record ID
        Try
            ' The new row is found again by the pair (AudioID, ChapterNumber). The number step
            ' made this pair new for the record.
            Dim query As String = String.Format( _
                                  "SELECT ID FROM CV_AudioChapters " & _
                                  "WHERE AudioID={0} " & _
                                  "AND ChapterNumber={1};", _
                                  recordId, _
                                  audioNumber)
            audioId = MyBase.ExecuteScalar(Of Integer)(query)
        Catch ex As Exception
            Throw ex
        End Try

        'Propagate ownership (permission)
        Try
            ' Passes the video record's permissions on to the new chapter row, which needs the ID
            ' read back above.
            Dim permissionManager As New AccessManager(hdlDataConn)
            permissionManager.PropagatePermission _
                        (LibraryMainDb.tnVideos, recordId.ToString, _
                         LibraryMainDb.tnAudioChapters, audioId.ToString)
        Catch ex As Exception
            Throw ex
        End Try

        'Copy file to ElvaRia
        Try
            ' The target is named by row ID plus the source extension. For example, ID 57 and
            ' source "intro.mp3" give "57.mp3" in the audio folder.
            audioFile = New FileInfo(LibraryMain.DataPath & _
                                     LibraryMain.LANAudioPath & "\" & _
                                     audioId & _
                                     Path.GetExtension(sourceFilePath))
            ' Attributes are reset to Normal before deleting, so that a read-only leftover file
            ' can still be removed.
            If audioFile.Exists Then
                SetAttributes(audioFile.FullName, FileAttributes.Normal)
                Delete(audioFile.FullName)
            End If

            ' FileNotFoundException and DirectoryNotFoundException derive from IOException, so
            ' they must be caught before the IOException handler. Otherwise their specific
            ' messages would never be shown.
            Try
                Copy(sourceFilePath, audioFile.FullName, True)
                ' The copy's attributes are reset so that a later call for the same ID can delete
                ' or overwrite it.
                SetAttributes(audioFile.FullName, FileAttributes.Normal)
            Catch ex As UnauthorizedAccessException
                MsgBox("The current user account does not have permission to write to ElvaRia audio folder:" & vbNewLine & vbNewLine & _
                                LibraryMain.DataPath & LibraryMain.LANAudioPath & "\" & vbNewLine & vbNewLine & _
                                "Please ensure that the current user has read and write permission to this folder and then try again.", _
                                MsgBoxStyle.Exclamation, instanceName)
                Throw ex
            Catch ex As DirectoryNotFoundException
                MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbNewLine & vbNewLine & _
                                LibraryMain.DataPath & LibraryMain.LANAudioPath & "\" & vbNewLine & vbNewLine & _
                                "Please ensure that this folder can be accessed and then try again.", _
                                MsgBoxStyle.Exclamation, instanceName)
                Throw ex
            Catch ex As FileNotFoundException
                MsgBox("An error has occurred whilst trying to locate the following audio file:" & vbNewLine & vbNewLine & _
                                ex.FileName, _
                                MsgBoxStyle.Exclamation, instanceName)
                Throw ex
            Catch ex As IOException
                'Error in copying...
                MsgBox(String.Format("An I/O error has occurred whilst copying the audio file to ElvaRia file system. Error: -{0}{1}" & vbNewLine & _
                                "{2}{3}" & vbNewLine & _
                                "Please restart ElvaRia Publisher and try again.{4}{5}" & _
                                "Please contact ElvaRia if the problem persists.", _
                                CStr(IOExceptionErrorCode.GenericError), vbNewLine, vbNewLine, _
                                CvUiUtil.GetIOExcpetionDesription(sourceFilePath, audioFile.FullName, ex, "video"), vbNewLine, vbNewLine), _
                                MsgBoxStyle.Critical, instanceName)
                Throw ex
            Catch ex As Exception
                MsgBox(String.Format("An error has occurred whilst copying the audio chapter to ElvaRia file system. Error: -{0}{1}" & vbNewLine & _
                                "{2}{3}" & vbNewLine & _
                                "Please restart ElvaRia Publisher and try again.{4}{5}" & _
                                "Please contact ElvaRia if the problem persists.", _
                                CStr(IOExceptionErrorCode.GenericError), vbNewLine, vbNewLine, _
                                CvUiUtil.GetIOExcpetionDesription(sourceFilePath, audioFile.FullName, ex, "video"), vbNewLine, vbNewLine), _
                                MsgBoxStyle.Critical, instanceName)
                Throw ex
            End Try

            ' The file is encrypted only after a successful copy. The path returned below is the
            ' path of this processed file.
            Dim encrypt As New Encryption
            encrypt.EncryptFile(audioFile.FullName)

        Catch ex As Exception
            Throw ex
        End Try

        Return New ClkPackage.Audio With {.ID = audioId, .Number = audioNumber, _
                               .Path = audioFile.FullName, .Time = audioTime, .Title = audioTitle}
    End Function

    ''' <summary>
    ''' Adds the next resource for video record recordId. Unlike the audio path, it inserts a bare
    ''' row first and fills in the title, file name and size after the file has been copied.
    ''' </summary>
    Public Function AddResource(ByVal recordId As Integer, _
                                ByVal sourceFilePath As String) As ClkPackage.Resource

        Dim resourceId As Integer = 0
        Dim resourceNumber As Integer = 0
        Dim resourceTitle As String = Nothing
        Dim resourceFile As FileInfo = Nothing

        'Get resource number
        Try
            ' The order number follows the same rule as audio chapters: the highest ResourceOrder
            ' for this video plus 1, or 1 when the highest is 0 or less.
            Dim query As String = String.Format( _
                                  "SELECT MAX(ResourceOrder) FROM CV_Resources " & _
                                  "WHERE VideoID={0}", recordId)
            Dim highestNo As Integer = MyBase.ExecuteScalar(Of Integer)(query)
            resourceNumber = IIf(highestNo <= 0, 1, highestNo + 1)
        Catch ex As Exception
            Throw ex
        End Try

        'Insert record into the database
        Try
            Dim query As String = String.Format( _
                                  "INSERT INTO CV_Resources " & _
                                  "(VideoID, ResourceOrder) " & _
                                  "VALUES ({0}, {1});", _
                                  recordId, _
                                  resourceNumber)
            MyBase.ExecuteNonQuery(query)
        Catch ex As Exception
            Throw ex
        End Try

        'Get resource record ID
        Try
            ' Uses the largest ID for this video to find the row just inserted. This depends on
            ' that row having the highest ID for the video.
            Dim query As String = String.Format( _
                                  "SELECT Max(ID) FROM CV_Resources " & _
                                  "WHERE VideoID={0};", _
                                  recordId)
            resourceId = MyBase.ExecuteScalar(Of Integer)(query)
        Catch ex As Exception
            Throw ex
        End Try

        'Get attachment path
        resourceFile = New FileInfo(LibraryMain.DataPath & _
                                  LibraryMain.LANResourcesPath & "\" & _
                                  resourceId & _
                                  Path.GetExtension(sourceFilePath))

        'Get Attachment Title
        resourceTitle = Path.GetFileNameWithoutExtension(sourceFilePath)

        'Copy attachment to CV root directory
        Try
            ' Copies the file over any existing file of the same name in the resources folder,
            ' then resets its attributes.
            Copy(sourceFilePath, resourceFile.FullName, True)
            SetAttributes(resourceFile.FullName, FileAttributes.Normal)
        Catch ex As Exception
            ' The message shows the numeric value of CvErrors.ClkSaveAttachFailError as the error
            ' code.
            MsgBox("There was an error whilst copying the selected resource to ElvaRia. Error: -" & CStr(CInt(CvErrors.ClkSaveAttachFailError)), MsgBoxStyle.Exclamation, instanceName)
            Throw ex
        End Try

        'Update resource record
        Try
            ' The extension is stored in the filename column. FileSize is the copied file's length
            ' divided by Div_Kb and rounded down.
            Dim query As String = String.Format( _
                                  "UPDATE CV_Resources " & _
                                  "SET " & _
                                  "ResourceTitle='{0}', " & _
                                  "filename='{1}', " & _
                                  "FileSize={2} " & _
                                  "WHERE ID={3};", _
                                  resourceTitle.Replace("'", "''"), _
                                  resourceFile.Extension.Replace("'", "''"), _
                                  Int(resourceFile.Length / Div_Kb), _
                                  resourceId)
            MyBase.ExecuteNonQuery(query)
        Catch ex As Exception
            Throw ex
        End Try

        'Propagate ownership
        Try
            ' Permissions are passed on only after the row is complete, in the same way as for
            ' audio chapters.
            Dim permissionManager As New AccessManager(hdlDataConn)
            permissionManager.PropagatePermission _
                        (LibraryMainDb.tnVideos, recordId.ToString, _
                         LibraryMainDb.tnResources, resourceId.ToString)
        Catch ex As Exception
            Throw ex
        End Try

        Return New ClkPackage.Resource With {.ID = resourceId, .Number = resourceNumber, .Path = resourceFile.FullName, .Title = resourceTitle}
    End Function

End Class
