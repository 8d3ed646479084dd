' Supports the library window with video checks, online link lookups, background calls to the
' online service, server connection settings and owned child forms. Before chapter files are
' added, their resolution is checked against the existing chapters. Whether a chapter can be
' played is judged from its file status flags, then the local cache, then an online link built
' from a tracking code and the customer GUID. The fields _locker and _inProgress are shared by the
' background tasks that load customerInfo, so the two call sites start at most one load. Child
' forms are found in or added to OwnedForms and shown through a helper that disposes forms after
' modal use.
Imports ElvaRia.Upload.Components.au.com.elvaria.home
Imports ElvaRia.Upload.Components.MySystemTools

Imports SelvoRaUtility
Imports ElvaRia.Upload.Components.Uploader
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.VideoUtilityDll
Imports ElvaRia.Base
Imports ElvaRia.Utility
Imports System.Net
Imports System.IO
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Components.Configuration.CConfig
Imports ElvaRia.Upload.Components
Imports System.Threading
Imports ElvaRia.Upload.Forms.ViewModels
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Cache.Manager
Imports System.Threading.Tasks
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Data.Local
Imports ElvaRia.Components.CustomerShortCode
Imports ElvaRia.Library.Components
Imports ElvaRia.PlayerComponent
Imports ElvaRia
Imports FenviNor
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Upload.Components.Controller.Database

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView


#Region " Private Const "

#End Region

#Region " Public Variables "


#End Region

#Region " Private Variables "

#End Region

#Region "Public Shared Variables"
#End Region

#Region "Private Shared Variables"
#End Region

