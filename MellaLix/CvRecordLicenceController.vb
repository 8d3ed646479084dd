' Runs a content licence check over the library's video data and turns the outcome into the list
' of video IDs that the root form treats as invalid. The public entry point picks a setup path by
' LibraryMain.isLocalManager. Each path builds a licensee from the school name read in the shared
' constructor, then a repository and a LocalContentValidator, wires event handlers and calls Run.
' On completion, records from expired results that no unexpired result covers are counted and may
' be offered for renewal, and licensed records outside the valid set are written to
' RootForm.InvalidVideos under a lock. An abort carrying an exception shows a message, logs it and
' marks every licensed record invalid.
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports ElvaRia.Data.Local
Imports System.Threading
Imports ElvaRia.Forms
Imports System.Windows.Forms
Imports FenviNor
Imports ElvaRia.Data.Utility.Server
Imports FenviNor.Log
Imports ElvaRia.CvIO
Friend Class CvRecordLicenceController
    ''' <summary>
    ''' Set once by the shared constructor from the licence's Name, then copied into a new
    ''' CustomInfo for every validator run.
    ''' </summary>
    Private Shared schoolName As String
    Private Shared appName As String

    ''' <summary>
    ''' Runs once before the class is first used, so both fields are filled before any handler reads
    ''' them; the Using disposes the licence object right after its Name is read.
    ''' </summary>
    Shared Sub New()
        Using lic As New FenviNor.CvLicense
            schoolName = lic.Name
        End Using

        If LibraryMain.isLocalManager Then
            appName = "ElvaRia Publisher"
        Else
            appName = "ElvaRia Publisher"
        End If
    End Sub

    ''' <summary>
    ''' When isLocalManager is True this goes to the path that also handles ProcessAborted; when it
    ''' is False it goes to the path that handles only start and completion.
    ''' </summary>
    Public Shared Sub ValidateExpiredLicensedRecords(datasource As ILibraryDataSource)
        If LibraryMain.isLocalManager Then
            CvRecordLicenceController.ValidateExpiredLicensedRecordsInServer(datasource)
        Else
            CvRecordLicenceController.ValidateExpiredLicensedRecordsInManager(datasource)
        End If
    End Sub

    Private Shared Sub ValidateExpiredLicensedRecordsInServer(datasource As ILibraryDataSource)
        Dim licensee As New CustomInfo With {.SchoolName = schoolName}
        Dim repo As New LocalLicenceRepository With {.Licensee = licensee}
        ' The licensee object is shared by the repository and the validator, and the validator
        ' reads the raw data set rather than the ILibraryDataSource wrapper.
        Dim validator As New LocalContentValidator With {.Licensee = licensee, .DataSource = datasource.RawData, .LicenceRepository = repo}
        AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
        AddHandler validator.ProcessAborted, AddressOf Validator_ProcessAborted
        AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted
        ' Results come back only through the handlers attached above, and those handlers take a
        ' lock on InvalidVideos before changing it.
        validator.Run()
    End Sub

    Private Shared Sub Validator_ProcessStarted(sender As Object, e As EventArgs)
    End Sub

    Private Shared Sub Validator_ProcessAborted(sender As Object, e As ContentValidationEventArgs)
        ' Nothing happens when there is no exception or when it is a ThreadAbortException, so an
        ' aborted thread leaves InvalidVideos unchanged.
        If e.Exception IsNot Nothing AndAlso TypeOf e.Exception IsNot ThreadAbortException Then
            Dim message As String = Nothing
            ' A LicenseException puts its own message in the middle of the text, while any other
            ' exception gets a generic line and its message is appended as Details.
            If TypeOf e.Exception Is LicenseException Then
                If e.Exception.InnerException Is Nothing Then
                    message = String.Format("ElvaRia content licence validation failed.{0}{0}{1}{0}{0}None of the licensed videos will be available to ElvaRia users.", vbNewLine, e.Exception.Message)
                Else
                    message = String.Format("ElvaRia content licence validation failed.{0}{0}{1}{0}{0}None of the licensed videos will be available to ElvaRia users.", vbNewLine, e.Exception.Message)
                End If
            Else
                message = String.Format("ElvaRia content licence validation failed.{0}{0}Error occurred while validating content licence.{0}{0}None of the licensed videos will be available to ElvaRia users.{0}{0}Details: {1}", vbNewLine, e.Exception.Message)
            End If
            CvUiUtil.ShowMessage(LibraryMain.RootForm, message, appName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            ' The log entry stores the exception, the same text the user saw, and a fixed
            ' identifier that ties the entry to this handler.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(e.Exception, message, "{34F17974-1445-4342-8EC6-50EF30E48FA5}")

            ' After a failure no result can be trusted, so every licensed record in the
            ' validator's data set is listed as invalid.
            Dim recordList As IEnumerable(Of ElvaRiaVideo.CV_VideosRow) = LocalLicenceRepository.GetLicensedRecordList(DirectCast(sender, LocalContentValidator).DataSource)
            SyncLock LibraryMain.RootForm.InvalidVideos
                ' Clear and AddRange run inside one lock, so another thread that takes the same
                ' lock never sees a half-filled list; IDs are added in ascending order.
                LibraryMain.RootForm.InvalidVideos.Clear()
                LibraryMain.RootForm.InvalidVideos.AddRange(From row In recordList Select row.ID Order By ID)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' The whole body is wrapped in Try, so a failure while filtering is logged and not passed back
    ''' to the validator.
    ''' </summary>
    Private Shared Sub Validator_ProcessCompleted(sender As Object, e As ContentValidationEventArgs)
        Try
            Dim dataSource As ElvaRiaVideo = DirectCast(sender, LocalContentValidator).DataSource

            Dim licensedRecordList As IEnumerable(Of ElvaRiaVideo.CV_VideosRow) = LocalLicenceRepository.GetLicensedRecordList(dataSource)
            ' Any record from an unexpired result counts as valid, even if an expired result also
            ' lists it.
            Dim validRecordList As IEnumerable(Of ElvaRiaVideo.CV_VideosRow) = CvRecordLicenceController.GetValidRecordList(e.Results)

            Dim recordsWithPresentLicence As New List(Of ElvaRiaVideo.CV_VideosRow)
            Dim recordsWithExpiredLicence As New List(Of ElvaRiaVideo.CV_VideosRow)

            ' For each expired result, the Group Join with DefaultIfEmpty keeps only records whose
            ' ID is absent from the valid set; for example, expired IDs 1, 2 and 3 with valid ID 2
            ' leave 1 and 3.
            For Each result As ContentValidationResult In e.Results
                If (result.LicenceExpired) Then
                    If (result.Records Is Nothing) Then Continue For
                    Dim licensedRecordGroups = From recordRow In result.Records
                                 Group Join validRecord In validRecordList
                                     On recordRow.ID Equals validRecord.ID
                                     Into recordGroup = Group
                                     From emptyRecord In recordGroup.DefaultIfEmpty
                                 Where emptyRecord Is Nothing
                                 Select recordRow

                    ' Records are split by whether the expired result still carries a Licence
                    ' object: with one they go to recordsWithPresentLicence, without one to
                    ' recordsWithExpiredLicence.
                    If result.Licence IsNot Nothing Then
                        recordsWithPresentLicence.AddRange(licensedRecordGroups)
                    Else
                        recordsWithExpiredLicence.AddRange(licensedRecordGroups)
                    End If
                End If
            Next

            ' Distinct compares rows with their default equality and removes duplicates that arise
            ' when several expired results list the same row.
            Dim recordsWithExpiredLicenceDistinctList As List(Of ElvaRiaVideo.CV_VideosRow) = (From row In recordsWithPresentLicence Distinct).ToList
            Dim recordsWithoutLicenceDistinctList As List(Of ElvaRiaVideo.CV_VideosRow) = (From row In recordsWithExpiredLicence Distinct).ToList

            ' For example, 2 rows from the first list and 1 from the second give 3, which is shown
            ' in the prompt and passed to Subscriptions.
            Dim recordCountWithoutValidLicenceInValidators As Integer = recordsWithExpiredLicenceDistinctList.Count + recordsWithoutLicenceDistinctList.Count
            ' When the count is zero the method changes nothing, so InvalidVideos keeps whatever
            ' it held before.
            If recordCountWithoutValidLicenceInValidators > 0 Then

                'SERVER ONLY
                If LibraryMain.isLocalManager Then
                    Dim title As String = CvRecordLicenceController.ConstructErrorMessageInServer(recordsWithExpiredLicenceDistinctList, recordsWithoutLicenceDistinctList)

                    ' Because of AndAlso, Subscriptions is created and Renew is called only after
                    ' a Yes. A True result clears InvalidVideos and returns early, while No or a
                    ' failed renewal falls through to the filtering below.
                    If CvUiUtil.ShowMessage(LibraryMain.RootForm, title, appName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes AndAlso New Subscriptions(True, LibraryMain.LibraryDatabasePath, recordCountWithoutValidLicenceInValidators).Renew = True Then
                        SyncLock (LibraryMain.RootForm.InvalidVideos)
                            LibraryMain.RootForm.InvalidVideos.Clear()
                        End SyncLock
                        Return
                    End If
                End If
                '-- SERVER ONLY
                Dim licensedButInvalidRecords = From licensedRecord In licensedRecordList
                                                Group Join validRecord In validRecordList
                                                    On licensedRecord.ID Equals validRecord.ID
                                                    Into recordGroup = Group
                                                    From emptyRecord In recordGroup.DefaultIfEmpty
                                                Where emptyRecord Is Nothing
                                                Select licensedRecord

                ' The list is rebuilt from every licensed record in the repository whose ID is not
                ' in the valid set, not only from the rows counted above, and it is stored in
                ' ascending ID order.
                SyncLock LibraryMain.RootForm.InvalidVideos
                    LibraryMain.RootForm.InvalidVideos.Clear()
                    LibraryMain.RootForm.InvalidVideos.AddRange(From row In licensedButInvalidRecords Select row.ID Order By ID)
                End SyncLock
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while filtering licensed record.", "{6045AD9B-0C7C-456A-885F-DF8ED93714CA}")
        End Try
    End Sub

    ''' <summary>
    ''' Collects records only from results whose licence has not expired and skips results without
    ''' records. The rows are gathered eagerly, and Distinct is applied to the returned query.
    ''' </summary>
    Private Shared Function GetValidRecordList(results As IEnumerable(Of ContentValidationResult)) As IEnumerable(Of ElvaRiaVideo.CV_VideosRow)
        Dim recordRowList As New List(Of ElvaRiaVideo.CV_VideosRow)
        For Each validatorResult As ContentValidationResult In results
            If validatorResult.LicenceExpired = False Then
                If validatorResult.Records Is Nothing Then Continue For
                recordRowList.AddRange(validatorResult.Records)
            End If
        Next

        Return (From row In recordRowList Distinct)
    End Function

    Private Shared Function ConstructErrorMessageInServer(recordsWithExpiredLicence As List(Of ElvaRiaVideo.CV_VideosRow), recordsWithoutLicence As List(Of ElvaRiaVideo.CV_VideosRow)) As String
        Dim errorMessage As String = Nothing
        ' With 2 rows in the first list and 1 in the second, the message reads "ElvaRia contains
        ' 3 videos..." followed by tab-indented lines for 2 expired and 1 without licence.
        Dim invalidRecordCount As Integer = recordsWithExpiredLicence.Count + recordsWithoutLicence.Count
        Dim indent As String = vbTab
        If invalidRecordCount = 1 Then
            errorMessage = String.Format("ElvaRia contains {0} video, which is not available to ElvaRia users:{1}{1}", invalidRecordCount, vbNewLine)
        Else
            errorMessage = String.Format("ElvaRia contains {0} videos, which are not available to ElvaRia users:{1}{1}", invalidRecordCount, vbNewLine)
        End If

        ' Each category line is added only when its list is non-empty and uses singular wording
        ' when its count is exactly one.
        If recordsWithExpiredLicence.Count > 0 Then
            If recordsWithExpiredLicence.Count = 1 Then
                errorMessage = String.Format("{0}{1}{2} video's content licence has expired.{3}", errorMessage, indent, recordsWithExpiredLicence.Count, vbNewLine)
            Else
                errorMessage = String.Format("{0}{1}{2} videos' content licences have expired.{3}", errorMessage, indent, recordsWithExpiredLicence.Count, vbNewLine)
            End If
        End If

        If recordsWithoutLicence.Count > 0 Then
            If recordsWithoutLicence.Count = 1 Then
                errorMessage = String.Format("{0}{1}{2} video does not have content licence.{3}", errorMessage, indent, recordsWithoutLicence.Count, vbNewLine)
            Else
                errorMessage = String.Format("{0}{1}{2} videos do not have content licences.{3}", errorMessage, indent, recordsWithoutLicence.Count, vbNewLine)
            End If
        End If

        ' The message ends with a yes/no question because the caller's Yes answer is what triggers
        ' renewal.
        errorMessage = String.Format("{0}{1}Would you like to attempt to renew these videos?{1}{1}NOTE: This process may take several minutes to complete", errorMessage, vbNewLine)
        Return errorMessage
    End Function
    

    ''' <summary>
    ''' This path builds the same licensee, repository and validator as the other path but attaches
    ''' no ProcessAborted handler, so here an abort leaves InvalidVideos as it was.
    ''' </summary>
    Private Shared Sub ValidateExpiredLicensedRecordsInManager(datasource As ILibraryDataSource)
        Dim licensee As New CustomInfo With {.SchoolName = schoolName}
        Dim repo As New LocalLicenceRepository With {.Licensee = licensee}
        Dim validator As New LocalContentValidator With {.Licensee = licensee, .DataSource = datasource.RawData, .LicenceRepository = repo}
        AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
        AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted
        validator.Run()
    End Sub

    ''' <summary>
    ''' Builds the text from a single list and always adds the expired line, so an empty list reads
    ''' "0 videos" twice. It closes by pointing to an administrator instead of offering renewal.
    ''' </summary>
    Private Shared Function ConstructErrorMessageInManager(licenceExpiredRecordList As List(Of ElvaRiaVideo.CV_VideosRow)) As String
        Dim recordCount As Integer = licenceExpiredRecordList.Count

        ' Construct error message
        Dim errorMessage As String = Nothing
        Dim invalidRecordCount As Integer = recordCount
        If invalidRecordCount = 1 Then
            errorMessage = String.Format("ElvaRia contains {0} video, which is not available to ElvaRia users:{1}{1}", invalidRecordCount, vbNewLine)
        Else
            errorMessage = String.Format("ElvaRia contains {0} videos, which are not available to ElvaRia users:{1}{1}", invalidRecordCount, vbNewLine)
        End If

        Dim indent = vbTab
        If recordCount = 1 Then
            errorMessage = String.Format("{0}{1}{2} video's content licence has expired.{3}", errorMessage, indent, recordCount, vbNewLine)
        Else
            errorMessage = String.Format("{0}{1}{2} videos' content licences have expired.{3}", errorMessage, indent, recordCount, vbNewLine)
        End If

        errorMessage = String.Format("{0}{1}You may need to contact your ElvaRia administrator to renew those videos.", errorMessage, vbNewLine)
        Return errorMessage
    End Function
End Class
