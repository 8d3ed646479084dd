' Builds a spreadsheet report by copying an embedded .xls template to a dated file in the temp
' directory, filling named ranges in that file, and then copying the result to a destination the
' caller chose. Run drives three stages in order: ExtractExcelTemplet, then SaveRequestLog (which
' runs the statistics writers), then SaveToDesFile, updating the IProgressDisplayer taken from the
' service provider as it goes. A stage that fails reports through OnProcedureAborted itself and
' returns a failure value, so Run just stops, and OnProcedureFinished is raised only when all
' three succeed. Every writer opens its own CvExcelDatabase on the same temp path and disposes it
' before returning, so writers run strictly one after another. Most handlers pass
' ThreadAbortException upward instead of logging it.
Imports System.IO
Imports System.Threading
Imports FenviNor
Imports FenviNor.Log
Imports ElvaRia.Upload.Components

''' <summary>
''' Set DestinationFilePath before Run is invoked; with the default empty path the final copy throws
''' and the run ends through OnProcedureAborted instead of OnProcedureFinished.
''' </summary>
Friend Class CvExportController
    Inherits CvControllerBase


#Region "Attributes"

    ''' <summary>
    ''' 4 * 1024 * 1024 = 4,194,304 bytes per read. A 10 MB template is copied as reads of 4 MB, 4
    ''' MB and 2 MB, then one read returning 0 that ends the loop.
    ''' </summary>
    Private Const MAX_WRITE_BUFFER_SIZE As Integer = 4 * 1024 * 1024 '1024 * 1024 = 1 MB = 1,048,576 Bytes
    ''' <summary>
    ''' Absolute destination path. It is empty until DestinationFilePath is set and is read only by
    ''' SaveToDesFile.
    ''' </summary>
    Private destExcelFilePath As String

    ''' <summary>
    ''' Created in InitializeAttributes and disposed in Dispose. Run registers the extracted temp
    ''' report with it.
    ''' </summary>
    Private ctrlTmpFile As CvTempFileController


#End Region

#Region "Properties"

    Public Property DestinationFilePath() As String
        Get
            Return destExcelFilePath
        End Get


        Set(ByVal value As String)
            Dim fileInfo As FileInfo = Nothing

            ' FileInfo resolves a relative value against the process's current directory at the
            ' moment of setting. A later change of directory therefore does not move the target. A
            ' null or empty value throws here and leaves the previous path in place.
            fileInfo = New FileInfo(value)

            destExcelFilePath = fileInfo.FullName

        End Set
    End Property

#End Region

#Region "Methods"

