' Sets up the shared services and helper routines that record-sync controllers build on. The
' constructor registers the home user, calculator, proxy, admin client and the file, record and
' video-info managers in the service container, so later GetService calls can resolve them. The
' helpers use those services. SortSyncOrder orders record IDs by walking the category tree.
' GetRecordResolution works out a record's video height from cached or freshly analyzed file info.
' IsVideoSyncOnline checks sync state for every chapter, and CleanConvertedFiles removes converted
' cache files for one data location.
Imports ElvaRia.Upload.Components.Controller
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers
Imports FenviNor
Imports System.IO
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.Controller.Database

Namespace Controller.RecordHdPlusManagement
    Friend MustInherit Class CvSyncRecordHdPlusControllerHost
        Inherits CvProcessControllerHost
        Public Sub New(ByVal parentProvider As System.IServiceProvider)
            MyBase.New(parentProvider)

            ' The home user is created first because the calculator and the proxy are both taken
            ' from it.
            Dim homeUser As New CvHomeUser
            services.AddService(GetType(CvHomeUser), homeUser)

            Dim calculator As New CvHomeCalculator(homeUser)
            services.AddService(GetType(CvHomeCalculator), calculator)

            ' The proxy is registered only when the home user supplies one, but the admin client
            ' below is given it either way, even when it is Nothing.
            Dim proxy As System.Net.IWebProxy = homeUser.Proxy
            If Not proxy Is Nothing Then
                services.AddService(GetType(System.Net.IWebProxy), proxy)
            End If

            Dim cvHome As New CvHomeAdmin()
            cvHome.Proxy = proxy
            services.AddService(GetType(CvHomeAdmin), cvHome)

            ' Each manager and controller receives this host as its service provider.
            Dim fileDataManager As New FileSyncManager(Me)
            services.AddService(GetType(FileSyncManager), fileDataManager)

            Dim recordDataManager As New RecordSyncManager(Me)
            services.AddService(GetType(RecordSyncManager), recordDataManager)

            Dim videoFileInfoManager As New VideoFileInfoManager(Me)
            services.AddService(GetType(VideoFileInfoManager), videoFileInfoManager)

            Dim fileInfoController As New VideoFileInfoController(Me)
            services.AddService(GetType(VideoFileInfoController), fileInfoController)
        End Sub

        ''' <summary>
        ''' The walk is depth-first and handles subcategories, sorted by title, before the records
        ''' directly in the category, also sorted by title. Only Presentation items are visited. The
        ''' sortedList keeps filling across recursive calls, and records in recordList that are not
        ''' under parentCategoryId are never added.
        ''' </summary>
        Protected Sub SortSyncOrder(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal recordList As List(Of Integer), ByVal parentCategoryId As Integer, ByVal sortedList As List(Of Integer))

            For Each category In (From categoryRow In datasource.RawData.CV_Categories Where categoryRow.ParentID = parentCategoryId AndAlso categoryRow.ObjectTypeID = ClkPackage.ObjectType.Presentation Order By categoryRow.CategoryTitle Select categoryRow)
                'build record sync list, all record within this cate are in synced list
                SortSyncOrder(datasource, recordList, category.ID, sortedList)
            Next

            For Each record In (From recordRow In datasource.RawData.CV_Videos Where recordRow.CategoryID = parentCategoryId AndAlso recordRow.ObjectTypeID = ClkPackage.ObjectType.Presentation Order By recordRow.VideoTitle Select recordRow)
                Dim recordId As Integer = record.ID
                If recordList.Contains(recordId) Then
                    sortedList.Add(record.ID)
                End If
            Next
        End Sub

        Protected Function GetResolutionByDataLocation(ByVal location As DataLocations) As Integer
            If location = DataLocations.Cv_240p Then
                Return 240
            ElseIf location = DataLocations.Cv_360p Then
                Return 360
            ElseIf location = DataLocations.Cv_480p Then
                Return 480
            ElseIf location = DataLocations.Cv_720p Then
                Return 720
            ElseIf location = DataLocations.Cv_1080p Then
                Return 1080
            Else
                Return 300
            End If
        End Function

        'minDiff > 0, higher resolution is preferred
        'minDiff < 0, no high resolution version found, lower one is expected
        Protected Sub SelectClosestResolution(ByRef minDiff As Integer, ByRef location As DataLocations, ByVal comparedLocation As DataLocations, ByVal resolution As Integer)
            If minDiff < 0 Then 'no high resolution found, lower one is expected
                Dim diff As Integer = GetResolutionByDataLocation(comparedLocation) - resolution
                If diff <= 0 Then
                    minDiff = diff
                    location = comparedLocation
                Else
                    If Math.Abs(minDiff) >= diff Then
                        location = comparedLocation
                    End If
                    minDiff = 0
                End If
            End If
        End Sub

        'video resolution
        Protected Function GetRecordResolution(ByVal package As ClkPackage) As Integer
            Dim fileInfoList As New List(Of VideoFileInfo)
            Dim fileInfoManager As VideoFileInfoManager = GetService(Of VideoFileInfoManager)()
            Dim fileInfoController As VideoFileInfoController = GetService(Of VideoFileInfoController)()
            For Each chapter In package.Chapters
                If Not String.IsNullOrEmpty(chapter.Checksum) AndAlso Not String.IsNullOrEmpty(chapter.Path) AndAlso File.Exists(chapter.Path) Then
                    Dim checksum As String = chapter.Checksum
                    Dim fileInfo As VideoFileInfo = fileInfoManager.GetVideoFileInfo(checksum)
                    ' Stored info is used when it has a positive height. Otherwise the chapter is
                    ' extracted and analyzed again.
                    If fileInfo Is Nothing OrElse fileInfo.Height <= 0 Then
                        Dim filePath As String = chapter.Extract()
                        Try
                            fileInfo = fileInfoController.AnalyzeVideoFile(filePath, checksum)
                        Catch ex As Exception
                            ServiceLog.RecordMessage(ex, Nothing, "{31013402-A996-4F7F-B32B-8BAC0BF2E8C2}")
                        End Try

                    End If
                    If Not fileInfo Is Nothing AndAlso fileInfo.Height > 0 Then
                        fileInfoList.Add(fileInfo)
                    End If
                End If
            Next
            Dim height As Integer = 0
            If fileInfoList.Count > 0 Then
                height = (From i In fileInfoList Select h = i.Height).Max()
            End If
            Return height
        End Function

        ''' <summary>
        ''' A package with no chapters counts as not online. Otherwise every chapter checksum must
        ''' be synced at the given location, and the loop stops at the first one that is not.
        ''' </summary>
        Protected Function IsVideoSyncOnline(ByVal package As ClkPackage, ByVal location As DataLocations) As Boolean
            If package.Chapters Is Nothing OrElse package.Chapters.Count <= 0 Then
                Return (False)
            End If
            Dim fileDataManager As FileSyncManager = GetService(Of FileSyncManager)()
            For Each chapter As FenviNor.ClkPackage.Chapter In package.Chapters
                If Not fileDataManager.IsDataSync(chapter.Checksum, True, location) Then
                    Return (False)
                End If
            Next
            Return (True)
        End Function

        Protected Sub CleanConvertedFiles(ByVal clkPkg As ClkPackage, ByVal location As DataLocations)

            Dim cacheDataPath As String = libInfo.LocalCacheDataPath

            For Each chapter In clkPkg.Chapters

                Dim videoChecksum As String = chapter.Checksum
                Dim filePath As String
                filePath = FilePathFinder.GetConvertedFilePath(cacheDataPath, videoChecksum, location, ClkPackage.ObjectType.Presentation)

                Try
                    If File.Exists(filePath) Then
                        ' The attributes are reset to Normal first, so a read-only file can still
                        ' be deleted.
                        File.SetAttributes(filePath, FileAttributes.Normal)
                        File.Delete(filePath)
                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub


    End Class

End Namespace
