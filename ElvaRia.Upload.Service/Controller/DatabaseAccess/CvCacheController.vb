' Manages the cache side of the video library: it checks whether a package's files are in the
' local cache folder, marks videos as cached, and writes player and embedded links that point at a
' cache server. The cache server address comes from a machine-wide registry value, and both
' link-writing methods stop early when it is absent. Database work goes through the inherited
' writable handle hdlDbConn: it fills a typed CVDb dataset, changes its rows and pushes them back
' with Update. Each exception handler rethrows ThreadAbortException, so a thread abort is never
' turned into a logged failure or a False result.
Imports ElvaRia.Upload.Service.Log
Imports CVDb = FenviNor.ElvaRiaVideo
Imports ClkPackage = FenviNor.ClkPackage

Namespace Controller.DatabaseAccess
    ''' <summary>
    ''' The instance methods share the database handle and service container created by the base
    ''' constructor, while the Shared PackageCacheCreated uses neither.
    ''' </summary>
    Friend Class CvCacheController
        Inherits CvDatabaseController


        Public Sub New(ByVal parentProvider As IServiceProvider)
            ' False is passed for the read-only flag because CreateCacheLink and UpdateCacheLinks
            ' write rows back through hdlDbConn.Update.
            MyBase.New(False, parentProvider)
        End Sub

        ''' <summary>
        ''' Adds no cleanup of its own; the base class releases the database handle and the service
        ''' container.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal blDisposing As Boolean)
            MyBase.Dispose(blDisposing)
        End Sub

        ''' <summary>
        ''' Check whether the specified package has been downloaded to the cache folder.
        ''' </summary>
        ''' <returns>
        ''' true - whether the required package has been downloaded to the cache folder;
        ''' false - whether the required package has not been downloaded to the cache folder yet,
        ''' </returns>        
        Public Shared Function PackageCacheCreated(ByVal recordId As Integer, ByVal location As Upload.Components.Controller.Database.DataLocations) As Boolean
            Try
                ' Checking whether the record at its cached status or not
                Dim strCacheFolderPath As String = CvSyncState.LibraryInfo.LocalCacheDataPath

                ' Identifying the metadata data point file with the specified record Id
                Using deltaPackage As New ClkPackage
                    ' Loads the package for this record into the new ClkPackage; the check below
                    ' treats a non-positive ID or an empty chapter list as not cached.
                    ClkPackageRead.Initialize(deltaPackage, recordId)

                    If deltaPackage.ID > 0 AndAlso deltaPackage.Chapters.Count > 0 Then
                        ' Every chapter must have its file in the cache, so the first missing one
                        ' returns False and True means all were found. Each path is derived from
                        ' the cache folder, the chapter's checksum and the requested location.
                        For Each videoFile As ClkPackage.AttachedFile In deltaPackage.Chapters
                            Dim strCacheFilePath As String = Upload.Components.Data.FilePathFinder.GetCachedFilePath(strCacheFolderPath, videoFile.Checksum, location)
                            If Not IO.File.Exists(strCacheFilePath) Then
                                Return False
                            End If
                        Next
                        Return True
                    End If
                End Using
                Return False
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ' Any other failure, such as a package read error, is logged and reported as not
                ' cached.
                ServiceLog.RecordMessage(ex, Nothing, "{411D36EE-A0A2-40B1-8818-CA4DA5DBF35F}")
                Return False
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Get the list of videos which should be cached on a device.
        ''' </summary>
        ''' <returns></returns>
        Private Function GetCacheVideoList() As List(Of Integer)
            Dim strSQL As String = Nothing
            Dim cvVideoList As New List(Of Integer)
            Dim cvData As CVDb = Nothing

            Try
                ' Composing the SQL clause to get video list
                cvData = New CVDb
                ' EnforceConstraints is off so rows filled from an ad-hoc query are not rejected
                ' by the typed dataset's constraints while loading.
                cvData.EnforceConstraints = False
                ' The filter keeps video-type rows with an empty or null HomeURL that are either
                ' Synchronized but not Uploaded, or Cached. Each status test divides HomeStatus by
                ' a flag and takes MOD 2, which reads that flag's bit when the flag is a single
                ' bit: with flag 4 and status 6, 6 \ 4 = 1 and 1 MOD 2 = 1, so the bit is set. The
                ' join with CV_Categories drops videos whose CategoryID matches no category.
                Try
                    ' Composing the SQL clause to get the list of video should be cached.
                    strSQL = String.Format("SELECT b.* FROM CV_Categories a, CV_Videos b WHERE a.ID = b.CategoryID " &
                            "AND b.[ObjectTypeID] = {0} " &
                            "AND ( ( (b.[HomeStatus] \ {1}) MOD 2 = 1 " &
                            "AND   (b.[HomeStatus] \ {2}) MOD 2 = 0 " &
                            "AND   (b.[HomeURL] = '' OR b.[HomeURL] IS NULL) ) " &
                            "OR  ( (b.[HomeStatus] \ {3}) MOD 2 = 1 " &
                            "AND   (b.[HomeURL] = '' OR b.[HomeURL] IS NULL) ))" &
                            "ORDER BY b.ID ASC;",
                            CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos),
                            CInt(FenviNor.CvDbConstants.HomeStatus.Synchronized),
                            CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded),
                            CInt(FenviNor.CvDbConstants.HomeStatus.Cached))

                    ' Getting the video list from the library database.
                    hdlDbConn.Fill(CType(cvData, DataSet), cvData.CV_Videos.TableName, strSQL)
                Catch tae As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ' A failed query is logged but not rethrown, so the loop below runs over an
                    ' empty table and an empty list is returned.
                    ServiceLog.RecordMessage(ex, "Error occurred while getting the video info from database.", "{D1245C6E-E279-491a-9787-02FCE2F3F2E2}")
                Finally
                End Try

                ' Only the IDs are kept, in the ascending ID order given by the query.
                For Each cvVideoRow As CVDb.CV_VideosRow In cvData.CV_Videos.Rows
                    cvVideoList.Add(cvVideoRow.ID)
                Next

                Return cvVideoList
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while generating the cache video list.", "{65D5A790-BBBB-48cb-99B7-B0E924BFD977}")
                ' Nothing rather than an empty list signals a failure outside the query itself, so
                ' callers must check for Nothing.
                Return Nothing
            Finally
                If Not cvData Is Nothing Then
                    cvData.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Reads the CacheServerAddress value under the local machine registry key, opened
        ''' read-only. Returns Nothing when the key or value is missing or its text is empty, and
        ''' the link methods treat that as cache links disabled.
        ''' </summary>
        Public Function GetCacheHostServerAddress() As String
            Using rmKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                Dim objValue As Object = Nothing
                Dim strValue As String = Nothing

                If Not rmKey Is Nothing Then
                    objValue = rmKey.GetValue("CacheServerAddress")
                    If Not objValue Is Nothing Then
                        strValue = objValue.ToString()
                        If Not String.IsNullOrEmpty(strValue) Then
                            Return strValue
                        End If
                    End If
                End If
            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' Create cache links for a specified video by record ID. 
        ''' Return true - create the cache links and reserve the online links, return false - otherwise
        ''' </summary>
        ''' <param name="intRecordId"></param>
        ''' <returns></returns>
        Public Function CreateCacheLink(ByVal intRecordId As Integer) As Boolean
            Dim strCacheServerAddress As String = String.Empty
            Dim cvData As CVDb = Nothing

            Try
                strCacheServerAddress = GetCacheHostServerAddress()
                ' Without an address no link can be built, so the record is left untouched and
                ' False is returned before any database work.
                If String.IsNullOrEmpty(strCacheServerAddress) Then
                    Return False
                End If

                cvData = New CVDb
                cvData.EnforceConstraints = False
                ' dsData is the same object as cvData seen as a DataSet, and it is used for the
                ' Update call.
                Dim dsData As DataSet = cvData

                Try
                    ' Getting the specified record by using its ID
                    hdlDbConn.Fill(CType(cvData, DataSet), cvData.CV_Videos.TableName, _
                                   String.Format("SELECT * FROM CV_Videos WHERE ID={0} AND ObjectTypeID={1};", intRecordId, CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos)))
                Catch tae As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, String.Format("Error occurred while getting the library record to update its cache link. ID: {0}", intRecordId), "{FDB4D132-5F92-4b17-BB91-C06E219018B9}")
                    ' The rethrow reaches the outer handler, which logs again and returns False,
                    ' so a failed read changes nothing.
                    Throw
                Finally
                End Try

                ' Getting the records count.
                If cvData.CV_Videos.Rows.Count > 0 Then
                    Dim cvVideoRow As CVDb.CV_VideosRow = Nothing
                    ' Only the first row is used; the query filters on a single ID.
                    cvVideoRow = CType(cvData.CV_Videos.Rows(0), CVDb.CV_VideosRow)
                    ' The Cached bit is OR-ed in whether or not links are written below, so an
                    ' Uploaded video is marked cached but keeps its existing links.
                    cvVideoRow.HomeStatus = cvVideoRow.HomeStatus Or FenviNor.CvDbConstants.HomeStatus.Cached

                    ' Creating cache links
                    If (cvVideoRow.HomeStatus And FenviNor.CvDbConstants.HomeStatus.Uploaded) = 0 AndAlso Not String.IsNullOrEmpty(strCacheServerAddress) Then
                        ' Create cache link only if the cache server address is not empty and it is not internal provider.
                        Dim strCachePlayerLink As String = Nothing
                        Dim strCacheEmbeddedLink As String = Nothing

                        ' Generating the cache player link from template
                        strCachePlayerLink = "http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/Player.htm?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"
                        strCachePlayerLink = strCachePlayerLink.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", strCacheServerAddress)
                        strCachePlayerLink = strCachePlayerLink.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", (9053).ToString())
                        strCachePlayerLink = strCachePlayerLink.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", intRecordId.ToString())
                        cvVideoRow.HomeURL = strCachePlayerLink

                        ' Generating the cache embedded link from template
                        strCacheEmbeddedLink = "<script src=""http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/e.js?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}""></script>"
                        ' The embedded link is a script tag with the same host, port and record
                        ' ID, pointing at e.js instead of Player.htm.
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", strCacheServerAddress)
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", (9053).ToString())
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", intRecordId.ToString())
                        cvVideoRow.HomeEmbeddedLink = strCacheEmbeddedLink
                    End If

                    ' Update to the database.
                    Try
                        ' Update writes the changed row back; True means the status and any links
                        ' were saved.
                        hdlDbConn.Update(dsData, cvData.CV_Videos.TableName)
                        Return True
                    Catch tae As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, String.Format("Error occurred while updating record's cache links. ID: {0}", intRecordId), "{CE40BE97-1653-4c9d-A274-0DFA2F6AEDD5}")
                        Throw
                    Finally
                    End Try
                End If

                ' Reached when no video-type row has this ID; nothing is written.
                Return False
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Error occurred while creating cache link. ID: {0}", intRecordId), "{F18651D8-C4C6-420e-A1DC-8D783E9CFB22}")
                Return False
            Finally
                ' Runs on each return path, including the early ones, so the dataset is disposed
                ' however the method ends.
                If Not cvData Is Nothing Then
                    cvData.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Update cache links for cache enabled records.
        ''' </summary>
        Public Sub UpdateCacheLinks()
            Dim strSQL As String = String.Empty
            Dim strCacheServerAddress As String = String.Empty
            Dim cvData As CVDb = Nothing
            Dim dsData As DataSet = Nothing

            Try
                ' Get cache server address.
                strCacheServerAddress = GetCacheHostServerAddress()
                ' Generate cache links only if the cache server address is not empty.
                If String.IsNullOrEmpty(strCacheServerAddress) Then
                    ' Returns quietly when there is no address; unlike CreateCacheLink, nothing is
                    ' logged or reported to the caller.
                    Return
                End If

                cvData = New CVDb
                cvData.EnforceConstraints = False
                dsData = cvData

                Try
                    ' Selects rows that are Synchronized, not Uploaded and Cached, and whose
                    ' player or embedded link is null or does not contain the current address, so
                    ' links made for another server are rebuilt. The address is matched with *
                    ' wildcards on both sides, and each single quote in it is doubled so it stays
                    ' inside the SQL string literal. After a row is rewritten its links contain
                    ' the address, so a later run with the same address skips it.
                    strSQL = String.Format("SELECT * FROM CV_Videos WHERE " & _
                            "ObjectTypeID = {0} " & _
                            "AND (HomeStatus \ {1}) MOD 2 = 1 " & _
                            "AND (HomeStatus \ {2}) MOD 2 = 0 " & _
                            "AND (HomeStatus \ {3}) MOD 2 = 1 " & _
                            "AND ((HomeURL IS NULL OR HomeURL NOT LIKE '*{4}*')OR (HomeEmbeddedLink IS NULL OR HomeEmbeddedLink NOT LIKE '*{5}*'))", _
                            CInt(FenviNor.CvDbConstants.CvObjectTypes.Videos), CInt(FenviNor.CvDbConstants.HomeStatus.Synchronized), CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded), _
                            CInt(FenviNor.CvDbConstants.HomeStatus.Cached), strCacheServerAddress.Replace("'", "''"), strCacheServerAddress.Replace("'", "''"))
                    hdlDbConn.Fill(dsData, cvData.CV_Videos.TableName, strSQL)
                Catch tae As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while getting the library record to update cache lins.", "{68F6AA58-293D-4ca3-9EAA-0E721CA5775C}")
                    ' Failures here are logged and rethrown to the caller: this method has no
                    ' outer Catch, only the Finally that disposes the dataset.
                    Throw
                Finally
                End Try

                ' Both links of every selected row are rebuilt, whichever of the two was stale.
                For Each cvVideoRow As CVDb.CV_VideosRow In cvData.CV_Videos.Rows
                    Dim strCachePlayerLink As String = Nothing
                    Dim strCacheEmbeddedLink As String = Nothing

                    ' A row whose links cannot be built is skipped silently and keeps its old
                    ' values, while the remaining rows are still processed.
                    Try
                        ' Generating the cache player link from template
                        strCachePlayerLink = "http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/Player.htm?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"
                        strCachePlayerLink = strCachePlayerLink.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", strCacheServerAddress)
                        strCachePlayerLink = strCachePlayerLink.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", (9053).ToString())
                        strCachePlayerLink = strCachePlayerLink.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", cvVideoRow.ID.ToString())
                        cvVideoRow.HomeURL = strCachePlayerLink

                        ' Generating the cache embedded link from template
                        strCacheEmbeddedLink = "<script src=""http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/e.js?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}""></script>"
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", strCacheServerAddress)
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", (9053).ToString())
                        strCacheEmbeddedLink = strCacheEmbeddedLink.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", cvVideoRow.ID.ToString())
                        cvVideoRow.HomeEmbeddedLink = strCacheEmbeddedLink
                    Catch tae As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                    End Try

                Next cvVideoRow

                Try
                    ' A single Update call after the loop writes all the modified rows together.
                    hdlDbConn.Update(dsData, cvData.CV_Videos.TableName)
                Catch tae As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while updating record's cache links.", "{46B60EA9-00B6-4ac6-A0CF-6BA5FE5C7326}")
                    Throw
                Finally
                End Try
            Finally
                If Not cvData Is Nothing Then
                    cvData.Dispose()
                End If
            End Try
        End Sub

        Public Function VerifyLocalCacheServerInfo() As Boolean
            ' Read before the Try, so an exception from this property is not turned into a False
            ' result.
            Dim remoteLibraryInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
            Try
                ' Compares the locally configured cache server with the one recorded for the
                ' remote HomeUser. A mismatch is only logged, so True means the check ran, not
                ' that the two agree.
                Using cacheServerMgr As New ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager
                    Dim strLocalCacheServer As String = cacheServerMgr.GetDefaultCacheServerAddress()

                    ' Use computer name if its empty.
                    If String.IsNullOrEmpty(strLocalCacheServer) Then
                        ' The fallback is the DNS host entry name for this machine, which can be a
                        ' fully qualified name rather than the bare computer name.
                        strLocalCacheServer = Net.Dns.GetHostEntry(Net.Dns.GetHostName()).HostName
                    End If

                    If Not remoteLibraryInfo.HomeUser.CacheServerAddress = strLocalCacheServer Then
                        ServiceLog.RecordMessage(Nothing, String.Format("Local Cache Server setting is different between local and remote. Local Settings: {0}; Remote Settings: {1}", strLocalCacheServer, remoteLibraryInfo.HomeUser.CacheServerAddress), "{615D1450-D54A-4654-88EB-ED8A03DE5C08}")
                    End If
                End Using

                Return True
            Catch tae As Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ' Failures such as a DNS lookup error are logged and give False.
                ServiceLog.RecordMessage(ex, Nothing, "{388396EF-D225-420D-BB8F-0D9BEE4B7F5E}")
                Return False
            End Try
        End Function
    End Class
End Namespace