#Region "Initialization"

    Public Sub New(ByVal serviceSet As IServiceProvider)
        ' The base class keeps the provider that GetService later reads for IProgressDisplayer.
        ' Fields are initialised only after the base constructor returns.
        MyBase.New(serviceSet)

        InitializeAttributes()
    End Sub


    Private Sub InitializeAttributes()
        destExcelFilePath = String.Empty

        ctrlTmpFile = New CvTempFileController
    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Disposes the temp-file controller, which holds the temp report path registered in Run,
    ''' before the base class releases its own state. The disposing flag is passed through
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If ctrlTmpFile IsNot Nothing Then
            ctrlTmpFile.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region "Overrided Utility Methods"

#End Region


#Region "Utility Methods"

    ''' <summary>
    ''' The result is the temp directory, exactly one separator, then "ElvaRiaUsageReport_" with
    ''' the current date as yyyyMMdd and ".xls". Trimming and re-adding the separator gives one
    ''' separator whether or not GetTempPath ends with one. Every run on the same day gets the same
    ''' path.
    ''' </summary>
    Public Shared Function GenerateExcelFilePath() As String
        Dim filePath As String = String.Empty

        filePath = String.Concat(Path.GetTempPath.TrimEnd(Path.DirectorySeparatorChar), Path.DirectorySeparatorChar, "ElvaRiaUsageReport_", DateTime.Now.ToString("yyyyMMdd"), ".xls")

        Return filePath
    End Function


    ''' <summary>
    ''' Calls GenerateExcelFilePath again and keeps only the part after the last separator. The
    ''' result matches the temp file's name only if both calls fall on the same date.
    ''' </summary>
    Public Shared Function GenerateExcelFileName() As String
        Dim excelFileName As String
        Dim excelFilePath As String = String.Empty

        excelFileName = String.Empty


        excelFilePath = GenerateExcelFilePath()

        excelFileName = System.IO.Path.GetFileName(excelFilePath)

        Return excelFileName

    End Function

#End Region

    ''' <summary>
    ''' Each helper that returns a failure value has already logged and raised the abort, so the
    ''' Exit Sub branches add no second report. Only the final path raises OnProcedureFinished.
    ''' </summary>
    Protected Overrides Sub Run(ByVal parameter As Object)
        Dim progressDisp As IProgressDisplayer

        Dim strTempFilePath As String = String.Empty

        ' Looked up once for the messages shown here. The helpers fetch the same service again
        ' instead of receiving it as a parameter.
        progressDisp = Me.GetService(Of IProgressDisplayer)()

        Try
            progressDisp.Message = "Creating report templet..."

            strTempFilePath = Me.ExtractExcelTemplet()

            ' Nothing or empty comes back only after ExtractExcelTemplet has reported its own
            ' abort, so leaving quietly is enough.
            If String.IsNullOrEmpty(strTempFilePath) = False Then
                ' Registered before any writing, so the temp copy stays tracked even when a later
                ' stage fails.
                ctrlTmpFile.AddToAutoDeleteList(strTempFilePath)
            Else
                Exit Sub
            End If

            progressDisp.Message = "Generating usage report..."


            ' False means SaveRequestLog has already raised the abort. The temp file is then never
            ' copied to the destination.
            If Me.SaveRequestLog(strTempFilePath) = False Then
                Exit Sub
            End If

            ' A failed copy has also reported itself, so Run skips the success message and the
            ' finished event.
            If Me.SaveToDesFile(strTempFilePath) = False Then
                Exit Sub
            End If

            progressDisp.Message = "Report generated."

            OnProcedureFinished(CvEventArgs.Empty)

        Catch ex As Exception
            Dim evtAborted As CvEventArgs

            ' Reached by exceptions the helpers let through, such as the ThreadAbortException they
            ' rethrow. For a thread abort the runtime raises the abort again after this handler
            ' ends.
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while generating report.", "{66ED2EB2-3FFD-468d-9AD5-1BC4F921E1B1}")

            evtAborted = New CvEventArgs
            evtAborted.Exception = ex
            OnProcedureAborted(evtAborted)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the template embedded under a fixed manifest resource name to the dated temp path and
    ''' returns that path. On failure it returns Nothing after raising the abort itself.
    ''' </summary>
    Private Function ExtractExcelTemplet() As String
        Dim progressDisp As IProgressDisplayer
        Dim buffer() As Byte = Nothing
        Dim bytesRead As Integer = 0

        Dim outputFilePath As String = String.Empty
        Dim resourceName As String = String.Empty

        Dim selfAssembly As System.Reflection.Assembly = Nothing


        progressDisp = Me.GetService(Of IProgressDisplayer)()

        Try
            outputFilePath = GenerateExcelFilePath()


            selfAssembly = System.Reflection.Assembly.GetExecutingAssembly

            ' This must match the embedded resource's full manifest name. If it does not,
            ' GetManifestResourceStream returns Nothing and the check below throws.
            resourceName = "UsageReport.ElvaRiaUsageReportTemplate.xls"

            ReDim buffer(MAX_WRITE_BUFFER_SIZE)

            Using inStream As Stream = selfAssembly.GetManifestResourceStream(resourceName)
                If inStream Is Nothing Then
                    Throw New Exception("Cannot extract report templet. The resource may have been corrupted.")
                End If

                ' FileMode.Create truncates an earlier report from the same day, because
                ' GenerateExcelFilePath yields one path per date.
                Using outStream As New FileStream(outputFilePath, FileMode.Create)
                    Do
                        ' Read may return fewer bytes than requested. Only bytesRead bytes are
                        ' written, so a short last chunk is copied exactly.
                        bytesRead = inStream.Read(buffer, 0, MAX_WRITE_BUFFER_SIZE)

                        ' At end of stream bytesRead is 0. That last Write copies nothing, and the
                        ' loop condition then stops.
                        outStream.Write(buffer, 0, bytesRead)
                    Loop While (bytesRead > 0)
                End Using
            End Using

            Return outputFilePath
        Catch ex As System.Threading.ThreadAbortException
            ' A thread abort skips the message, log and abort event here and travels up to Run's
            ' handler.
            Throw ex
        Catch ex As Exception
            Dim eventArgs As CvEventArgs

            progressDisp.Message = "Export process aborted."

            eventArgs = New CvEventArgs() With {.Exception = ex, .Message = "ElvaRia Usage Report encountered an error while creating the usage report file." & vbNewLine & vbNewLine _
                & "Please restart the program and try again later." & vbNewLine & vbNewLine _
                & "If problem reminds please contact ElvaRia staff."}

            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while analysing request log.", "{EC294E43-7081-4c85-B937-DFF425784A8A}")

            OnProcedureAborted(eventArgs)

            ' Nothing tells Run to stop without reporting the failure a second time.
            Return Nothing
        End Try

    End Function

#Region "SAVE Statistics INFO"

    ''' <summary>
    ''' Writes the statistics sections in a fixed order, each opening and closing its own
    ''' connection. Each section handles its own non-abort errors, so a failed section is logged and
    ''' the next still runs. The False from SaveStatisticsSummary is not checked, so this returns
    ''' True unless an exception escapes.
    ''' </summary>
    Private Function SaveStatisticsInfo(ByVal excelFilePath As String) As Boolean
        Dim progressDisp As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()


        progressDisp.Message = "Saving search criteria..."
        SaveStatisticsSearchCriteria(excelFilePath)

        progressDisp.Message = "Saving summary..."
        SaveStatisticsSummary(excelFilePath)


        progressDisp.Message = "Saving video access details..."
        SaveStatisticsVideoAccess(excelFilePath)

        progressDisp.Message = "Saving audio access details..."
        SaveStatisticsAudioAccess(excelFilePath)

        progressDisp.Message = "Saving image collection access details..."
        SaveStatisticsImageCollectionAccess(excelFilePath)

        progressDisp.Message = "Saving learning object access details..."
        SaveStatisticsLearningObjectAccess(excelFilePath)


        progressDisp.Message = "All info saved."

        Return True
    End Function


    ''' <summary>
    ''' Writes four search-criteria values into the SearchCriteria range, each paired with a fixed
    ''' selector key in the same column. User name and domain use column 1; the date range uses
    ''' column 2. An error stops the remaining pairs, is logged, and does not reach the caller.
    ''' </summary>
    Private Sub SaveStatisticsSearchCriteria(ByVal excelFilePath As String)
        Dim dbExcel As CvExcelDatabase = Nothing


        Try
            dbExcel = New CvExcelDatabase(excelFilePath)

            With dbExcel
                .HasHeaderRow = False

                .OpenExcelConnection()

                Dim slctCell As CvExcelCellContent = Nothing
                Dim dataCell As CvExcelCellContent = Nothing

                slctCell = New CvExcelCellContent() With {.ColumnNumber = 1, .Content = "{2983EAAF-D367-4695-9D8E-0075244B2E5B}"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 1, .Content = CvRequestDataAccess.Criteria.UserName}
                .SaveStatisticsInfo("SearchCriteria", slctCell, dataCell)

                slctCell = New CvExcelCellContent() With {.ColumnNumber = 1, .Content = "{18F0965F-0EE1-481e-89E9-BCB02E978571}"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 1, .Content = CvRequestDataAccess.Criteria.Domain}
                .SaveStatisticsInfo("SearchCriteria", slctCell, dataCell)


                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "{BA837EE9-A6A7-485c-ACEE-9FE19F321406}"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.Criteria.DateFrom}
                .SaveStatisticsInfo("SearchCriteria", slctCell, dataCell)

                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "{AD43900A-EAE9-492b-8F47-1DE5332E273A}"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.Criteria.DateTo}
                .SaveStatisticsInfo("SearchCriteria", slctCell, dataCell)
            End With

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving search criteria info.", "{7C62CBBA-A249-46e1-8309-B64C34A45F4C}")
        Finally
            ' Runs on success and failure alike, so the workbook connection never outlives this
            ' method.
            If dbExcel IsNot Nothing Then dbExcel.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes fifteen totals into StatisticsSummary, one SaveStatisticsInfo call each, all in
    ''' column 2. Each total is keyed by a selector content running from 98765000 to 98765140 in
    ''' steps of 10. The progress message changes before each total because each count calls
    ''' CvRequestDataAccess.
    ''' </summary>
    Private Function SaveStatisticsSummary(ByVal excelFilePath As String) As Boolean
        Dim dbExcel As CvExcelDatabase = Nothing
        Dim progressDisp As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()


        Try
            dbExcel = New CvExcelDatabase(excelFilePath)

            With dbExcel
                .HasHeaderRow = False

                .OpenExcelConnection()

                Dim slctCell As CvExcelCellContent = Nothing
                Dim dataCell As CvExcelCellContent = Nothing


                progressDisp.Message = "Saving video accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765000"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetRecordRequestList(DetailRequests.Video).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving video chapter downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765010"}
                ' This count adds two sources. If GetBinaryRequest for video chapters has 5
                ' entries and GetDiscoveryBinaryRequest has 2, the cell receives 7.
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetBinaryRequest(BinaryRequests.VideoChapter).Count + CvRequestDataAccess.GetDiscoveryBinaryRequest.Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving distinct video chapter downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765020"}
                ' Counted from GetAttachedFileRequest, a different source than the total written
                ' just above for the same request type.
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.VideoChapter).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving audio accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765030"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetRecordRequestList(DetailRequests.Audio).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving audio chapter downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765040"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetBinaryRequest(BinaryRequests.AudioChapter).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving distinct audio chapter downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765050"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.AudioChapter).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving image collection accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765060"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetRecordRequestList(DetailRequests.ImageCollection).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving image collection item downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765070"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetBinaryRequest(BinaryRequests.ImageFile).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving distinct image collection item downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765080"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.ImageFile).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving learning object accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765090"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetRecordRequestList(DetailRequests.LearningObject).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving learning object item downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765100"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetBinaryRequest(BinaryRequests.LearningObjectFile).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving distinct learning object item downloaded summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765110"}
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.LearningObjectFile).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving lesson accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765120"}
                ' Lessons come from their own list method rather than GetRecordRequestList.
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetLessonDetailRequestList().Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                progressDisp.Message = "Saving resource accessed summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765130"}
                ' Resource files get only this one total; no companion row from
                ' GetAttachedFileRequest follows.
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetBinaryRequest(BinaryRequests.ResourceFile).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)


                progressDisp.Message = "Saving library search summary..."
                slctCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = "98765140"}
                ' Both search kinds are summed, so 3 advanced plus 4 normal searches writes 7.
                dataCell = New CvExcelCellContent() With {.ColumnNumber = 2, .Content = CvRequestDataAccess.GetSearchRequest(SearchRequests.AdvanceSearch).Count + CvRequestDataAccess.GetSearchRequest(SearchRequests.Normal).Count}
                .SaveStatisticsInfo("StatisticsSummary", slctCell, dataCell)

                ' Closed explicitly on success; the Finally block still disposes on every path.
                .CloseExcelConnection()

                progressDisp.Message = "Summary saved."

                Return True
            End With

        Catch ex As ThreadAbortException
            'do nothing...

            Return False
        Catch ex As Exception
            ' Other errors are logged and reported as False, which SaveStatisticsInfo does not
            ' check. The abort handler above also returns False, yet the runtime raises
            ' ThreadAbortException again when that handler ends.
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving statistics summary info.", "{4CA2CCF7-5A9B-42fb-82C4-415CEB0D4C7F}")

            Return False
        Finally
            If dbExcel IsNot Nothing Then dbExcel.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one row per record request into rangeName. The fixed placeholder selector goes only
    ''' with the first call; later rows pass Nothing as selector. With three requests the calls are
    ''' (placeholder, r1), (Nothing, r2), (Nothing, r3). With none, one call (placeholder, empty
    ''' title, 0) still runs, so the selector is sent exactly once either way.
    ''' </summary>
    Private Sub SaveStatisticsRecordAccess(ByVal excelFilePath As String, ByVal requestType As DetailRequests, ByVal rangeName As String)
        Const conNoAccessEntry As String = "{3623A0F6-FA29-475e-A000-EEC06B1F1450}"

        ' Tracks whether the placeholder selector has been sent. The empty-list branch below also
        ' reads it to learn whether any row was written.
        Dim noDataAdded As Boolean = False

        Dim dbExcel As CvExcelDatabase = Nothing
        Dim requests As List(Of CvRequestDataAccess.RecordRequestInfo) = Nothing


        Try
            ' Fetched before the workbook is opened, so a data-access failure leaves no connection
            ' to clean up.
            requests = CvRequestDataAccess.GetRecordRequestInfoList(requestType)

            dbExcel = New CvExcelDatabase(excelFilePath)

            With dbExcel
                .HasHeaderRow = False

                .OpenExcelConnection()

                Dim selectwsCell As CvExcelStatisticsCells = Nothing
                Dim dataCell As CvExcelStatisticsCells = Nothing

                For Each request As CvRequestDataAccess.RecordRequestInfo In requests
                    If Not noDataAdded Then
                        selectwsCell = New CvExcelStatisticsCells() With {.Title = conNoAccessEntry, .AccessCount = 0}

                        noDataAdded = True
                    Else
                        selectwsCell = Nothing
                    End If


                    ' The access count is copied from the request as given; nothing here sums or
                    ' sorts the rows.
                    dataCell = New CvExcelStatisticsCells() With {.Title = request.Record.Title, .AccessCount = request.AccessCount}
                    .SaveStatisticsInfo(rangeName, selectwsCell, dataCell)
                Next

                ' Only true when the list had no entries, so the range still receives its selector
                ' and a blank row.
                If Not noDataAdded Then
                    selectwsCell = New CvExcelStatisticsCells() With {.Title = conNoAccessEntry, .AccessCount = 0}
                    dataCell = New CvExcelStatisticsCells() With {.Title = String.Empty, .AccessCount = 0}

                    .SaveStatisticsInfo(rangeName, selectwsCell, dataCell)
                End If


                .CloseExcelConnection()
            End With

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'do nothing...
        Finally
            ' Non-abort errors stop this range and return normally, so the wrapper carries on to
            ' the next section. Finally disposes the connection on every path.
            If dbExcel IsNot Nothing Then dbExcel.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Binds the video request type to its range name. A thread abort goes up; other errors are
    ''' logged so the following sections still run.
    ''' </summary>
    Private Sub SaveStatisticsVideoAccess(ByVal excelFilePath As String)
        Try
            SaveStatisticsRecordAccess(excelFilePath, DetailRequests.Video, "StatisticsVideoAccess")
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving video access statistics info.", "{F37C288F-0D76-45aa-8A08-8DFCA1221DA1}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for audio records and the StatisticsAudioAccess range.
    ''' </summary>
    Private Sub SaveStatisticsAudioAccess(ByVal excelFilePath As String)
        Try
            SaveStatisticsRecordAccess(excelFilePath, DetailRequests.Audio, "StatisticsAudioAccess")
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving audio access statistics info.", "{2EAD2B5A-EB08-4022-BA99-3E0890E729A1}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for image collections and the StatisticsImageCollectionAccess range.
    ''' </summary>
    Private Sub SaveStatisticsImageCollectionAccess(ByVal excelFilePath As String)
        Try
            SaveStatisticsRecordAccess(excelFilePath, DetailRequests.ImageCollection, "StatisticsImageCollectionAccess")
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving image collection access statistics info.", "{13335B02-003A-47f3-ACF9-A2DE1F1D2EE6}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for learning objects and the StatisticsLearningObjectAccess range.
    ''' </summary>
    Private Sub SaveStatisticsLearningObjectAccess(ByVal excelFilePath As String)
        Try
            SaveStatisticsRecordAccess(excelFilePath, DetailRequests.LearningObject, "StatisticsLearningObjectAccess")
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving learning object access statistics info.", "{DE019594-6759-4280-8643-12947E5C2086}")
        End Try
    End Sub


#End Region

#Region "SAVE ALL INFO"

    ''' <summary>
    ''' Runs the statistics writers. Any non-abort exception that escapes them becomes a logged
    ''' failure, a user-facing abort event and a False result. Run then stops before the destination
    ''' copy.
    ''' </summary>
    Private Function SaveRequestLog(ByVal excelFilePath As String) As Boolean
        Dim progressDisp As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()

        Try
            SaveStatisticsInfo(excelFilePath)

            Return True
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            Dim evtAborted As CvEventArgs

            progressDisp.Message = "Export process aborted."

            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving the request log data.", "{4F375F5B-3332-4434-977C-0573DFC4AE45}")


            ' The text tells the user to restart and retry; the exception travels with it so
            ' handlers can show or log details.
            evtAborted = New CvEventArgs() With {.Exception = ex, .Message = "ElvaRia Usage Report encountered an error while saving the report to file." & vbNewLine & vbNewLine _
                & "Please restart the program and try again later." & vbNewLine & vbNewLine _
                & "If the problem remains please contact ElvaRia Support."}
            OnProcedureAborted(evtAborted)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes five detail ranges one after another. SaveDetailRequest logs its own errors, so one
    ''' failing range does not stop the next.
    ''' </summary>
    Private Sub SaveAllDetailRequest(ByVal excelFilePath As String)
        SaveDetailRequest(excelFilePath, DetailRequests.Video, "RequestVideoDetails")
        SaveDetailRequest(excelFilePath, DetailRequests.Audio, "RequestAudioDetails")
        SaveDetailRequest(excelFilePath, DetailRequests.ImageCollection, "RequestImageCollectionDetails")
        SaveDetailRequest(excelFilePath, DetailRequests.LearningObject, "RequestLearningObjectDetails")
        SaveDetailRequest(excelFilePath, DetailRequests.Lesson, "RequestLessonDetails")
    End Sub

    ''' <summary>
    ''' Returns True whenever no exception escapes, because each SaveBinaryRequest catches
    ''' everything except a thread abort.
    ''' </summary>
    Private Function SaveAllBinaryRequest(ByVal excelFilePath As String) As Boolean
        SaveBinaryRequest(excelFilePath, BinaryRequests.VideoChapter, "RequestVideoChapterBinary")
        SaveBinaryRequest(excelFilePath, BinaryRequests.AudioChapter, "RequestAudioChapterBinary")
        SaveBinaryRequest(excelFilePath, BinaryRequests.ImageFile, "RequestImageBinary")
        SaveBinaryRequest(excelFilePath, BinaryRequests.LearningObjectFile, "RequestLearningObjectBinary")


        Return True
    End Function


    ''' <summary>
    ''' Both search kinds target the same RequestSearch range, Normal first. This catch sees only
    ''' what SaveSearchRequest lets through.
    ''' </summary>
    Private Function SaveAllSearchRequest(ByVal excelFilePath As String) As Boolean
        Try
            SaveSearchRequest(excelFilePath, SearchRequests.Normal, "RequestSearch")
            SaveSearchRequest(excelFilePath, SearchRequests.AdvanceSearch, "RequestSearch")

            Return True
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving all of search request data.", "{48BA7586-2115-4eef-8F2E-0C669AF51F41}")

            Return False
        End Try
    End Function

    Private Sub SaveDetailRequest(ByVal excelFilePath As String, ByVal requestType As DetailRequests, ByVal rangeName As String)
        Dim requests As List(Of CvDetailRequest) = Nothing


        Try
            ' The Using block disposes the connection before the catch below runs, whether or not
            ' the save succeeded.
            Using dbExcel As CvExcelDatabase = New CvExcelDatabase(excelFilePath)
                dbExcel.OpenExcelConnection()

                dbExcel.SaveDetailsRequestInfo(rangeName, requests)
            End Using
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' The message includes the type and range name, so a logged failure points to one
            ' range.
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while saving detail request data. Type: {0}; Range: {1}", requestType, rangeName), _
                                                     "{80C2E8BE-72BC-4e0e-89AB-68DC482E9D54}")
        End Try
    End Sub

    Private Sub SaveBinaryRequest(ByVal excelFilePath As String, ByVal requestType As BinaryRequests, ByVal rangeName As String)
        Dim requests As List(Of CvBinaryRequest) = Nothing


        Try
            ' Fetched before the workbook opens, so a data-access failure leaves no connection
            ' behind.
            requests = CvRequestDataAccess.GetBinaryRequest(requestType)

            Using dbExcel As CvExcelDatabase = New CvExcelDatabase(excelFilePath)
                dbExcel.OpenExcelConnection()

                ' The whole list for this type goes to CvExcelDatabase in one call; rows are
                ' written there.
                dbExcel.SaveBinaryRequestInfo(rangeName, requests)
            End Using
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while saving binary request data. Type: {0}; Range: {1}", requestType, rangeName), _
                                                     "{9BE07DB9-1B5B-4345-8D55-6590144FE9E7}")
        End Try
    End Sub

    Private Sub SaveSearchRequest(ByVal excelFilePath As String, ByVal requestType As SearchRequests, ByVal rangeName As String)
        Dim requests As List(Of CvSearchRequest) = Nothing


        Try
            ' Each kind is fetched separately even when two calls share a range name.
            requests = CvRequestDataAccess.GetSearchRequest(requestType)

            Using dbExcel As CvExcelDatabase = New CvExcelDatabase(excelFilePath)
                dbExcel.OpenExcelConnection()

                ' Written within this call's own connection, which closes before the next kind is
                ' written.
                dbExcel.SaveSearchRequestInfo(rangeName, requests)
            End Using
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while saving search request data. Type: {0}; Range: {1}", requestType, rangeName), _
                                                     "{514950F4-C883-43c1-9F30-8C7BEDCBF476}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the finished temp report to the destination. lpExcelPath itself is left in place for
    ''' ctrlTmpFile to handle.
    ''' </summary>
    Private Function SaveToDesFile(ByVal lpExcelPath As String) As Boolean
        Dim progressDisp As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()

        Try
            If File.Exists(destExcelFilePath) Then
                ' Clearing attributes first lets Delete remove an earlier read-only report, which
                ' Delete otherwise refuses.
                File.SetAttributes(destExcelFilePath, FileAttributes.Normal)

                File.Delete(destExcelFilePath)
            End If

            ' File.Copy without the overwrite flag throws if the destination exists, so the delete
            ' must come first. An empty destination path throws here and the run ends through the
            ' catch.
            File.Copy(lpExcelPath, destExcelFilePath)

            Return True
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            Dim evtAborted As CvEventArgs

            progressDisp.Message = "Export process aborted."

            LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while saving the request log data.", "{4F375F5B-3332-4434-977C-0573DFC4AE45}")

            evtAborted = New CvEventArgs() With {.Exception = ex, .Message = "ElvaRia Usage Report encountered an error while saving the report to file." & vbNewLine & vbNewLine _
                    & "Please restart the program and try again later." & vbNewLine & vbNewLine _
                    & "If problem reminds please contact ElvaRia staff."}
            ' Raised here so Run can stop on the False result without reporting the failure again.
            OnProcedureAborted(evtAborted)

            Return False
        End Try

    End Function

#End Region


#End Region
End Class
