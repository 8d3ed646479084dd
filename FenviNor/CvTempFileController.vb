' Hands out temp file paths inside a per-instance directory made of the root temp path, a fixed
' two-level prefix and a fresh GUID, and records the paths flagged for automatic deletion.
' TempPath creates that directory on first use. Dispose deletes the tracked files, then prunes
' expired entries, then force-deletes the instance directory. Finally it prunes expired leftovers
' under the shared prefix directory, which other instances also use. Files that fail to delete
' stay in the list so a later ClearTempFiles call can retry them.
Imports System.IO
Imports System.Threading

Public Class CvTempFileController
    Implements IDisposable

    Private disposed As Boolean = False

#Region "Constant"

    Friend Const DEFAULT_TEMP_DIRECTORY_NAME As String = "Temp\"
#End Region


#Region "Intenral Variable"

    Private Const DEFAULT_TEMP_FILE_EXTENSION As String = ".tmp"

    ''' <summary>
    ''' A dedicated lock object used only to serialise directory creation in TempPath.
    ''' </summary>
    Private tempDirCreationLock As Object
    Private rootDirPath As String
    Private mainTmpDirName As String
    'Temp file list, to keep track of the temp file awaiting for deleting
    Private tempFileList As List(Of String)

#End Region


#Region "Property"

    Public Property DeleteTempDirectoryRecursively() As Boolean


    ''' <summary>
    ''' Defaults to one day. Files and directories last accessed before now minus this period count
    ''' as expired.
    ''' </summary>
    Public Property DataExpiryPeriod() As TimeSpan

#End Region

    ''' <summary>
    ''' Existence is checked before taking the lock and again inside CreateDirectoryIfNotExists, so
    ''' concurrent callers create the directory once. Both parts end with a separator, so the result
    ''' does too, and GetTempFile relies on this when it appends a file name.
    ''' </summary>
    Public ReadOnly Property TempPath() As String

        Get
            Dim strTempPathWithoutFile As String = Path.Combine(Me.RootTempDirPath, Me.MainTempDirName)
            If Not Directory.Exists(strTempPathWithoutFile) Then
                SyncLock Me.tempDirCreationLock
                    CreateDirectoryIfNotExists(strTempPathWithoutFile)
                End SyncLock
            End If
            Return strTempPathWithoutFile
        End Get
    End Property

    Public Property RootTempDirPath() As String
        Get
            Return rootDirPath
        End Get
        Set(ByVal value As String)
            ' Null or empty falls back to the system temp path. Any other value is resolved to a
            ' full path with one trailing separator, so "C:\Work" becomes "C:\Work\".
            If String.IsNullOrEmpty(value) = True Then
                Me.rootDirPath = Me.FormatToFullDirPath(System.IO.Path.GetTempPath())
            Else
                Me.rootDirPath = Me.FormatToFullDirPath(value)
            End If

        End Set
    End Property

    Public Property MainTempDirName() As String
        Get
            Return Me.mainTmpDirName
        End Get
        Set(ByVal value As String)
            ' Null or empty values are ignored, which keeps the GUID-based default.
            If String.IsNullOrEmpty(value) = False Then
                Me.mainTmpDirName = Me.FormatWithDirSeparator(value)
            End If
        End Set
    End Property