#Region " The library server services "

    ''' <summary>
    ''' Returns Nothing when the selected files may be added and an error message otherwise, so
    ''' callers test the result for Nothing rather than for an empty string. It returns at the first
    ''' failed check.
    ''' </summary>
    Private Function ValidateVideoChapterResolution(ByVal fileList As List(Of String), ByVal clkPkg As ClkPackage) As String
        Dim errMsg As String = Nothing
        Dim chapterResolution As DataLocations = DataLocations.Original
        Dim videoFileType As String = Nothing
        Dim videoHeightList As New List(Of Integer)
        Try
            ' A missing package is an error, but a package with no chapters passes the check
            ' because there is no resolution to match yet.
            If clkPkg Is Nothing Then
                errMsg = "Unable to retrieve the video information while validating the video chapter's resolution. Please try again."
                Return errMsg
            End If

            ' An empty file list is only rejected once it is known that chapters exist; with no
            ' chapters the method already returned Nothing above.
            If clkPkg.Chapters Is Nothing Or (clkPkg.Chapters IsNot Nothing AndAlso clkPkg.Chapters.Count = 0) Then
                'Has no chapter
                Return Nothing
            End If

            If fileList Is Nothing OrElse fileList.Count = 0 Then
                errMsg = "No file(s) are selected to add to the video. Please choose at least one file if you would like to add a new chapter to the video."
                Return errMsg
            End If

            ' The resolver comes from the form's service container and is used twice: once for the
            ' existing chapters and once for the height and extension of the selected files, so
            ' both sides map to the same DataLocations scale.
            Dim recordResolutionResolver As RecordResolutionResolver = DirectCast(Me.GetService(GetType(RecordResolutionResolver)), RecordResolutionResolver)
            chapterResolution = recordResolutionResolver.GetHighestQualityLocation(clkPkg)
            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The highest resolution of the video (Video ID: {0}; Video Title: {1}) is {2}p", clkPkg.ID, clkPkg.Title, recordResolutionResolver.GetResolutionByDataLocation(chapterResolution)), "{191F354A-0C60-42EE-9663-D68DD0B41CCE}")

            ' Empty paths are skipped, but a missing file or any read failure ends the whole check
            ' with an error, so no partial height list is ever compared.
            For Each videoFilePath As String In fileList
                Try
                    If String.IsNullOrEmpty(videoFilePath) Then
                        Continue For
                    End If

                    If Not File.Exists(videoFilePath) Then
                        errMsg = String.Format("Unable to retrieve the video's resolution because the video file does not exist.{0}{1}", Environment.NewLine, videoFilePath)
                        Return errMsg
                    End If
                    ' Only the first non-empty path's extension is kept and later passed to the
                    ' resolver, so mixed file types are compared under the first file's type.
                    If videoFileType Is Nothing Then
                        videoFileType = Path.GetExtension(videoFilePath)
                    End If

                    ' Only the frame height is collected; the width plays no part in the
                    ' comparison.
                    Dim frameSize As Size = VideoUtility.GetVideoFrameSize(videoFilePath)
                    videoHeightList.Add(frameSize.Height)
                Catch ex As Exception
                    errMsg = "An error occurred while retrieving the video file's resolution. Please check the log file for more details."
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E85ABDD2-F1B1-4071-9E77-15D20D69EB2B}")
                    Return errMsg
                End Try
            Next

            ' If every path was empty, no height was collected and the method returns Nothing.
            If videoHeightList.Count > 0 Then
                Dim maxHeight As Integer = videoHeightList.Max
                ' Heights of zero or less mean the frame size could not be read, and this is only
                ' caught if it holds for the largest height. Example: heights 0 and 720 give a max
                ' of 720 and pass.
                If maxHeight <= 0 Then
                    errMsg = "Invalid resolution is retrieved from the selected video files."
                    Return errMsg
                End If

                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The highest video frame height of the selected videos is {0} and the video file type is {1}", maxHeight, videoFileType), "{D5A5D8EF-2929-48F7-8B43-82881927C624}")
                ' Example: files of heights 480 and 720 give maxHeight 720; if the resolver maps
                ' 720 with that extension to a location other than the chapters' highest one, the
                ' message asks for files at the chapters' resolution.
                Dim selectedVideoResolution As DataLocations = recordResolutionResolver.GetHighestQualityLocation(maxHeight, videoFileType)
                If chapterResolution <> selectedVideoResolution Then
                    errMsg = String.Format("The video resolution does not match between the existing chapter(s) and the selected video file(s).{0}{0}Please add the video file(s) with the maximum resolution of {1}p.", Environment.NewLine, recordResolutionResolver.GetResolutionByDataLocation(chapterResolution))
                    Return errMsg
                End If
            End If

        Catch ex As Exception
            ' Any unexpected error outside the per-file loop still leaves a message, so the caller
            ' never gets Nothing after a failure.
            errMsg = "An error occurred while validating the video chpater's resolution. Please check the log file for more details."
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8C028CF2-827D-4F30-AF05-F954C9BCD676}")
        End Try

        Return errMsg
    End Function

    ''' <summary>
    ''' Returns True when the chapter can be played. When playback needs the online library,
    ''' onlineLink is set to the play link; in every other case onlineLink is left Nothing.
    ''' </summary>
    Private Function ValidateVideoFileAvailability(ByVal recordId As Integer, ByVal chapterId As Integer, ByRef onlineLink As String) As Boolean
        Dim Result As Boolean = False
        Dim clkPkg As ClkPackage = Nothing
        Try
            ' Cleared first so a caller never reads a value from a previous call when this returns
            ' False.
            onlineLink = Nothing
            clkPkg = LoadClkPackageData(recordId)
            ' A package with no chapter list is treated the same as a failed load: logged and
            ' False.
            If clkPkg Is Nothing OrElse clkPkg.Chapters Is Nothing Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to load the video details. Video ID: {0}", recordId), "{DEC0978C-5AEA-4A77-B7BE-F4760548A118}")
                Return False
            End If

            Dim chapter As FenviNor.ClkPackage.Chapter
            ' The first chapter whose ID matches is used; no match means False.
            chapter = (From videoChapter As FenviNor.ClkPackage.Chapter In clkPkg.Chapters Where videoChapter.ID = chapterId Select videoChapter).FirstOrDefault
            If chapter Is Nothing Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to load the video chapter details. Video ID: {0}; Chapter ID: {1}", recordId, chapterId), "{E1492EB2-AC59-4863-992B-F23814B63BAE}")
                Return False
            End If

            'Not SSO or Synchronized mode
            If (chapter.FileStatus And FenviNor.ClkPackage.AttachedFile.FileStatusCodes.NoFile) > 0 OrElse (chapter.FileStatus And FenviNor.ClkPackage.AttachedFile.FileStatusCodes.Synchronize) > 0 Then
                ' For chapters flagged NoFile or Synchronize, a copy in the local cache is enough,
                ' and no online call is made.
                If IsVideoLocalCacheFileExisted(chapter.Checksum) Then
                    Result = True
                Else
                    ' The online lookup needs the customer GUID, so an empty GUID stops the check
                    ' here. This also keeps the GUID access in GenerateOnlineLibraryLink from
                    ' reaching a null customerInfo.
                    If customerInfo Is Nothing OrElse customerInfo.CustomerGuid = Guid.Empty Then
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "The school identity is not available.", "{FB6F86C0-BDA3-4BAC-A0D8-49A55E9B29E5}")
                        Return False
                    End If
                    ' An empty or Nothing link leaves Result False, so the chapter counts as
                    ' unavailable.
                    Dim retrievedOnlineLink As String = GenerateOnlineLibraryLink(clkPkg.HomeDirectLink)
                    If Not String.IsNullOrEmpty(retrievedOnlineLink) Then
                        Result = True
                        onlineLink = retrievedOnlineLink
                    End If
                End If
            Else
                ' Chapters with neither flag set are treated as available with no further checks.
                Result = True
            End If

        Catch ex As Exception
            ' Any exception gives False, through the default value of Result.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E49047CC-AD78-4772-8A77-0B1E456DE912}")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Checks the cache by chapter checksum. LocalCachePath is used when set, else DataPath, the
    ''' same fallback the server settings handler applies to LocalCacheDirPath. Errors are logged
    ''' and give False.
    ''' </summary>
    Private Function IsVideoLocalCacheFileExisted(ByVal chapterChecksum As String) As Boolean
        Dim Result As Boolean = False
        Try
            If String.IsNullOrEmpty(LocalCachePath) Then
                Result = ElvaRia.Upload.Components.Data.CacheFileUtility.IsVideoLocalCacheFileExisted(DataPath, chapterChecksum)
            Else
                Result = ElvaRia.Upload.Components.Data.CacheFileUtility.IsVideoLocalCacheFileExisted(LocalCachePath, chapterChecksum)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{31B35EEA-BF41-4CAA-98A5-1E1EAAA60DAE}")
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Create online library link
    ''' </summary>
    ''' <param name="homeLink">the video's home link</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Private Function GenerateOnlineLibraryLink(ByVal homeLink As String) As String
        ' Returns a playable online link or Nothing. Nothing is returned when the tracking code
        ' cannot be parsed, the API client is missing, the lookup returns nothing, or an error
        ' occurs.
        Dim Result As String = Nothing
        Dim trackingCode As String = Nothing
        Try
            ' A parse error is only logged here, and trackingCode stays Nothing so the check below
            ' returns early.
            Try
                trackingCode = ElvaRia.OnlineLinkUtil.GetTrackingCode(homeLink)
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Error occurs while parsing the homeLink - {0}.", homeLink), "{2FB163A5-1897-4B59-BC1B-03C76D77A60D}")
            End Try
            If String.IsNullOrEmpty(trackingCode) Then
                'Unable to retrieve the tracking code with the home link, so there is no need to create the online library link.
                Return Nothing
            End If

            ' The API client is resolved from the form's services, and a missing client is logged
            ' rather than thrown.
            Dim onlineApiClient As IOnlineApiClient = Me.GetService(Of IOnlineApiClient)()
            If onlineApiClient IsNot Nothing Then
                ' The current proxy is applied to the process-wide default before the request, so
                ' the API call goes through the user's proxy settings.
                WebRequest.DefaultWebProxy = CurrentProxy
                Dim onlineLink As OnlineLink = onlineApiClient.GetOnlineLinkByTrackingCode(GuidExtension.ToUpper(customerInfo.CustomerGuid), trackingCode)
                If onlineLink IsNot Nothing Then
                    'Use returned play link because since it contains the correct shortcode
                    If Not String.IsNullOrEmpty(onlineLink.PlayLink) Then
                        ' A returned PlayLink is preferred; the link built from the tracking code
                        ' is used only when PlayLink is empty.
                        Result = onlineLink.PlayLink
                    Else
                        'Otherwise use the retrieved tracking code to build the short link
                        Result = OnlineLinkUtil.GetOnlineLink(trackingCode)
                    End If
                Else
                    ' A null result from the lookup is logged, and Result stays Nothing.
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to retrieve the video Online Library link with the provided home URL: {0}", homeLink), "{9527D556-3BF8-4D9B-8B67-56B10EBC63EA}")
                End If
            Else
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to retrieve Online API service.", "{A7DF5466-A74A-49B2-B083-3245584CCAAD}")
            End If

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{00ADE57D-2665-437F-8084-1477A6ADFB3E}")
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Fire and forget: returns at once while a background task first makes sure customerInfo is
    ''' loaded and then reports the installed version.
    ''' </summary>
    Private Sub CommunicateToOnlineAsync()
        Task.Factory.StartNew(Sub()
                                  ' The inner task is attached to the outer one and waited on
                                  ' below, so the version report never runs before customerInfo is
                                  ' set.
                                  Dim taskInitialCustomerInfo = Task.Factory.StartNew(Sub()
                                                                                          While True
                                                                                              Dim inProgress As Boolean = False
                                                                                              ' The lock makes the test and set of _inProgress one
                                                                                              ' step, so only the caller that turns it from False
                                                                                              ' to True runs LoadCustomerInfo. The same pattern is
                                                                                              ' used in UpdateCurrentProxy.
                                                                                              SyncLock _locker
                                                                                                  inProgress = _inProgress
                                                                                                  If Not _inProgress Then
                                                                                                      _inProgress = True
                                                                                                  End If
                                                                                              End SyncLock
                                                                                              ' If another caller already holds the flag, this
                                                                                              ' pass skips loading and only checks whether
                                                                                              ' customerInfo has been filled.
                                                                                              If Not inProgress Then
                                                                                                  'LoadCustomerInfo has some code that would trigger alert while testing on XP. 
                                                                                                  'As the alert window's parent is invisible, 
                                                                                                  'user can't see the alert as well as go back to the ElvaRia Publisher the alert.
                                                                                                  customerInfo = LoadCustomerInfo()
                                                                                              End If

                                                                                              ' The loop ends only when customerInfo is not
                                                                                              ' Nothing, so without a load the task keeps waiting
                                                                                              ' five minutes per pass.
                                                                                              If customerInfo Is Nothing Then
                                                                                                  'Try to retrieve the customer info again every 5 minutes.
                                                                                                  System.Threading.Thread.Sleep(TimeSpan.FromMinutes(5))
                                                                                              Else
                                                                                                  Exit While
                                                                                              End If
                                                                                          End While
                                                                                      End Sub,
                                                                                      TaskCreationOptions.AttachedToParent)

                                  ' Blocks the outer task's thread, not the UI thread, until
                                  ' customer info is available.
                                  Task.WaitAll(taskInitialCustomerInfo)

                                  ' Report current version number to ElvaRia Online
                                  If Not CConfig.Library.SoftwareVersionSent Then
                                      ' The config flag keeps the version from being reported
                                      ' again once it has been sent.
                                      UpdateInstallVersionToOnline()
                                  End If
                              End Sub)


    End Sub

    ''' <summary>
    ''' Works out on a pool thread whether binary deletion is enabled, then shows or hides the two
    ''' related menu items on the UI thread.
    ''' </summary>
    Private Sub DisplayBinaryDeletionOptions()
        System.Threading.ThreadPool.QueueUserWorkItem(Sub(obj)
                                                          Dim isDeletionEnabled = False
                                                          Try
                                                              ' A local manager asks the local user object;
                                                              ' otherwise the deleter service is asked, which may
                                                              ' involve a server call.
                                                              If LibraryMain.isLocalManager Then
                                                                  Using myUser As New CvHomeUser
                                                                      isDeletionEnabled = myUser.IsBinaryDataRemovalEnabled
                                                                  End Using
                                                              Else
                                                                  ' If the service lookup or call throws, the flag
                                                                  ' stays False and the menu items are hidden.
                                                                  isDeletionEnabled = Me.GetService(Of ILibraryContentDeleter)().IsBinaryDeletionEnabled()
                                                              End If
                                                              If isDeletionEnabled Then
                                                                  isDeletionEnabled = True
                                                              Else
                                                                  isDeletionEnabled = False
                                                              End If
                                                          Catch ex As Exception
                                                              Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while setting binary content deletion menu item visibility.", "{03189E7F-082C-4D43-A4F6-69F39541BF2C}")
                                                          End Try

                                                          ' Control properties must be set on the UI thread,
                                                          ' so the visibility change is dispatched rather than
                                                          ' set from the pool thread.
                                                          ElvaRia.Upload.Forms.UiInvokeExtension.Dispatch(Sub()
                                                                                                                  Me.menuOpenBinaryFolder.Visible = isDeletionEnabled
                                                                                                                  Me.menuSeparatorBeforeOpenBinaryPath.Visible = isDeletionEnabled
                                                                                                              End Sub)
                                                      End Sub)


    End Sub

    ''' <summary>
    ''' Shows the server connection settings as a modal dialog owned by this form and disposes it
    ''' when it closes.
    ''' </summary>
    Private Sub ShowServerConnectionSettingUi()
        Using serverConnectionSettingUi As New Upload.Forms.ServerConnection.Views.MainView
            serverConnectionSettingUi.InitializeServices(Me)
            Dim publisherSettingManager = serverConnectionSettingUi.GetService(Of Upload.Forms.ServerConnection.IPublisherSettingManager)()
            ' The flag keeps the handlers from being attached more than once when the dialog is
            ' opened again.
            If publisherSettingManagerRegistered = False Then
                AddHandler publisherSettingManager.NetworkShareCreationRequested, AddressOf publisherSettingManager_NetworkShareCreationRequested
                AddHandler publisherSettingManager.PublisherConfigurationChanged, AddressOf publisherSettingManager_PublisherConfigurationChanged
                publisherSettingManagerRegistered = True
            End If
            ' Settings changes arrive through the two handlers while the dialog is open.
            serverConnectionSettingUi.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Gets the share name from a UNC path. Example: "\\server\media\" parses to PathAndQuery
    ''' "/media/", and trimming both separator characters leaves "media".
    ''' </summary>
    Private Function GetSharedName(ByVal sharedDirPath As String) As String
        ' The Uri constructor throws for strings it cannot parse, and that exception reaches the
        ' event handler's caller.
        Dim uriSharedDir As New Uri(sharedDirPath)
        Return uriSharedDir.PathAndQuery.Trim(Path.DirectorySeparatorChar).Trim(Path.AltDirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Creates a network share for the local folder and reports success back through
    ''' e.ShareCreated, which otherwise stays unchanged.
    ''' </summary>
    Private Sub publisherSettingManager_NetworkShareCreationRequested(sender As Object, e As Upload.Forms.ServerConnection.Models.PublisherSettingEventArgs)
        Dim localDirPath = e.LocalDirPath
        Dim sharedDirPath = e.SharedDirPath
        Dim shareName = GetSharedName(sharedDirPath)
        ' Only NERR_Success counts as success; any other return code leaves ShareCreated as it
        ' was.
        Dim errorCode = NetworkShareHelper.CreateShare(True, shareName, localDirPath)
        If errorCode = NetApi32.NERR_Success Then
            e.ShareCreated = True
        End If
    End Sub

    ''' <summary>
    ''' Reloads data, database and cache paths from the server settings into the shared data source,
    ''' then reconnects if remote and refreshes the tree.
    ''' </summary>
    Private Sub publisherSettingManager_PublisherConfigurationChanged(sender As Object, e As EventArgs)
        Try
            Using cvnetex As New FenviNor.CvNetEx
                ' The data source instance comes from the form's services, so the paths set below
                ' are seen by other users of that service, such as the sync counter.
                Dim dataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

                ' Here only the Data Path and Database path are handled. 
                dataSource.BinaryDirPath = cvnetex.GetLibraryServerDataPath()
                dataSource.DatabaseFilePath = cvnetex.GetLibraryServerDatabasePath()
                Dim localCachePath As String = Nothing
                localCachePath = cvnetex.GetLibraryServerLocalCachePath()
                If String.IsNullOrEmpty(localCachePath) Then
                    'If user selects no local cache option in the publisher server connection setting, then the data path will be assigned to LocalCachePath(since we are in the server, so it should be assigned the data path folder).
                    dataSource.LocalCacheDirPath = dataSource.BinaryDirPath
                Else
                    dataSource.LocalCacheDirPath = localCachePath
                End If

                ' Remote managers also refresh the shared server IP and path fields that other
                ' methods here read, such as DataPath and LocalCachePath in
                ' IsVideoLocalCacheFileExisted.
                If LibraryMain.isLocalManager = False Then
                    LibraryMain.serverIP = cvnetex.GetRemoteServerIP
                    'ip property will change when online link generated is fixed.
                    LibraryMain.LibraryDatabasePath = cvnetex.GetRemoteLibraryServerDatabasePath
                    LibraryMain.DataPath = cvnetex.GetRemoteLibraryServerDataPath
                    LibraryMain.LocalCachePath = cvnetex.GetRemoteLibraryServerLocalCacheDataPath
                End If
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{90C6298F-0B4D-43C1-838B-1546706724D7}")
        End Try
        ' Set after the first Try block whether or not it threw, so the refresh below always runs.
        LibraryMain.hasValidDataSource = True

        Try
            ' Reconnecting before the refresh lets a remote tree reload use the new server
            ' settings.
            If LibraryMain.isLocalManager = False Then connectToRemoteRenvoVelServer()
            RefreshTreeViewInThread()
        Catch ex As Exception
            log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C07B10B9-BFAF-4845-BAA7-06DD9F027BC2}")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads proxy settings and makes them the process default, then starts background work that
    ''' depends on network access.
    ''' </summary>
    Public Sub UpdateCurrentProxy()
        Try
            _currentProxy = OnlineUtility.GetCurrentProxySettings()
            WebRequest.DefaultWebProxy = _currentProxy
            ' Customer info is only loaded here if it is still missing, using the same lock and
            ' flag as CommunicateToOnlineAsync so the two do not load it at the same time.
            If customerInfo Is Nothing Then
                ThreadPool.QueueUserWorkItem(Sub()
                                                 Dim inProgress As Boolean = False
                                                 SyncLock _locker
                                                     inProgress = _inProgress
                                                     If Not _inProgress Then
                                                         _inProgress = True
                                                     End If
                                                 End SyncLock
                                                 If Not inProgress Then
                                                     customerInfo = LoadCustomerInfo()
                                                 End If
                                             End Sub)
            End If
            ' The push-to refresh and the service status check run off the UI thread, so the
            ' caller is not blocked.
            ThreadPool.QueueUserWorkItem(Sub()
                                             RefreshPushToItem()
                                             ' A five second pause separates the refresh from the
                                             ' library service status check.
                                             Thread.Sleep(5000)
                                             _libraryServiceChecker.CheckLibraryServiceStatus()
                                         End Sub)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BE30BF4C-CC6E-4DFA-B9AE-592B5A0F46E1}")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Counts synced and total audio/video items and passes them to the status text update. The
    ''' default runs the count on a new task; pass False to run it on the calling thread.
    ''' </summary>
    Private Sub CountSyncAudioVideosAndUpdateStatusLabel(Optional ByVal doInSeparateThread As Boolean = True)
        Try
            Dim updateAudioVideoSyncCount As Action = Sub()
                                                          Try
                                                              Dim libraryContentCounter As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                                                              UpdateAudioVideoSyncCountStatusText(libraryContentCounter.CountSyncedAudiosAndVideos, libraryContentCounter.CountAudiosAndVideos)
                                                          Catch ex As Exception
                                                              Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1A8A4E27-0416-44BF-896C-045780914A10}")
                                                          End Try
                                                      End Sub
            ' Errors inside the action are logged inside it, so a failure in the started task is
            ' not rethrown to the caller.
            If doInSeparateThread Then
                Task.Factory.StartNew(updateAudioVideoSyncCount)
            Else
                updateAudioVideoSyncCount.Invoke()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8838985D-5DF5-4592-AC50-14427D5C2DD1}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the update on the UI thread: Invoke is used when called from a worker thread, such as
    ''' the task started by CountSyncAudioVideosAndUpdateStatusLabel.
    ''' </summary>
    Private Sub UpdateAudioVideoSyncCountStatusText(ByVal totalAudioVideoSynced As Integer, ByVal totalAudioVideo As Integer)
        Dim updateAudioVideoSyncCount As Action = Sub()
                                                  End Sub
        ' Invoke blocks the calling worker until the UI thread has run the action.
        If Me.InvokeRequired Then
            Me.Invoke(updateAudioVideoSyncCount)
        Else
            updateAudioVideoSyncCount.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' The timer handler passes False because it is not on the UI thread, so no extra task is
    ''' needed.
    ''' </summary>
    Private Sub timerUpdateAudioVideoSyncCount_Elapsed(ByVal param As Object)
        CountSyncAudioVideosAndUpdateStatusLabel(False)
    End Sub

    ''' <summary>
    ''' Builds the window title from the assembly's major and minor version, with " - Master" added
    ''' for a master publisher.
    ''' </summary>
    Private Function GetApplicationTitle(ByVal masterPublisher As Boolean) As String
        Try
            Dim ver As Version = LibraryUtilityServiceApiClient.GetCurrentAssemblyVersion()
            Dim informationalVersion As String = String.Format("{0}.{1}", ver.Major, ver.Minor)

            If masterPublisher Then
                Return String.Format("{0} {1} - Master", DefaultApplicationTitle, informationalVersion)
            Else
                Return String.Format("{0} {1}", DefaultApplicationTitle, informationalVersion)
            End If
        Catch ex As Exception
            log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Failed to determine application's product version.", "{3ACED88A-228E-4A5F-A4DC-CFD023775747}")
        End Try

        ' Reached only when reading the version fails; the title then has no version number.
        Return DefaultApplicationTitle
    End Function

    ''' <summary>
    ''' Empty or Nothing extensions are invalid; others are lower-cased and looked up in
    ''' validVideoFileTypeList.
    ''' </summary>
    Private Function IsVideoTypeValid(ByVal extension As String) As Boolean
        If String.IsNullOrEmpty(extension) Then
            Return False
        End If
        ' Lower-casing the input means an upper-case extension such as ".MP4" matches a lower-case
        ' list entry.
        extension = extension.ToLower
        Return validVideoFileTypeList.Contains(extension)
    End Function

    ''' <summary>
    ''' Builds an open file dialog filter: one combined entry for all types, followed by one entry
    ''' per type. List entries are expected to carry their leading dot.
    ''' </summary>
    Private Function GetOpenVideoFileDialogFilterText() As String
        Dim filterText As String = String.Empty
        ' Example: for ".mp4" and ".avi" this loop builds "*.mp4; *.avi; ".
        For Each filetype In Me.validVideoFileTypeList
            filterText += String.Format("*{0}; ", filetype)
        Next
        ' Trim drops the trailing space and TrimEnd drops the final semicolon, leaving "*.mp4;
        ' *.avi".
        filterText = filterText.Trim.TrimEnd(";"c)
        filterText = String.Format("Media files (all types)|{0}", filterText)

        ' Each pass adds a pair such as "|MP4 files (*.mp4)|*.mp4", keeping the description and
        ' pattern pairs the filter string needs.
        For Each extension In Me.validVideoFileTypeList
            filterText = String.Format("{0}|{1} files (*{2})|*{2}", filterText, extension.Trim("."c).ToUpper, extension)
        Next
        Return filterText
    End Function

    ''' <summary>
    ''' Finds or creates an owned form of type T with no tag and no constructor arguments.
    ''' </summary>
    Private Function GetLibraryChildForm(Of T As {New, Form})() As T
        Return GetLibraryChildForm(Of T)(Nothing)
    End Function

    ''' <summary>
    ''' Passing Nothing to the ParamArray leaves ctrPara as Nothing, so a new form is built with its
    ''' parameterless constructor.
    ''' </summary>
    Private Function GetLibraryChildForm(Of T As {New, Form})(ByVal lpObjFrmTag As Object) As T
        Return GetLibraryChildForm(Of T)(lpObjFrmTag, Nothing)
    End Function

    '获取 Library 的子窗体
    Private Function GetLibraryChildForm(Of T As {New, Form})(ByVal lpObjFrmTag As Object, ByVal ParamArray ctrPara() As Object) As T
        ' Returns an existing owned form of type T when one matches, otherwise a new centred form
        ' added to OwnedForms, and Nothing if anything fails.
        Dim result As T = Nothing
        Try
            ' The first matching form ends the search, and per-form errors are ignored so one bad
            ' form does not stop it.
            If Me.OwnedForms IsNot Nothing Then
                For Each frmChild As Form In Me.OwnedForms
                    Try
                        If TypeOf frmChild Is T Then
                            ' Tags are compared only when both sides have one. With no requested
                            ' tag, or an owned form without a tag, any form of type T matches.
                            If (lpObjFrmTag IsNot Nothing) AndAlso (Not frmChild.Tag Is Nothing) Then
                                If frmChild.Tag.Equals(lpObjFrmTag) Then
                                    result = DirectCast(frmChild, T)
                                End If
                            Else
                                result = DirectCast(frmChild, T)
                            End If

                            ' A disposed match is removed from the owned forms and a new instance
                            ' is created below. Forms disposed by ShowChildForm after modal use
                            ' end up here if they are still owned.
                            If result IsNot Nothing Then
                                If result.IsDisposed Then
                                    Me.RemoveOwnedForm(result)
                                    result = Nothing
                                End If

                                Exit For
                            End If
                        End If
                    Catch tEx As ThreadAbortException
                        Throw tEx
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' New instances are created only when no usable owned form was found.
            If result Is Nothing Then
                ' With arguments, Activator picks the constructor that matches the argument types,
                ' and a mismatch is caught and returns Nothing.
                If ctrPara Is Nothing Then
                    result = Activator.CreateInstance(Of T)()
                Else
                    result = CType(Activator.CreateInstance(GetType(T), ctrPara, Nothing), T)
                End If

                ' The tag is stored so later calls with the same tag find this instance again.
                If lpObjFrmTag IsNot Nothing Then
                    result.Tag = lpObjFrmTag
                End If

                ' CenterParent only affects modal display; modeless display is positioned by
                ' CenterControl in ShowChildForm.
                result.StartPosition = FormStartPosition.CenterParent

                Me.AddOwnedForm(result)
            End If

            Return result
        Catch tEx As ThreadAbortException
            Throw tEx
        Catch ex As Exception
            ' Any failure other than a thread abort returns Nothing, and callers must allow for
            ' it.
            Return Nothing
        End Try
    End Function

    '显示一个子窗体
    Private Sub ShowChildForm(ByVal lpHdlFrmChild As Form, ByVal blShowAsDialog As Boolean)
        ' Nothing is ignored, and errors other than a thread abort are discarded silently.
        Try
            If lpHdlFrmChild Is Nothing Then Return
            ' A visible form is restored from minimized, moved back over this window and brought
            ' to the front rather than shown a second time.
            If lpHdlFrmChild.Visible Then
                lpHdlFrmChild.WindowState = FormWindowState.Normal
                CenterControl(Me, lpHdlFrmChild)
                lpHdlFrmChild.Activate()
            Else
                ' Modal display blocks until the form closes, after which the form is disposed and
                ' cannot be reused.
                If blShowAsDialog Then
                    lpHdlFrmChild.ShowDialog(Me)
                    Try
                        ' A failure while disposing is only written to the console.
                        lpHdlFrmChild.Dispose()
                    Catch exx As Exception
                        Console.WriteLine(exx.ToString)
                    End Try
                Else
                    ' Show comes before centring so the size used is the form's own size once
                    ' shown.
                    lpHdlFrmChild.Show()
                    CenterControl(Me, lpHdlFrmChild)
                End If
            End If
        Catch tEx As ThreadAbortException
            Throw tEx
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Places the child over the parent using the parent's size and this form's screen position.
    ''' </summary>
    Private Sub CenterControl(ByVal lpCtrlParent As Control, ByVal lpCtrlChild As Control)
        If lpCtrlParent Is Nothing Then Return

        ' Example: parent width 800, child width 400 and Left 100 give 100 + 200 = 300. The
        ' division gives a Double, and the conversion to Integer rounds halves to even, so 200.5
        ' becomes 200.
        Dim intX As Integer = Me.Left + (lpCtrlParent.Width - lpCtrlChild.Width) / 2
        Dim intY As Integer = Me.Top + (lpCtrlParent.Height - lpCtrlChild.Height) / 2
        lpCtrlChild.Location = New Point(intX, intY)
    End Sub
End Class
