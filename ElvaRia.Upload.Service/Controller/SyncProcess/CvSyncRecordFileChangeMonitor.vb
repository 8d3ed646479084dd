' Decides whether a record file sync should start by fingerprinting the files behind each library
' video record and comparing the fingerprints with those kept from the previous check. A record's
' fingerprint is a hash over the type, size and UTC write time of its cover image (or its first
' chapter when the cover yields nothing) and of each of its resources. When a fingerprint changed,
' a record appeared, or the kept list has outlived its 24-hour validity, the kept list is replaced
' and the base class's sync start is invoked.
Imports System.IO
Imports System.Text
Imports FenviNor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Data.Local


Namespace Controller.SyncProcess
    Friend Class CvSyncRecordFileChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor
        ''' <summary>
        ''' Fixed GUID for the kept stamp list, so every instance of this monitor uses the same list
        ''' id.
        ''' </summary>
        Private Const SYNC_RECORD_LIST_ID As String = "{1EBA0088-0F8E-49B3-81E7-56142B6C964A}"

        Private lastPackageFileStamps As DictionaryList = CreateDictionaryList(SYNC_RECORD_LIST_ID)

        ''' <summary>
        ''' Returns True when no sync was needed (nothing changed, or there are no records) and
        ''' False when the base sync start was invoked, whose own result is discarded, or when an
        ''' error was logged.
        ''' </summary>
        Protected Overrides Function TryToStartSyncSchedule() As Boolean
            Dim newStampList As Dictionary(Of Integer, String) = Nothing
            Try
                Using datasource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    datasource.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)

                    newStampList = GetSyncRecordFileStamps(datasource)
                End Using

                ' With no records the kept list is reset to empty and no sync starts; the next
                ' non-empty list then counts as changed, since all of its keys are new.
                If newStampList.Count > 0 Then
                    Dim needToCheckStamps As Boolean = False
                    Dim oldStampList As Dictionary(Of Integer, String) = lastPackageFileStamps.GetValues()

                    If HaveStampsChanged(oldStampList, newStampList) Then
                        needToCheckStamps = True
                    ElseIf lastPackageFileStamps.IsExpired Then
                        needToCheckStamps = True
                    End If

                    If needToCheckStamps Then
                        ' The new stamps are stored before the base start so the next check
                        ' compares against them.
                        lastPackageFileStamps.Initialize(newStampList)

                        MyBase.TryToStartSyncSchedule()
                    Else
                        Return True
                    End If
                    Return False
                Else
                    lastPackageFileStamps.Initialize(newStampList)
                    Return True
                End If
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to start record file sync process.", "{4390D324-0C0F-48BB-A6E0-422F8E9C8018}")
                Return False
            End Try
        End Function

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)
        End Sub

        ''' <summary>
        ''' The list is named after the concrete runtime type and stays valid for 24 hours; once
        ''' IsExpired reports true, a sync is started even if no stamp changed.
        ''' </summary>
        Private Function CreateDictionaryList(ByVal listId As String) As DictionaryList
            Dim id As New Guid(listId)
            Dim name As String = Me.GetType().FullName
            Dim validPeriod As New TimeSpan(24, 0, 0)

            Dim dictionaryList As New DictionaryList(id)
            dictionaryList.Name = name
            dictionaryList.ValidPeriod = validPeriod
            Return dictionaryList
        End Function


        ''' <summary>
        ''' Adds "type name|length|UTC write ticks|" for a file that exists and is not empty, e.g.
        ''' "&lt;type&gt;|1024|&lt;ticks&gt;|" for a 1024-byte file. Nothing, a missing or empty
        ''' file, or an unreadable one adds nothing; exceptions are swallowed so one bad path does
        ''' not stop stamping.
        ''' </summary>
        Private Sub AppendAttachedFileStampSeed(ByVal builder As StringBuilder, ByVal attachedFile As ClkPackage.AttachedFile)
            Dim stampSeed As String = Nothing
            Try
                If attachedFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(attachedFile.Path) Then
                    Dim fileInfo As New FileInfo(attachedFile.Path)
                    If fileInfo.Exists AndAlso fileInfo.Length > 0 Then
                        stampSeed = String.Format("{0}|{1}|{2}|", attachedFile.GetType().Name, fileInfo.Length, fileInfo.LastWriteTimeUtc.Ticks)
                    End If
                End If
            Catch
            End Try
            If Not String.IsNullOrEmpty(stampSeed) Then
                builder.Append(stampSeed)
            End If
        End Sub

        Private Function GetPackageFileStamp(ByVal package As ClkPackage) As String
            Dim stampSeed As New StringBuilder
            'Covers
            Dim attachedFile = package.CoverImage
            AppendAttachedFileStampSeed(stampSeed, attachedFile)

            'Get chapter data if no cover data was present
            If stampSeed.Length <= 0 Then
                ' Consulted only when the cover added no seed; with no chapters FirstOrDefault
                ' gives Nothing, which adds nothing.
                Dim chapter = package.Chapters.FirstOrDefault()
                AppendAttachedFileStampSeed(stampSeed, chapter)
            End If

            'Get resource data
            For Each res As ClkPackage.Resource In package.Resources()
                AppendAttachedFileStampSeed(stampSeed, res)
            Next

            Dim stamp As String = String.Empty
            ' A record with no usable files gets an empty stamp instead of a hash; it is still
            ' listed, so a file added later changes its stamp.
            If stampSeed.Length > 0 Then
                stamp = Me.GetService(Of CvCalculator)().Md5CalcStr(stampSeed.ToString)
            End If
            Return stamp
        End Function

        Private Function GetSyncRecordFileStamps(ByVal datasource As DirectLibraryOnlineServiceDataSource) As Dictionary(Of Integer, String)
            ServiceLog.RecordMessage(, String.Format("Getting record file stamps list for {0}...", Me.GetType().Name), "{77419180-C666-45C4-89B7-47FC6F754ED6}")
            Dim watch As New Stopwatch
            watch.Start()

            Dim stampList As New Dictionary(Of Integer, String)
            Dim recordList As Dictionary(Of Integer, CvdbRecord) = datasource.GetSyncVideoList()


            For Each record As CvdbRecord In recordList.Values
                Dim recordId As Integer = record.ID
                Dim stamp As String = String.Empty
                ' Each package is disposed once its stamp is taken; reading goes through the
                ' caller's data source, which must still be open.
                Using package As New ClkPackage
                    package.ReadLibraryRecord(recordId, datasource)
                    stamp = Me.GetPackageFileStamp(package)
                End Using

                stampList.Add(recordId, stamp)
            Next

            watch.Stop()
            ServiceLog.RecordMessage(, String.Format("Number of items in record file stamps list: {0}, time elapsed: {1} minutes.", stampList.Count, watch.Elapsed.TotalMinutes), "{87D2B51D-6C0E-4660-AC19-381515C1C755}")
            Return stampList
        End Function

        ''' <summary>
        ''' True when a shared key's stamp differs or the new list has a key the old one lacks.
        ''' Removed records alone do not count: old {1:"a",2:"b"} against new {1:"a"} gives False.
        ''' </summary>
        Private Function HaveStampsChanged(ByVal oldStamps As Dictionary(Of Integer, String), ByVal newStamps As Dictionary(Of Integer, String)) As Boolean
            For Each oldKvp As KeyValuePair(Of Integer, String) In oldStamps
                Dim key As Integer = oldKvp.Key
                Dim oldValue As String = oldKvp.Value

                If newStamps.ContainsKey(key) Then
                    Dim newValue As String = newStamps(key)
                    If oldValue <> newValue Then
                        Return True
                    End If
                End If
            Next
            For Each newKvp As KeyValuePair(Of Integer, String) In newStamps
                Dim key As Integer = newKvp.Key
                If Not oldStamps.ContainsKey(key) Then
                    Return True
                End If
            Next

            Return False
        End Function

    End Class
End Namespace
