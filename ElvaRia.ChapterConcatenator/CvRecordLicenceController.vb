' Checks the content licences of the local video library and records which videos must be withheld
' from users. A shared constructor reads the licensee name once. The public entry point builds a
' validator over the data source's raw data, attaches shared handlers for its events and runs it.
' On completion, videos covered only by expired or missing licences are collected, offered for
' renewal when running as local manager, and their IDs are written, sorted, into the main form's
' shared InvalidVideos list under a lock. An aborted server run reports the failure and marks
' every licensed record invalid.
Imports FenviNor.Log
Imports FenviNor.ElvaRiaVideo
Imports ElvaRia.Data.Local
Imports ElvaRia.License.Validator

Friend Class CvRecordLicenceController
    ''' <summary>
    ''' Licensee name read once by the shared constructor and copied into every CustomInfo the
    ''' validators receive.
    ''' </summary>
    Private Shared schoolName As String
    ''' <summary>
    ''' Caption used for every message box this class shows.
    ''' </summary>
    Private Shared appName As String

    Shared Sub New()
        ' The licence object is disposed by Using as soon as its name has been read.
        Using cv As New FenviNor.CvLicense
            schoolName = cv.Name
        End Using

        If MainForm.isLocalManager Then
            appName = "ElvaRia Chapter Concatenator"
        Else
            appName = "ElvaRia Chapter Concatenator"
        End If
    End Sub

    ''' <summary>
    ''' Local manager takes the server path, otherwise the manager path; the two differ only in that
    ''' the server path also subscribes to ProcessAborted.
    ''' </summary>
    Public Shared Sub ValidateExpiredLicensedRecords(ByVal datasource As ILibraryDataSource)
        If MainForm.isLocalManager Then
            ValidateExpiredLicensedRecordsInServer(datasource)
        Else
            ValidateExpiredLicensedRecordsInManager(datasource)
        End If
    End Sub


    '===================================
    Private Shared Sub ValidateExpiredLicensedRecordsInServer(ByVal datasource As ILibraryDataSource)
        ' Repository and validator share one CustomInfo, so both see the same licensee name.
        Dim custominfo As New ElvaRia.License.CustomInfo
        custominfo.SchoolName = schoolName
        Dim licencerepository As New ElvaRia.License.Validator.LocalLicenceRepository() With {.Licensee = custominfo}
        Dim validator As New ElvaRia.License.Validator.LocalContentValidator() With {.Licensee = custominfo, .DataSource = datasource.RawData, .LicenceRepository = licencerepository}

        ' Handlers must be attached before Run is called, or events raised during the run would go
        ' unhandled.
        AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
        AddHandler validator.ProcessAborted, AddressOf Validator_ProcessAborted
        AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted
        validator.Run()
    End Sub


    Private Shared Sub Validator_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)
        'do nothing for now
    End Sub

    ''' <summary>
    ''' Only a non-null exception other than ThreadAbortException produces a message, a log entry
    ''' and a list update; otherwise InvalidVideos is left as it was.
    ''' </summary>
    Private Shared Sub Validator_ProcessAborted(ByVal sender As Object, ByVal e As ContentValidationEventArgs)
        If e.Exception IsNot Nothing AndAlso Not TypeOf e.Exception Is System.Threading.ThreadAbortException Then
            Dim msg As String = Nothing

            ' A LicenseException's own message is shown between the fixed sentences; any other
            ' exception gets a generic explanation with its message appended as Details.
            If TypeOf e.Exception Is ElvaRia.License.LicenseException Then
                If e.Exception.InnerException Is Nothing Then
                    msg = String.Format("ElvaRia content licence validation failed.{0}{0}{1}{0}{0}None of the licensed videos will be available to ElvaRia users.", vbCrLf, e.Exception.Message)
                Else
                    msg = String.Format("ElvaRia content licence validation failed.{0}{0}{1}{0}{0}None of the licensed videos will be available to ElvaRia users.", vbCrLf, e.Exception.Message)
                End If
            Else
                msg = String.Format("ElvaRia content licence validation failed.{0}{0}Error occurred while validating content licence.{0}{0}None of the licensed videos will be available to ElvaRia users.{0}{0}Details: {1}", vbCrLf, e.Exception.Message)
            End If

            ' The user sees the message first; the same text is then logged together with the
            ' exception.
            CvUiUtil.ShowMessage(MainForm.RootForm, msg, appName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(e.Exception, msg, "{34F17974-1445-4342-8EC6-50EF30E48FA5}")

            'validation all content
            Dim validator = CType(sender, LocalContentValidator)
            ' Because validation did not finish, every licensed record of the validator's data
            ' source is treated as invalid; licensed IDs 9, 2 and 5 leave InvalidVideos holding 2,
            ' 5, 9.
            Dim licensedRecords = LocalLicenceRepository.GetLicensedRecordList(validator.DataSource)

            ' The list itself is the lock, so code that also locks it never sees it between Clear
            ' and AddRange.
            SyncLock MainForm.RootForm.InvalidVideos
                MainForm.RootForm.InvalidVideos.Clear()

                MainForm.RootForm.InvalidVideos.AddRange(From row As FenviNor.ElvaRiaVideo.CV_VideosRow In licensedRecords
                                   Select row.ID
                                   Order By id)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Compares each expired result's records against all records covered by a live licence,
    ''' reports what remains, and rebuilds InvalidVideos from the licensed records not covered by a
    ''' live licence.
    ''' </summary>
    Private Shared Sub Validator_ProcessCompleted(ByVal sender As Object, ByVal e As ContentValidationEventArgs)
        Try
            Dim validator = CType(sender, LocalContentValidator)
            Dim licensedRecords = LocalLicenceRepository.GetLicensedRecordList(validator.DataSource)
            ' A record is valid if it appears in any result whose licence has not expired.
            Dim validRecords = GetValidRecordList(e.Results)

            Dim recordsWithExpiredLicence As New List(Of CV_VideosRow)
            Dim recordsWithoutLicence As New List(Of CV_VideosRow)

            For Each result In e.Results
                If result.LicenceExpired AndAlso result.Records IsNot Nothing Then
                    ' Left anti-join keeping records whose ID is not among the valid ones; records
                    ' with IDs 1, 2, 3 against valid ID 2 yield 1 and 3, so a video also under a
                    ' live licence is not reported.
                    Dim query = From recordRow In result.Records
                                Group Join validRecord In validRecords
                                On recordRow.ID Equals validRecord.ID
                                Into recordGroup = Group
                                From emptyRecord In recordGroup.DefaultIfEmpty
                                Where emptyRecord Is Nothing
                                Select recordRow

                    ' An expired result that still carries a Licence counts as expired; one
                    ' without a Licence counts as unlicensed.
                    If result.Licence IsNot Nothing Then
                        recordsWithExpiredLicence.AddRange(query)
                    Else
                        recordsWithoutLicence.AddRange(query)
                    End If
                End If
            Next

            ' Distinct drops rows reported by more than one result; the summed count drives both
            ' the message and the renewal request size.
            Dim withExpiredLicence = recordsWithExpiredLicence.Distinct().ToList()
            Dim withoutLicence = recordsWithoutLicence.Distinct().ToList()
            Dim invalidVideoCount = withExpiredLicence.Count + withoutLicence.Count

            If invalidVideoCount > 0 Then
                ' Renewal is offered only to the local manager; other roles go straight to
                ' rebuilding the list.
                If MainForm.isLocalManager Then
                    Dim msg = ConstructErrorMessageInServer(withExpiredLicence, withoutLicence)
                    Dim cvResult = CvUiUtil.ShowMessage(MainForm.RootForm, msg, appName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    If cvResult = Windows.Forms.DialogResult.Yes Then
                        ' If Renew reports success the list is emptied and the method returns; a
                        ' No answer or a failed renewal falls through to marking the videos
                        ' invalid.
                        Dim subcriptions = New Subscriptions(True, MainForm.LibraryDatabasePath, invalidVideoCount)
                        If subcriptions.Renew() Then
                            SyncLock MainForm.RootForm.InvalidVideos
                                MainForm.RootForm.InvalidVideos.Clear()
                            End SyncLock
                            Return
                        End If
                    End If
                End If

                ' Same anti-join over every licensed record, so a licensed record missing from all
                ' live-licence results is marked invalid even if no expired result listed it.
                Dim invalidVideoIDs = From licensedRecord In licensedRecords
                                      Group Join validRecord In validRecords
                                      On licensedRecord.ID Equals validRecord.ID
                                      Into recordGroup = Group
                                      From emptyRecord In recordGroup.DefaultIfEmpty
                                      Where emptyRecord Is Nothing
                                      Select licensedRecord

                'store invalid videos in main form
                SyncLock MainForm.RootForm.InvalidVideos
                    MainForm.RootForm.InvalidVideos.Clear()
                    ' IDs are stored in ascending order.
                    MainForm.RootForm.InvalidVideos.AddRange(From row In invalidVideoIDs
                                                             Select row.ID
                                                             Order By id)
                End SyncLock
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so it does not escape the event handler.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while filtering licensed record.", "{6045AD9B-0C7C-456A-885F-DF8ED93714CA}")
        End Try
    End Sub

    ''' <summary>
    ''' Merges the records of every non-expired result that has records; results with Records of
    ''' Nothing are skipped.
    ''' </summary>
    Private Shared Function GetValidRecordList(ByVal results As IEnumerable(Of ContentValidationResult)) As IEnumerable(Of CV_VideosRow)
        Dim recordList = New List(Of CV_VideosRow)
        For Each result In results
            If Not result.LicenceExpired AndAlso result.Records IsNot Nothing Then
                recordList.AddRange(result.Records)
            End If
        Next

        ' Distinct is applied over the gathered list, so a row shared by two live results appears
        ' once.
        Return recordList.Distinct()
    End Function

    ''' <summary>
    ''' For 1 expired and 2 unlicensed videos this yields "ElvaRia contains 3 videos…" followed
    ''' by one tab-indented line per non-empty category. Singular or plural wording follows each
    ''' count.
    ''' </summary>
    Private Shared Function ConstructErrorMessageInServer(ByVal recordsWithExpiredLicence As List(Of CV_VideosRow), ByVal recordsWithoutLicence As List(Of CV_VideosRow)) As String
        Dim result As String = Nothing
        Dim total = recordsWithExpiredLicence.Count + recordsWithoutLicence.Count
        Dim ident = vbTab

        If total = 1 Then
            result = String.Format("ElvaRia contains {0} video, which is not available to ElvaRia users:{1}{1}", total, vbCrLf)
        Else
            result = String.Format("ElvaRia contains {0} videos, which are not available to ElvaRia users:{1}{1}", total, vbCrLf)
        End If

        ' Each category line is added only when its count is above zero, and each line starts with
        ' a tab.
        If recordsWithExpiredLicence.Count > 0 Then
            If recordsWithExpiredLicence.Count = 1 Then
                result = String.Format("{0}{1}{2} video's content licence has expired.{3}", result, ident, recordsWithExpiredLicence.Count, vbCrLf)
            Else
                result = String.Format("{0}{1}{2} videos' content licences have expired.{3}", result, ident, recordsWithExpiredLicence.Count, vbCrLf)
            End If
        End If

        If recordsWithoutLicence.Count > 0 Then
            If recordsWithoutLicence.Count = 1 Then
                result = String.Format("{0}{1}{2} video does not have content licence.{3}", result, ident, recordsWithoutLicence.Count, vbCrLf)
            Else
                result = String.Format("{0}{1}{2} videos do not have content licences.{3}", result, ident, recordsWithoutLicence.Count, vbCrLf)
            End If
        End If

        ' The closing question matches the Yes/No buttons of the box that shows this text.
        result = String.Format("{0}{1}Would you like to attempt to renew these videos?{1}{1}NOTE: This process may take several minutes to complete", result, vbCrLf)

        Return result
    End Function

    '=============================
    Private Shared Sub ValidateExpiredLicensedRecordsInManager(ByVal datasource As ILibraryDataSource)
        ' Built the same way as the server path, with a shared CustomInfo for repository and
        ' validator.
        Dim custominfo As New ElvaRia.License.CustomInfo
        custominfo.SchoolName = schoolName
        Dim licencerepository As New ElvaRia.License.Validator.LocalLicenceRepository() With {.Licensee = custominfo}
        Dim validator As New ElvaRia.License.Validator.LocalContentValidator() With {.Licensee = custominfo, .DataSource = datasource.RawData, .LicenceRepository = licencerepository}

        ' Only start and completion are handled here.
        AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
        AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted
        validator.Run()
    End Sub

    ''' <summary>
    ''' Single-category message for a list of expired records; 4 rows give "ElvaRia contains 4
    ''' videos…", then "4 videos' content licences have expired.", then advice to contact the
    ''' administrator instead of a renewal question.
    ''' </summary>
    Private Shared Function ConstructErrorMessageInManager(ByVal licenceExpiredRecordList As List(Of CV_VideosRow)) As String
        Dim total = licenceExpiredRecordList.Count
        Dim result As String = Nothing

        Select Case total
            Case 1
                result = String.Format("ElvaRia contains {0} video, which is not available to ElvaRia users:{1}{1}", total, vbCrLf)
            Case Else
                result = String.Format("ElvaRia contains {0} videos, which are not available to ElvaRia users:{1}{1}", total, vbCrLf)
        End Select

        Dim ident = vbTab
        If total = 1 Then
            result = String.Format("{0}{1}{2} video's content licence has expired.{3}", result, ident, total, vbCrLf)
        Else
            result = String.Format("{0}{1}{2} videos' content licences have expired.{3}", result, ident, total, vbCrLf)
        End If

        result = String.Format("{0}{1}You may need to contact your ElvaRia administrator to renew those videos.", result, vbCrLf)

        Return result
    End Function

End Class