#Region "Constructor & Initialization"

    Public Sub New()
        Me.InitializeAttributes()
    End Sub

    ''' <summary>
    ''' A Nothing root reaches the RootTempDirPath setter, which then selects the system temp path.
    ''' </summary>
    Public Sub New(ByVal mainTempDirName As String)
        Me.New(Nothing, mainTempDirName)
    End Sub

    Public Sub New(ByVal rootTempDirPath As String, ByVal mainTempDirName As String)
        Me.New()
        Me.RootTempDirPath = rootTempDirPath
        Me.MainTempDirName = mainTempDirName
    End Sub


    ''' <summary>
    ''' Every constructor reaches this through the Me.New() chain, so each instance gets its own
    ''' GUID subfolder.
    ''' </summary>
    Protected Sub InitializeAttributes()
        'Refer to the warning: http://msdn2.microsoft.com/en-us/library/system.threading.monitor.aspx
        Me.tempDirCreationLock = New Object
        Me.rootDirPath = Me.FormatToFullDirPath(System.IO.Path.GetTempPath())
        Me.mainTmpDirName = String.Format("{0}{1}\", "ElvaRia\ElvaRiaUtil\", Guid.NewGuid.ToString())
        Me.tempFileList = New List(Of String)
        Me.DataExpiryPeriod = New TimeSpan(1, 0, 0, 0)
        Me.DeleteTempDirectoryRecursively = True
    End Sub

#End Region


#Region "Public Method"

    ''' <summary>
    ''' Always returns True; a failed creation surfaces as an exception instead.
    ''' </summary>
    Public Shared Function CreateDirectoryIfNotExists(ByVal targetDirPath As String) As Boolean
        If Not Directory.Exists(targetDirPath) Then
            Directory.CreateDirectory(targetDirPath)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Attributes are reset first so that read-only files can be deleted. Returns True when the
    ''' file is already absent, and False only for an empty path or a caught exception.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal targetFilePath As String) As Boolean
        Try
            If String.IsNullOrEmpty(targetFilePath) Then
                Return False
            End If
            If File.Exists(targetFilePath) Then
                File.SetAttributes(targetFilePath, FileAttributes.Normal)
            End If
            If File.Exists(targetFilePath) Then
                File.Delete(targetFilePath)
            End If

            Return True
        Catch lpThreadAbortEx As ThreadAbortException
            Throw
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' With a one-day period at noon, expiredDate is noon of the previous day, and files last
    ''' accessed before then are deleted. A subdirectory is recursed into only when it has itself
    ''' expired. Errors are written to the console, and a ThreadAbortException is rethrown.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal targetDirPath As String, ByVal deleteSubdirectories As Boolean, ByVal expiryPeriod As TimeSpan)
        Dim dirInfo As DirectoryInfo = Nothing
        Dim expiredDate As Date = DateTime.Now.Subtract(expiryPeriod)
        Try
            dirInfo = New DirectoryInfo(targetDirPath)
            If dirInfo.Exists = False Then
                Return
            End If

            For Each currentFile As FileInfo In dirInfo.GetFiles()
                If Date.Compare(currentFile.LastAccessTime, expiredDate) < 0 Then
                    DeleteFile(currentFile.FullName)
                End If
            Next

            'Search all the subcurrentFile information
            If deleteSubdirectories = True Then
                Dim currentSubDir As DirectoryInfo = Nothing
                For Each currentSubDir In dirInfo.GetDirectories()
                    If Date.Compare(currentSubDir.LastAccessTime, expiredDate) < 0 Then
                        CvTempFileController.DeleteDirectory(currentSubDir.FullName, deleteSubdirectories, expiryPeriod)
                    End If
                Next
            End If

            'Delete the current sub currentFile information
            If Date.Compare(dirInfo.LastAccessTime, expiredDate) < 0 Then
                ' The directory is removed only when pruning has left it empty, because
                ' Delete(False) would fail on a non-empty directory.
                If dirInfo.GetFiles().Length = 0 AndAlso dirInfo.GetDirectories().Length = 0 Then
                    dirInfo.Delete(False)
                End If
            End If
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Leading and trailing dots are trimmed and one dot is added back, so "tmp", ".tmp" and
    ''' "..tmp" all give ".tmp". Only a path is built and no file is created, although reading
    ''' TempPath creates the directory.
    ''' </summary>
    Public Function GetTempFile(ByVal fileNameWithoutExtension As String, ByVal extension As String, ByVal autoDelete As Object) As String
        Dim strResultFilePath As String = String.Empty
        Dim strTmpFileName As String = String.Empty
        extension = extension.Trim(".")
        extension = "." + extension
        strTmpFileName = fileNameWithoutExtension + extension
        strResultFilePath = Me.TempPath + strTmpFileName
        If autoDelete Then
            Me.AddToAutoDeleteList(strResultFilePath)
        End If
        Return strResultFilePath
    End Function

    Public Function GetTempFile(ByVal extension As String, ByVal autoDelete As Boolean) As String
        Return Me.GetTempFile(Guid.NewGuid().ToString(), extension, autoDelete)

    End Function

    ''' <summary>
    ''' Uses a GUID name, the .tmp extension and automatic deletion.
    ''' </summary>
    Public Function GetTempFile() As String
        Return Me.GetTempFile(CvTempFileController.DEFAULT_TEMP_FILE_EXTENSION, True)
    End Function

    Public Sub AddToAutoDeleteList(ByVal filePath As String)
        If (String.IsNullOrEmpty(filePath)) Then
            Return
        End If
        SyncLock Me.tempFileList
            ' The path is stored in full form, and duplicates are not filtered.
            Me.tempFileList.Add(Path.GetFullPath(filePath))
        End SyncLock
    End Sub


    ''' <summary>
    ''' The list is cleared and the failed paths are re-added, so only the undeleted files remain
    ''' tracked. Exceptions other than thread aborts are swallowed.
    ''' </summary>
    Public Sub ClearTempFiles()
        Dim tempCannotdeletedFiles As New List(Of String)
        Try
            SyncLock Me.tempFileList
                For Each itrFilePath As String In Me.tempFileList
                    If DeleteFile(itrFilePath) = False Then
                        tempCannotdeletedFiles.Add(itrFilePath)
                    End If
                Next
                Me.tempFileList.Clear()
            End SyncLock

            If tempCannotdeletedFiles.Count > 0 Then
                SyncLock Me.tempFileList
                    Me.tempFileList.AddRange(tempCannotdeletedFiles)
                End SyncLock
            End If
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Trims whitespace and collapses any trailing separators to exactly one, so " a\b\\ " becomes
    ''' "a\b\".
    ''' </summary>
    Private Function FormatWithDirSeparator(ByVal originalDirPart As String) As String
        Dim strResult As String = Nothing
        If originalDirPart Is Nothing Then
            originalDirPart = String.Empty
        Else
            strResult = originalDirPart.Trim()
        End If
        strResult = strResult.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
        Return strResult
    End Function

    ''' <summary>
    ''' A relative path is resolved against the current working directory before the trailing
    ''' separator is normalised.
    ''' </summary>
    Private Function FormatToFullDirPath(ByVal originalDirPath As String) As String
        If originalDirPath Is Nothing Then
            originalDirPath = String.Empty
        End If
        Return Path.GetFullPath(originalDirPath).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Each read of TempPath recreates the directory if it is missing. The forced recursive delete
    ''' removes the instance directory even when its contents have not expired, and its errors are
    ''' ignored.
    ''' </summary>
    Private Sub ClearTempData()
        Me.ClearTempFiles()
        CvTempFileController.DeleteDirectory(Me.TempPath, Me.DeleteTempDirectoryRecursively, Me.DataExpiryPeriod)
        Try
            If Directory.Exists(Me.TempPath) Then
                Directory.Delete(Me.TempPath, True)
            End If
        Catch
        End Try

        CvTempFileController.DeleteDirectory( _
            String.Format("{0}{1}", Me.RootTempDirPath, "ElvaRia\ElvaRiaUtil\"), _
            Me.DeleteTempDirectoryRecursively, Me.DataExpiryPeriod)
    End Sub

#End Region

#Region "IDisposable Members"

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag makes cleanup run at most once.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.ClearTempData()
            Me.disposed = True

        End If
    End Sub


#End Region

End Class
