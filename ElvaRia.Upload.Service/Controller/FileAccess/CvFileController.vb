' Housekeeping helpers for the upload service: shared routines write bytes or text to disk, delete
' single files, and sweep temp, state and log folders, while two instance functions find resource
' rows lacking a checksum and fill one in from each resource file. Every sweep goes through the
' private CleanFolder. It deletes files whose names match a regular expression and that are older
' than a cut-off time or larger than a size limit, and it can optionally recurse and prune emptied
' folders. Each folder sweep sits in its own Try block with an empty Catch, so a failure in one
' folder does not stop the later ones. GetResourcesWithoutChecksum returns rows of the type that
' CalculateChecksumForResources consumes; that function hashes each row's file using paths read
' from CvSyncState.LibraryInfo.
Option Strict On
Option Explicit On
Imports System.IO

Namespace Controller.FileAccess
    ''' <summary>
    ''' Instances hold only the disposed flag; the Shared members need no instance, but the two
    ''' checksum functions are instance members and need a New CvFileController.
    ''' </summary>
    Friend Class CvFileController
        Implements IDisposable

        ''' <summary>
        ''' Set to True by the first Dispose call; only Dispose(Boolean) reads or writes it.
        ''' </summary>
        Private disposed As Boolean = False

#Region " IDisposable Support "

        ' 此程式碼加入由 Visual Basic 新增以正確實作可處置的模式。
        Public Sub Dispose() Implements IDisposable.Dispose
            ' 請勿變更此程式碼。請將清除程式碼放入上方的 Dispose (disposing As Boolean) 覆寫中。
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
            End If

            Me.disposed = True
        End Sub

#End Region

        ''' <summary>
        ''' Write the byte array content to the file.
        ''' </summary>
        ''' <param name="lpStrDesFilePath">The file path.</param>
        ''' <param name="lpArrByte">The byte array</param>
        Public Shared Sub WriteContentToFile(ByVal lpStrDesFilePath As String, ByVal lpArrByte As Byte())
            ' FileMode.Create makes a new file or truncates an existing one, so the bytes replace
            ' any earlier content rather than being appended.
            Using objFileStream As New IO.FileStream( _
                            lpStrDesFilePath, IO.FileMode.Create)
                objFileStream.Write(lpArrByte, 0, lpArrByte.Length)
                objFileStream.Flush()
            End Using
        End Sub

        ''' <summary>
        ''' Text overload with the same overwrite behaviour; with no encoding given, StreamWriter
        ''' writes the string as UTF-8 without a byte-order mark.
        ''' </summary>
        Public Shared Sub WriteContentToFile(ByVal lpStrDesFilePath As String, ByVal lpStrContent As String)
            Using objFileStream As New IO.FileStream _
                        (lpStrDesFilePath, IO.FileMode.Create)
                ' Disposing the writer also closes objFileStream, so the outer Using disposes a
                ' stream that is already closed, which FileStream accepts.
                Using objFileStreamWriter As New StreamWriter(objFileStream)
                    objFileStreamWriter.Write(lpStrContent)
                    objFileStreamWriter.Flush()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Best-effort delete: a Nothing or empty path, or a path with no file, is ignored, and
        ''' errors are logged rather than thrown, so callers cannot tell from the call whether the
        ''' file is gone.
        ''' </summary>
        Public Shared Sub DeleteFileIfExists(ByVal filePath As String)
            If Not String.IsNullOrEmpty(filePath) Then
                If IO.File.Exists(filePath) Then
                    Try
                        ' Resetting attributes to Normal clears ReadOnly, which would otherwise
                        ' make File.Delete throw; this step has its own Try, so if it fails the
                        ' error is logged and the delete is still attempted.
                        IO.File.SetAttributes(filePath, IO.FileAttributes.Normal)
                    Catch ex As Threading.ThreadAbortException
                        ' A thread abort is rethrown by the earlier, more specific Catch, so it
                        ' never reaches the general handler and is not recorded as an ordinary
                        ' error.
                        Throw
                    Catch ex As Exception
                        ElvaRia.Upload.Service.Log.ServiceLog.RecordMessage(ex, Nothing, "{4BD866EA-4F0D-4844-A404-B404193CF5FB}")
                    End Try

                    Try
                        IO.File.Delete(filePath)
                    Catch ex As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ElvaRia.Upload.Service.Log.ServiceLog.RecordMessage(ex, Nothing, "{3D6D0B9B-6AAF-4e35-B4ED-B0246087B6C3}")
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sweeps four folders under the user temp path and then the two state-serializer folders,
        ''' each with its own age limit: 3 hours, 2 hours, 28 days, 24 hours, then 28 days plus a 1
        ''' MB size cap for both state folders.
        ''' </summary>
        Public Shared Sub ClearTempData()
            '**************************************************
            '              Clear Temp Data
            '              Temp3: 
            '              Temp3\ElvaRia\ElvaRiaUtil
            '              Temp3\ElvaRia\ElvaRia Online\Service
            '              Temp3\ElvaRia\Temp
            '**************************************************
            ''' clear temp files which older than 3 hours              
            Try
                ' Long.MaxValue - 1 is larger than any real file, so the size test never fires and
                ' only the age decides which files are deleted.
                Dim _sizeThreshold As Long = Long.MaxValue - 1

                Dim _expiryDate As DateTime = DateTime.Now.AddHours(-3)
                Dim _tempWorkFolder As String = _
                        String.Format("{0}{1}", Path.GetTempPath(), _
                                      "ElvaRia\ElvaRiaUtil\")
                If Directory.Exists(_tempWorkFolder) Then
                    ' The pattern [\w\s]+ is unanchored, so it matches any name containing at
                    ' least one letter, digit, underscore or space; with recursion and
                    ' empty-folder removal on, the whole tree is pruned, and the folder itself
                    ' goes when nothing is left in it.
                    CleanFolder(_tempWorkFolder, "[\w\s]+", _expiryDate, _sizeThreshold, True, True)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _sizeThreshold As Long = Long.MaxValue - 1
                Dim _expiryDate As DateTime = DateTime.Now.AddHours(-2)
                Dim _tempWorkFolder As String = _
                        String.Format("{0}{1}", Path.GetTempPath(), _
                                      "ElvaRia\ElvaRia Online\Service\")
                If Directory.Exists(_tempWorkFolder) Then
                    ' This Service folder lies inside the folder swept in the next block with a
                    ' 28-day limit, so it is visited twice; the stricter 2-hour pass runs first.
                    CleanFolder(_tempWorkFolder, "[\w\s]+", _expiryDate, _sizeThreshold, True, True)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _sizeThreshold As Long = Long.MaxValue - 1
                Dim _expiryDate As DateTime = DateTime.Now.AddDays(-28)
                Dim _tempWorkFolder As String = _
                        String.Format("{0}{1}", Path.GetTempPath(), _
                                      "ElvaRia\ElvaRia Online\")
                If Directory.Exists(_tempWorkFolder) Then
                    CleanFolder(_tempWorkFolder, "[\w\s]+", _expiryDate, _sizeThreshold, True, True)
                End If
                ' CleanFolder can delete the target folder itself once it is empty, so the folder
                ' is created again here and exists after the sweep.
                If Not Directory.Exists(_tempWorkFolder) Then
                    Directory.CreateDirectory(_tempWorkFolder)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _sizeThreshold As Long = Long.MaxValue - 1
                Dim _expiryDate As DateTime = DateTime.Now.AddHours(-24)
                Dim _tempWorkFolder As String = _
                        String.Format("{0}{1}", Path.GetTempPath(), _
                                      "ElvaRia\Temp\")
                If Directory.Exists(_tempWorkFolder) Then
                    CleanFolder(_tempWorkFolder, "[\w\s]+", _expiryDate, _sizeThreshold, True, True)
                End If
                If Not Directory.Exists(_tempWorkFolder) Then
                    Directory.CreateDirectory(_tempWorkFolder)
                End If
            Catch ex As Exception
            End Try


            ''Clear serivce state files. Files that are older than 28 days.
            Try
                ' 1024 * 1024 = 1,048,576 bytes, so a state file larger than 1 MB is removed even
                ' when it is younger than 28 days.
                Dim _sizeThreshold As Long = (1024 * 1024)
                Dim _expiryDate As DateTime = DateTime.Now.AddDays(-28)

                ' The folder comes from StorageDirPath of the generic serializer for RecordState;
                ' the next block does the same for ProcessError.
                Dim _tempWorkFolder As String = ElvaRia.Upload.Components.IPC.ServiceIPC. _
                                                StateSerializer(Of ElvaRia.Upload.Components.IPC. _
                                                ServiceIPC.RecordState).StorageDirPath

                If Directory.Exists(_tempWorkFolder) Then
                    CleanFolder(_tempWorkFolder, "[\d]+.xml", _expiryDate, _sizeThreshold, False, False)
                End If
                If Not Directory.Exists(_tempWorkFolder) Then
                    Directory.CreateDirectory(_tempWorkFolder)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _sizeThreshold As Long = (1024 * 1024)
                Dim _expiryDate As DateTime = DateTime.Now.AddDays(-28)

                Dim _tempWorkFolder As String = ElvaRia.Upload.Components.IPC.ServiceIPC. _
                                                StateSerializer(Of ElvaRia.Upload.Components.IPC. _
                                                ServiceIPC.ProcessError).StorageDirPath

                If Directory.Exists(_tempWorkFolder) Then
                    CleanFolder(_tempWorkFolder, "[\d]+.xml", _expiryDate, _sizeThreshold, False, False)
                End If
                If Not Directory.Exists(_tempWorkFolder) Then
                    Directory.CreateDirectory(_tempWorkFolder)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Sweeps five folders under Logs in the application base directory, each with a 7-day age
        ''' limit and a 5 MB size limit and without recursion; a folder that does not exist is
        ''' skipped, not created.
        ''' </summary>
        Public Shared Sub CleanLogFolders()
            '**************************************************
            '              Clear Logs Folders
            '              Log: 
            '              Logs\ElvaRia Online
            '              Logs\ElvaRia Online\Service
            '              Logs\ElvaRia Online\Service\Video Conversion Logs
            '              Logs\ElvaRia Player Component
            '              Logs\CaptureAndConvert
            '**************************************************
            Try
                Dim _LogPath As String = _
                  Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                          String.Format("{0}", "Logs\"))
                If Directory.Exists(_LogPath) Then
                    '' clear log files which older than 7 days
                    Dim _sizeThreshold As Long = 5 * 1024 * 1024 ''5MB
                    Dim _expiryDate As Date = DateTime.Now.AddDays(-7)

                    ' This needs at least one word or space character right before the log name,
                    ' so the bare "ElvaRiaOnlineGeneralLog.txt" is not matched. With -1, every
                    ' prefixed copy is deleted whatever its age.
                    CleanFolder(_LogPath, "[\w\s]+ElvaRiaOnlineGeneralLog.txt", _expiryDate, -1)
                    ' With [\w\s]* the bare log name matches as well, so it stays only while
                    ' written within the last 7 days and no larger than 5,242,880 bytes; for
                    ' example, a 6 MB log written an hour ago is still deleted.
                    CleanFolder(_LogPath, "[\w\s]*ElvaRiaOnlineGeneralLog[\w\s]*.txt", _expiryDate, _sizeThreshold)

                    'ElvaRiaOnlineConversionLog
                    CleanFolder(_LogPath, "[\w\s]+ElvaRiaOnlineConversionLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*ElvaRiaOnlineConversionLog[\w\s]*.txt", _expiryDate, _sizeThreshold)

                    'ElvaRiaOnlineUploadLog
                    CleanFolder(_LogPath, "[\w\s]+ElvaRiaOnlineUploadLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*ElvaRiaOnlineUploadLog[\w\s]*.txt", _expiryDate, _sizeThreshold)

                End If
            Catch ex As Exception
            End Try

            Try
                Dim _LogPath As String = _
                        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                        String.Format("{0}{1}", "Logs\", _
                                      "ElvaRia Online\Service\"))
                If Directory.Exists(_LogPath) Then
                    '' clear log files which older than 7 days
                    Dim _sizeThreshold As Long = 5 * 1024 * 1024 ''5MB
                    Dim _expiryDate As Date = DateTime.Now.AddDays(-7)

                    ' Same two-pass scheme as the Logs root: the + pattern removes every prefixed
                    ' copy whatever its age, and then the * pattern applies the age and size
                    ' limits to the rest, including the bare MainLog.txt.
                    CleanFolder(_LogPath, "[\w\s]+MainLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*MainLog[\w\s]*.txt", _expiryDate, _sizeThreshold)

                    CleanFolder(_LogPath, "[\w\s]+ConversionLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*ConversionLog[\w\s]*.txt", _expiryDate, _sizeThreshold)

                    CleanFolder(_LogPath, "[\w\s]+NetworkLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*NetworkLog[\w\s]*.txt", _expiryDate, _sizeThreshold)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _LogPath As String = _
                        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                          String.Format("{0}{1}Video Conversion Logs\", "Logs\", _
                                        "ElvaRia Online\Service\"))
                If Directory.Exists(_LogPath) Then
                    '' clear log files which older than 7 days
                    Dim _sizeThreshold As Long = 5 * 1024 * 1024 ''5MB
                    Dim _expiryDate As Date = DateTime.Now.AddDays(-7)
                    ' [\w\s]* may match nothing and the dot matches any character, so this covers
                    ' any file whose name has at least one character followed by txt; each such
                    ' file older than 7 days or over 5 MB is removed.
                    CleanFolder(_LogPath, "[\w\s]*.txt", _expiryDate, _sizeThreshold)
                    ' Then a name with 16 or more word characters, a run of digits, one or more
                    ' word or space characters, any character and txt is deleted whatever its age;
                    ' for example, abcdefghijklmnop123 log.txt matches.
                    CleanFolder(_LogPath, "[\w]{16,}[\d]+[\w\s]+.txt", _expiryDate, -1)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _LogPath As String = _
                        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                          String.Format("{0}ElvaRia Player Component\", "Logs\"))
                If Directory.Exists(_LogPath) Then
                    '' clear log files which older than 7 days
                    Dim _sizeThreshold As Long = 5 * 1024 * 1024 ''5MB
                    Dim _expiryDate As Date = DateTime.Now.AddDays(-7)
                    CleanFolder(_LogPath, "[\w\s]+PlayerLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*PlayerLog[\w\s]*.txt", _expiryDate, _sizeThreshold)
                End If
            Catch ex As Exception
            End Try

            Try
                Dim _LogPath As String = _
                        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                          String.Format("{0}CaptureAndConvert\", "Logs\"))
                If Directory.Exists(_LogPath) Then
                    '' clear log files which older than 7 days
                    Dim _sizeThreshold As Long = 5 * 1024 * 1024 ''5MB
                    Dim _expiryDate As Date = DateTime.Now.AddDays(-7)
                    ' Same prefixed-copy and age-or-size passes as the other log folders, applied
                    ' to CacLog.txt.
                    CleanFolder(_LogPath, "[\w\s]+CacLog.txt", _expiryDate, -1)
                    CleanFolder(_LogPath, "[\w\s]*CacLog[\w\s]*.txt", _expiryDate, _sizeThreshold)
                End If
            Catch ex As Exception
            End Try


        End Sub

        Public Shared Sub CleanErrorStateFiles()
            '' clear error state files which older than 7 days
            Try
                Dim _expiryDate As Date = DateTime.Now.AddDays(-7)

                Dim _tempWorkFolder As String = ElvaRia.Upload.Components.IPC.ServiceIPC. _
                                                StateSerializer(Of ElvaRia.Upload.Components.IPC. _
                                                ServiceIPC.ProcessError).StorageDirPath
                ' The call is non-recursive and does not remove folders, so the error state folder
                ' itself stays even when it is emptied.
                If Not String.IsNullOrEmpty(_tempWorkFolder) AndAlso Directory.Exists(_tempWorkFolder) Then
                    CleanFolder(_tempWorkFolder, "[\d]+.xml", _expiryDate, -1)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Returns False only when the chapter maps to a record (ID above 0) whose home status has
        ''' bit 32 clear; a missing record or a status with that bit set gives True. For example,
        ''' status 40 (32 + 8) gives True and status 8 gives False.
        ''' </summary>
        Private Shared Function RemovedFromErrorList(ByVal datasource As Controller.DatabaseAccess.CvLibraryDataSource, ByVal chapterId As Integer) As Boolean
            Dim _recordId As Integer = datasource.GetRecordID(chapterId)
            If _recordId > 0 Then
                Dim _recordStatus As Integer = datasource.GetRecordHomeStatus(_recordId)
                If (_recordStatus And 32) = 0 Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Deletes files directly in targetDirPath whose name matches filePattern anywhere, since
        ''' the regex is unanchored; a file that cannot be deleted is skipped silently, but errors
        ''' from listing the directory are not caught here and reach the caller's Try.
        ''' </summary>
        Private Shared Sub CleanFolder(ByVal targetDirPath As String, ByVal filePattern As String, _
                       ByVal expiryDate As DateTime, ByVal maxFileSize As Long, _
                       ByVal recursively As Boolean, ByVal removeEmptyFolder As Boolean)
            Dim _tempWorkFolder As New IO.DirectoryInfo(targetDirPath)
            Dim _regex As New Text.RegularExpressions.Regex(filePattern)

            For Each targetFileInfo As IO.FileInfo In _
               _tempWorkFolder.GetFiles().Where(Function(f) (_regex.IsMatch(f.Name) AndAlso _
                                                (f.LastWriteTime < expiryDate OrElse f.Length > maxFileSize))). _
                                                       Select(Function(fileInfo) fileInfo)

                Try
                    targetFileInfo.Delete()
                Catch
                End Try
            Next
            ' Subfolders are cleaned before this folder is tested for emptiness, so children that
            ' empty out and delete themselves let this folder go in the same pass.
            If recursively Then
                For Each tempChildFolder As System.IO.DirectoryInfo In _
                        _tempWorkFolder.GetDirectories()
                    'clean sub folders
                    CleanFolder(tempChildFolder.FullName, filePattern, expiryDate, _
                                maxFileSize, recursively, removeEmptyFolder)
                Next
            End If
            ' The folder is listed again after the deletions; it stays while any file, matching or
            ' not, or any subfolder remains, and the target folder itself is deleted when empty.
            If removeEmptyFolder Then
                Try
                    If _tempWorkFolder.GetDirectories().Length = 0 AndAlso _
                    _tempWorkFolder.GetFiles().Length = 0 Then
                        '' remove empty folders
                        _tempWorkFolder.Delete()
                    End If
                Catch
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Four-argument form used by the log and error sweeps: top level only, with no folder
        ''' removal.
        ''' </summary>
        Private Shared Sub CleanFolder(ByVal targetDirPath As String, ByVal filePattern As String, _
                       ByVal expiryDate As DateTime, ByVal maxFileSize As Long)
            CleanFolder(targetDirPath, filePattern, expiryDate, maxFileSize, _
                                        False, False)
        End Sub

        ''' <summary>
        ''' Builds a new list on each call holding the CV_Resources rows of datasource.RawData whose
        ''' Checksum is Nothing or empty; an empty list means every row already has a checksum.
        ''' </summary>
        Public Function GetResourcesWithoutChecksum(datasource As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource) As List(Of  _
                FenviNor.ElvaRiaVideo.CV_ResourcesRow)
            Dim _resourcesTable As _
                    FenviNor.ElvaRiaVideo.CV_ResourcesDataTable = _
                        datasource.RawData.CV_Resources
            Return (From resourceRow As FenviNor. _
                ElvaRiaVideo.CV_ResourcesRow In _resourcesTable _
                Where String.IsNullOrEmpty(resourceRow.Checksum) _
                Select resourceRow).ToList()
        End Function

        ''' <summary>
        ''' Hashes each listed resource file with MD5 and stores the result through
        ''' datasource.UpdateResourceChecksum. Returns False when the binary data path is empty, the
        ''' database file is missing or an error escapes the loop; otherwise it returns True, even
        ''' if some rows failed, because those are only logged.
        ''' </summary>
        Public Function CalculateChecksumForResources(datasource As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource, _
                                                       resourceList As List(Of _
                    FenviNor.ElvaRiaVideo.CV_ResourcesRow)) As Boolean
            ' If LibraryInfo is Nothing, the first property read throws inside the Try, so the
            ' error is logged and the function returns False.
            Dim _libraryInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
            Dim _cvCalculator As FenviNor.CvCalculator = Nothing
            Try
                If String.IsNullOrEmpty(_libraryInfo.BinaryDataPath) Then
                    Upload.Service.Log.ServiceLog.RecordMessage(Nothing, "Cannot find the binary data path while trying to calculate the checksum for resources.", "{1BFE00AD-4B52-49ce-95CD-7A82B12CA97A}")
                    Return False
                End If

                If String.IsNullOrEmpty(_libraryInfo.DatabasePath) Then
                    Upload.Service.Log.ServiceLog.RecordMessage(Nothing, "Cannot find the database file path path while trying to calculate the checksum for resources.", "{47BC1A67-3879-41DD-852D-A261966CE155}")
                End If

                ' An empty DatabasePath is only logged above and then reaches this test, where
                ' File.Exists of an empty string is False, so the function still returns False.
                If Not IO.File.Exists(_libraryInfo.DatabasePath) Then
                    Upload.Service.Log.ServiceLog.RecordMessage(Nothing, "Cannot find the binary data path while trying to calculate the checksum for resources.", "{40B4BF33-1931-40c1-A232-D82F805C989E}")
                    Return False
                End If

                ' Created only after the checks pass, so an early return leaves it Nothing and the
                ' Finally has nothing to dispose.
                _cvCalculator = New FenviNor.CvCalculator()

                Dim _cvDataFolder As String = _libraryInfo.BinaryDataPath
                For Each resourceRow As FenviNor.ElvaRiaVideo. _
                      CV_ResourcesRow In resourceList
                    Dim resourceId As Integer = resourceRow.ID
                    Dim resourceFileName As String = resourceRow.Filename

                    Dim resourceFilePath As String = String.Empty
                    Dim resourceChecksum As String = String.Empty

                    Try
                        ' The file name is the ID and the stored name joined with no separator: ID
                        ' 42 with Filename intro.png gives <BinaryDataPath>\Resources\42intro.png.
                        resourceFilePath = IO.Path.Combine(_cvDataFolder, _
                                                        "Resources\", _
                                                        String.Format("{0}{1}", _
                                                                        resourceId, _
                                                                        resourceFileName))

                        If IO.File.Exists(resourceFilePath) Then
                            resourceChecksum = _cvCalculator.MD5CalcFile(resourceFilePath)
                            ' An empty hash is logged and the row keeps its empty checksum, so the
                            ' row shows up again in the next GetResourcesWithoutChecksum result.
                            If Not String.IsNullOrEmpty(resourceChecksum) Then
                                datasource.UpdateResourceChecksum(resourceId, resourceChecksum)
                            Else
                                Upload.Service.Log.ServiceLog.RecordMessage(Nothing, _
                                                                                                       String.Format("Cannot calculate checksum for a resource file. Resource ID: {0}; Resource Title: {1}", _
                                                                                                                resourceRow.ID, resourceRow.ResourceTitle), "{1EFDBCF9-0285-42D6-8C75-74F8160128E6}")
                            End If
                        Else
                            Upload.Service.Log.ServiceLog.RecordMessage(Nothing, _
                                                             String.Format("Resource file does not exist. Resource Title: {0}; File Path: {1}", _
                                                                 resourceRow.ResourceTitle, resourceFilePath), "{158B527B-946E-4c58-8EFE-F8B0A1F2C8BC}")
                        End If
                    Catch ex As System.Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ' Errors for one row are logged and the loop continues with the next
                        ' resource, so one bad file does not end the batch.
                        ElvaRia.Upload.Service.Log.ServiceLog.RecordMessage(ex, Nothing, "{EEFF609A-21F1-402e-83CB-217C48325F13}")
                    End Try
                Next

                Return True
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ElvaRia.Upload.Service.Log.ServiceLog.RecordMessage(ex, _
                   "Cannot calculate checksume for sync video.", "{56BED37A-5EA6-423f-B001-E7D6E734A395}")
                Return False
            Finally
                ' Runs on every exit path, including the early False returns and a rethrown thread
                ' abort.
                If _cvCalculator IsNot Nothing Then _cvCalculator.Dispose()
            End Try
        End Function

    End Class
End Namespace
