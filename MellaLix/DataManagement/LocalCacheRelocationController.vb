' Moves a video library's local cache files from one directory to another on a thread-pool worker,
' then repoints the machine's settings at the new directory. StartRelocating queues Relocate,
' which runs a fixed sequence: check registry access, load categories, records and chapters into
' one RelocationParameter, walk the category tree to move each chapter's cached files, then
' recreate the network share and write the new paths. The shared flags runningLock and stopping
' let the caller see or cancel a run, and every stop check turns into an
' OperationCanceledException. The three events report start, success or abort from the worker
' thread.
Imports ElvaRia.Components.OS
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Utility.XmlSerializer
Imports FenviNor
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.Net
Imports System.Threading

Namespace DataManagement
    Friend Class LocalCacheRelocationController
        Implements IDisposable, IServiceProvider

        ''' <summary>
        ''' Set after the first Dispose call so later calls skip the cancellation and the container
        ''' disposal.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' A worker that is still running sees this flag at its next stop check and aborts,
                ' so disposal does not wait for file moves to finish.
                Me.stopping = True

                ' Signal child thread to stop.
                Try
                    Me.services.Dispose()
                Catch
                End Try
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ' IServiceProvider
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            ' Guards against a missing container; otherwise lookup is left to the
            ' ServiceContainer, which falls back to the parent provider given to the constructor.
            If Me.services Is Nothing Then
                Return Nothing
            Else
                Return Me.services.GetService(serviceType)
            End If
        End Function

        ''' <summary>
        ''' All three events are raised on the thread-pool thread that runs Relocate, not on the
        ''' thread that called StartRelocating.
        ''' </summary>
        Public Event ProcedureStarted As EventHandler(Of LocalCacheRelocationEventArgs)
        Public Event ProcedureCompleted As EventHandler(Of LocalCacheRelocationEventArgs)
        Public Event ProcedureAborted As EventHandler(Of LocalCacheRelocationEventArgs)
        Public ReadOnly Property Running() As Boolean
            Get
                ' runningLock holds 1 while a run owns the controller and 0 when idle.
                Return (Me.runningLock = 1)
            End Get
        End Property

        ' Share name used for "remotely" storing the local cache
        Private Const LOCAL_CACHE_SHARE_NAME As String = "ElvaRiaLocalCache$"

        ''' <summary>
        ''' runningLock is only changed through ThreadSafeAccessor; stopping is set by
        ''' StopRelocating or Dispose and cleared when each run ends.
        ''' </summary>
        Private services As ServiceContainer, runningLock As Integer, stopping As Boolean
        Private cacheFileFormat As String
        ''' <summary>
        ''' For each chapter checksum, one cached file per listed location is moved, so up to five
        ''' files per chapter.
        ''' </summary>
        Private cachedFileLocations As List(Of DataLocations)

        Public Sub New(parentProvider As IServiceProvider)
            ' Services not registered here are looked up in parentProvider, which is where the
            ' progress displayer, data reader and data source come from.
            Me.services = New ServiceContainer(parentProvider)
            Me.runningLock = 0
            Me.stopping = False
            Me.cacheFileFormat = "MP4"
            Me.cachedFileLocations = New List(Of DataLocations) From
                {
                    DataLocations.Preview1,
                    DataLocations.Preview2,
                    DataLocations.Preview3,
                    DataLocations.Preview4,
                    DataLocations.Original
                }
        End Sub

        Public Sub StartRelocating(ByVal sourceDirPath As String, ByVal destinationDirPath As String)
            ' A run is queued only when AcquireAccess returns True; otherwise the call returns
            ' without starting anything and the caller gets no event.
            If ThreadSafeAccessor.AcquireAccess(Me.runningLock) = True Then
                ' Start a thread
                Me.stopping = False
                Dim para As New RelocationParameter With
                {
                    .SourceDirPath = sourceDirPath,
                    .DestinationDirPath = destinationDirPath
                }
                ThreadPool.QueueUserWorkItem(AddressOf Relocate, para)
            End If
        End Sub
        ''' <summary>
        ''' Only raises the flag; the worker stops at its next check, so a file move that has
        ''' already begun is completed first.
        ''' </summary>
        Public Sub StopRelocating()
            If Me.runningLock = 1 Then
                ' Signal to stop the running process
                Me.stopping = True
            End If
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread; its Finally block is the only place the run flag is
        ''' released, so every exit path must pass through it.
        ''' </summary>
        Private Sub Relocate(state As Object)
            Dim para As RelocationParameter = CType(state, RelocationParameter)
            Dim args As New LocalCacheRelocationEventArgs With
            {
                .DestinationDirPath = para.DestinationDirPath,
                .SourceDirPath = para.SourceDirPath
            }

            ' Initialize the progress bar
            Dim progressDisplayer As IProgressDisplayer =
                Me.GetService(Of IProgressDisplayer)()
            ' Cancellation and failures share one path: any exception, OperationCanceledException
            ' included, ends in ProcedureAborted with the exception in ErrorOccurred.
            Try

                ' The procedure is going to start...
                Me.OnProcedureStarted(args)

                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If

                ' Initialize progress counter with zero percent
                progressDisplayer.Progress = 0
                progressDisplayer.Message = "Relocating local cache data..."

                ' Step: Verify the registry access
                Me.VerifyRegistryAccess(para)

                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If

                ' Step:Retrieve library metadata
                Me.RetrieveLibraryData(para)

                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If

                ' Step:Relocate the local cache data
                Me.RelocateCacheData(para)

                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If

                ' Step: Update settings
                Me.UpdateLocalCacheSettings(para)

                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If

                ' Reached only when no step threw and no stop was requested after the settings
                ' update.
                progressDisplayer.Message = "Relocation completed."

                ' The procedure has completed.
                Me.OnProcedureCompleted(args)
            Catch ex As Exception
                ' For a cancelled run this shows the default message of
                ' OperationCanceledException.
                progressDisplayer.Message = String.Format("Relocation failed. {0}", ex.Message)
                args.ErrorOccurred = ex
                Me.OnProcedureAborted(args)
            Finally
                ' Reset here so a stop request that arrived late does not carry over into the next
                ' run.
                Me.stopping = False
                ThreadSafeAccessor.ReturnAccess(Me.runningLock)
            End Try
        End Sub

        Private Sub VerifyRegistryAccess(para As RelocationParameter)
            Dim rp As New System.Security.Permissions.RegistryPermission(
                System.Security.Permissions.RegistryPermissionAccess.AllAccess, "SOFTWARE\ElvaRia\ElvaRia Library")
            ' Demand checks code-access rights; opening the key for writing throws when the account
            ' lacks write access, which aborts the run before any file is moved.
            rp.Demand()
            Using ckey As Microsoft.Win32.RegistryKey =
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
            End Using
        End Sub
        ''' <summary>
        ''' Loads everything the move needs before any file is touched, and stores it on para for
        ''' RelocateCacheData and DisplayProgress.
        ''' </summary>
        Private Sub RetrieveLibraryData(para As RelocationParameter)

            Dim progressDisplayer As IProgressDisplayer =
                Me.GetService(Of IProgressDisplayer)()
            Dim dataReader As LibraryDataReader =
                Me.GetService(Of LibraryDataReader)

            ' Read in category list
            progressDisplayer.Message = "Retrieving categories..."
            Dim categories As Dictionary(Of Integer, CvCategory) = dataReader.GetLibraryCategoryList(Of CvCategory)()

            ' Read in records (assets) list
            progressDisplayer.Message = "Retrieving videos..."
            Dim records As New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
            ' Fills records in place, grouped by object type, using the category dictionary just
            ' read.
            dataReader.LoadRecordListInTypeGroup(
                categories, records)

            ' Extract the video chapters
            progressDisplayer.Message = "Retrieving video chapters..."
            Dim videoChapters As New Dictionary(Of Integer, CvdvAttachedFile)
            ' records(ClkPackage.ObjectType.Video) throws KeyNotFoundException when the loader
            ' produced no video group, which aborts the whole run.
            dataReader.LoadChapterList(
                ClkPackage.ObjectType.Video, records(ClkPackage.ObjectType.Video), videoChapters)
            ' The number of video chapters is the denominator of the progress percentage.
            Dim totalNumberOfChapters As Integer = videoChapters.Keys.Count

            ' Setting parameter list
            para.Categories = categories
            para.Records = records
            para.Chapters = videoChapters
            ' The counter starts at zero here and is raised once per chapter processed, whether
            ' its move succeeded or not.
            para.TotalNumberOfRelocatedChapters = 0
            para.TotalNumberOfChapters = totalNumberOfChapters
        End Sub
        ''' <summary>
        ''' Prepares the destination cache directory, then starts the recursive walk at category ID
        ''' 0 for video records only.
        ''' </summary>
        Private Sub RelocateCacheData(para As RelocationParameter)

            ' Make sure the directory exists
            Try
                Dim destinationCacheDirPath As String = FilePathFinder.GetCachedFileDirPath(para.DestinationDirPath)
                If Not (IO.Directory.Exists(destinationCacheDirPath)) Then
                    IO.Directory.CreateDirectory(destinationCacheDirPath)
                End If
            Catch ex As Exception
                ' Wraps any directory failure so the abort message names the setup step rather
                ' than a raw IO error.
                Throw New Exception("Unable to setup local cache directory.", ex)
            End Try
            If Me.stopping Then
                Throw New OperationCanceledException
            End If

            ' Start with root category
            Dim categoryId As Integer = 0, recordType As ClkPackage.ObjectType = ClkPackage.ObjectType.Video
            RelocateCacheData(para, categoryId, recordType)
        End Sub
        ''' <summary>
        ''' Moves the chapters of records directly in categoryId, then recurses into its child
        ''' categories, so the walk is depth-first.
        ''' </summary>
        Private Sub RelocateCacheData(para As RelocationParameter,
                                      ByVal categoryId As Integer,
                                      ByVal recordType As ClkPackage.ObjectType)
            ' Move the assets of current category
            Dim progressDisplayer As IProgressDisplayer =
                Me.GetService(Of IProgressDisplayer)()
            ' Stays Nothing when categoryId is not a key, as for the starting ID 0 when no
            ' category has that ID.
            Dim currentCategory As CvCategory = Nothing
            If para.Categories.ContainsKey(categoryId) Then
                currentCategory = para.Categories(categoryId)
            End If
            ' Records whose Category is Nothing never match any ID, so their files are never moved
            ' by this walk.
            Dim categorizedRecords =
                From r In para.Records(recordType).Values
                Where ((Not r.Category Is Nothing) AndAlso r.Category.ID = categoryId)
                Order By r.Title
            For Each record In categorizedRecords
                Dim attachedChapters = record.Chapters
                ' Records without chapters are skipped without a stop check or a progress update.
                If Not (attachedChapters Is Nothing OrElse attachedChapters.Count <= 0) Then
                    ' Check if signal to stop?
                    If Me.stopping Then
                        Throw New OperationCanceledException
                    End If
                    Dim recordId As Integer = record.ID,
                        recordTitle As String = record.Title
                    progressDisplayer.Message =
                        String.Format("Relocating {0}...", recordTitle)
                    Dim orderedAttachedChapters =
                        From c In attachedChapters.Values
                        Order By c.Number
                    For Each c As CvdvAttachedFile In orderedAttachedChapters
                        ' Check if signal to stop?
                        If Me.stopping Then
                            Throw New OperationCanceledException
                        End If
                        Dim chapterNumber As Integer = c.Number,
                            checksum As String = c.Checksum
                        Try
                            progressDisplayer.Message =
                                String.Format("Relocating {0}, Chapter {1}...", recordTitle, chapterNumber)

                            ' Relocating the cached file
                            Me.RelocateCacheData(
                                para.SourceDirPath,
                                para.DestinationDirPath,
                                checksum, cacheFileFormat,
                                cachedFileLocations)
                        Catch ex As Exception
                            ' A failed chapter is only reported on the progress display; the walk
                            ' continues with the next chapter.
                            progressDisplayer.Message =
                                String.Format("Error occurred while moving {0}. {1}", checksum, ex.ToString())
                        Finally
                            ' Counted in Finally so the percentage still advances past chapters
                            ' that failed to move.
                            para.TotalNumberOfRelocatedChapters += 1
                            Me.DisplayProgress(progressDisplayer, para)
                        End Try
                    Next
                End If
            Next

            ' Move the assets of sub categories
            Dim subCategories As IEnumerable(Of CvCategory) = Nothing
            ' With no current category, every category whose parent is Nothing or has ID 0 is
            ' treated as top level; these are not sorted by title.
            If currentCategory Is Nothing Then
                ' Take all first level records
                subCategories = From c In para.Categories.Values
                                Where (c.Parent Is Nothing OrElse c.Parent.ID = 0)
            Else
                ' Children of a known category are walked in title order.
                Dim categorizedSubCategories =
                    From c As CvCategory In currentCategory.Children
                subCategories = From c In categorizedSubCategories
                                Order By c.Title
            End If
            For Each subCategory In subCategories
                ' Check if signal to stop?
                If Me.stopping Then
                    Throw New OperationCanceledException
                End If
                RelocateCacheData(para, subCategory.ID, recordType)
            Next
        End Sub
        ''' <summary>
        ''' Moves one chapter's files across all cache locations, each path built by FilePathFinder
        ''' from the directory, checksum and location.
        ''' </summary>
        Private Sub RelocateCacheData(ByVal sourceDirPath As String,
                                      ByVal destinationDirPath As String,
                                      ByVal checksum As String,
                                      ByVal cacheFormat As String,
                                      ByVal locations As List(Of DataLocations))
            ' Move the cached file
            ' Location: Original and preview files
            For Each location In locations
                ' Compose destination path string
                Dim cachedFilePath As String =
                    FilePathFinder.GetCachedFilePath(sourceDirPath, checksum, location)
                Dim destinationPath As String =
                    FilePathFinder.GetCachedFilePath(destinationDirPath, checksum, location)

                ' Relocate the cached file
                If (IO.File.Exists(cachedFilePath) AndAlso Not IO.File.Exists(destinationPath)) Then
                    IO.File.Move(cachedFilePath, destinationPath)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Converts the relocated-chapter counter into a whole percentage on the displayer.
        ''' </summary>
        Private Sub DisplayProgress(displayer As IProgressDisplayer, para As RelocationParameter)
            ' With zero chapters the percentage is left unchanged, which avoids dividing by zero.
            If para.TotalNumberOfChapters > 0 Then
                Dim progress As Double =
                    (para.TotalNumberOfRelocatedChapters * 1.0 / para.TotalNumberOfChapters) * 100.0
                ' CInt rounds halves to even: 1 of 8 chapters gives 12.5, shown as 12, while 3 of
                ' 8 gives 37.5, shown as 38.
                displayer.Progress = CInt(progress)
            End If
        End Sub

        ''' <summary>
        ''' Points the registry, LibraryMain and the running data source at the destination
        ''' directory, so new reads go to the moved files.
        ''' </summary>
        Private Sub UpdateLocalCacheLocalSettings(para As RelocationParameter)
            ' Update the registry of local setting
            Dim cachePath As String = para.DestinationDirPath
            Using ckey As Microsoft.Win32.RegistryKey =
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                ckey.SetValue("LocalCachePath", cachePath)
            End Using
            ' NOTE: It is required to keep the server and ElvaRia Library running on the same machine, 
            '       in order to make the following code works.
            LibraryMain.LocalCachePath = cachePath

            ' Update the runtime data reader
            Dim datasource As DirectLibraryDataSource =
                Me.GetService(Of DirectLibraryDataSource)()
            datasource.LocalCacheDirPath = cachePath
        End Sub
        ''' <summary>
        ''' Returns LOCAL_CACHE_SHARE_NAME unless the registry holds a non-empty
        ''' RemoteLocalCachePath, in which case the share name is taken from that path.
        ''' </summary>
        Private Function GetShareName() As String
            ' Retrieve the configured share name
            ' Case 1: Not configured, return the default value
            ' Case 2: Configured, return the server file path inclduing "\\"
            ' Case 3: Configured, return the network share name
            Dim shareName As String = LOCAL_CACHE_SHARE_NAME
            ' CreateSubKey opens the key when it exists and creates it otherwise, so a missing key
            ' yields the default name.
            Using ckey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                Dim result As Object = ckey.GetValue("RemoteLocalCachePath")
                If Not (result Is Nothing) Then
                    Dim remoteLocalCachePath As String = CType(result, String)
                    If Not (String.IsNullOrEmpty(remoteLocalCachePath)) Then

                        ' Uri throws UriFormatException for a value that is not an absolute path,
                        ' and that exception aborts the run during the settings step.
                        Dim cacheUri As New Uri(remoteLocalCachePath)
                        shareName = cacheUri.PathAndQuery.Trim(IO.Path.DirectorySeparatorChar)
                        ' For a stored value of \\host\Cache\ the URI path is /Cache/, so trimming
                        ' forward slashes yields Cache.
                        shareName = cacheUri.PathAndQuery.Trim(IO.Path.AltDirectorySeparatorChar)
                    End If
                End If
            End Using
            Return shareName
        End Function
        ''' <summary>
        ''' Builds a UNC path with a trailing backslash from the local host name, e.g.
        ''' \\&lt;host&gt;\ElvaRiaLocalCache$\ for the default share name.
        ''' </summary>
        Private Function GetSharePath(shareName As String) As String
            Dim servername As String = Dns.GetHostName()
            Return String.Format("\\{0}\{1}\", servername, shareName)
        End Function
        ''' <summary>
        ''' Recreates the network share so it points at the new directory, then stores the share's
        ''' UNC path for later runs.
        ''' </summary>
        Private Sub UpdateLocalCacheRemoteSettings(para As RelocationParameter)
            Dim destinationDirPath As String = para.DestinationDirPath,
                shareName As String = GetShareName()

            ' Create new local cache storage share
            Dim sharePath As String = GetSharePath(shareName)

            ' Create new share
            Dim createdException As Exception = Nothing,
                shareResult As Integer = 0
            ' Any share of the same name is removed first, so the new share can be created
            ' pointing at the destination directory.
            shareResult = NetworkShareHelper.DeleteShare(True, shareName)
            ' Share creation runs inside a delegate handed to Dispatch; its exception is captured
            ' here and rethrown below on the worker thread.
            UiInvokeExtension.Dispatch(
                Sub()
                    Try
                        shareResult = NetworkShareHelper.CreateShare(True, shareName, destinationDirPath)
                    Catch ex As Exception
                        createdException = ex
                    End Try
                End Sub)

            ' Handle any error occurred when setting up the share instance
            If Not createdException Is Nothing Then
                Throw createdException
            End If
            ' A non-zero result code is treated as failure even when no exception was thrown.
            If (shareResult <> 0) Then
                Throw New Exception("Unable to create network share for local cache directory.")
            End If

            ' Update the registry of local cache location.
            Using ckey As Microsoft.Win32.RegistryKey =
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                ' Stored as a UNC path so GetShareName can recover the share name on the next
                ' relocation.
                ckey.SetValue("RemoteLocalCachePath", sharePath)
            End Using
        End Sub
        ''' <summary>
        ''' The remote step runs first: if the share cannot be created, the local path settings are
        ''' not changed, even though the files have already been moved.
        ''' </summary>
        Private Sub UpdateLocalCacheSettings(para As RelocationParameter)
            ' Step: Update the remote and local settings
            UpdateLocalCacheRemoteSettings(para)
            UpdateLocalCacheLocalSettings(para)
        End Sub
        Private Sub OnProcedureStarted(e As LocalCacheRelocationEventArgs)
            RaiseEvent ProcedureStarted(Me, e)
        End Sub
        Private Sub OnProcedureCompleted(e As LocalCacheRelocationEventArgs)
            RaiseEvent ProcedureCompleted(Me, e)
        End Sub
        Private Sub OnProcedureAborted(e As LocalCacheRelocationEventArgs)
            RaiseEvent ProcedureAborted(Me, e)
        End Sub

        ''' <summary>
        ''' One instance is created per run and passed through every step, carrying the inputs and
        ''' the loaded library data and counters.
        ''' </summary>
        Private Class RelocationParameter
            Public Property SourceDirPath As String
            Public Property DestinationDirPath As String
            Public Property Categories As Dictionary(Of Integer, CvCategory)
            Public Property Records As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
            Public Property Chapters As Dictionary(Of Integer, CvdvAttachedFile)
            Public Property TotalNumberOfChapters As Integer
            Public Property TotalNumberOfRelocatedChapters As Integer
        End Class
    End Class
    Friend Class LocalCacheRelocationEventArgs
        Inherits System.EventArgs

        Public Property SourceDirPath As String
        Public Property DestinationDirPath As String
        ''' <summary>
        ''' Set only on the abort path; stays Nothing for start and completion events.
        ''' </summary>
        Public Property ErrorOccurred As Exception
    End Class
End Namespace
