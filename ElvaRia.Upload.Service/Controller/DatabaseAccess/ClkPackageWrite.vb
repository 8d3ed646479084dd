' Reports failures found while converting a package's chapters and audio chapters. Each report can
' write to the service log, set the parent record's CompressError home status in the library
' database, broadcast and persist a ProcessError, and send a record-state message, in that order.
' A failure at any step is caught in the public method, logged, and skips the steps after it.
' RecordConversionError has no handler of its own and relies on its callers' catch blocks. The
' in-memory Record.CompressError flag stops the chapter paths from writing the same home status
' twice.
Imports FenviNor
Imports ElvaRia.Upload.Service.Log.ServiceLog
Imports ElvaRia.Upload.Service.Constants
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.IPC

Namespace Controller.DatabaseAccess

    Friend Module ClkPackageWrite

        ''' <summary>
        ''' Logs the missing-chapter failure with the package's ID and title, and marks the record
        ''' CompressError through the Integer overload at the end of this module. It then sends the
        ''' record state.
        ''' </summary>
        Public Sub RecordNoChapterFoundError(ByVal clkPkg As ClkPackage)
            Try
                Dim errorMessage As String = String.Format("No chapter found. Conversion failed. Cannot find any chapter in this record. ({0}) {1}", clkPkg.ID, clkPkg.Title)
                Service.Log.ServiceLog.RecordMessage((Nothing), errorMessage, "{18EEF45D-3091-4B27-9A9C-3C39BD81E4D8}")
                RecordNoChapterFoundError(clkPkg.ID)
                ' inProgress is the negation of Uploaded. A package with Uploaded = False is
                ' reported as still in progress, and one with Uploaded = True is not.
                Dim inProgress As Boolean = False
                If Not clkPkg.Uploaded Then inProgress = True
                RecordStateBroadcaster.SendRecordState(clkPkg.ID, "No chapter found. Conversion failed. Cannot find any chapter in this record.", inProgress)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{571F7CE6-4689-48DF-8BB1-393E713CEDAD}")
            End Try
        End Sub

        ''' <summary>
        ''' Writes no log entry of its own. It sets CompressError through the recordId overload and
        ''' tells listeners which audio types are supported.
        ''' </summary>
        Public Sub RecordAudioChapterFileTypeNotSupportedError(ByVal clkPkg As ClkPackage)
            Try
                RecordNoChapterFoundError(clkPkg.ID)
                Dim inProgress As Boolean = False
                If Not clkPkg.Uploaded Then inProgress = True
                ' The supported types are joined with ", " so the list reads naturally inside the
                ' message.
                Dim errorMessage As String = String.Format("Conversion failed. Audio chapters contain unsupported audio type. And the currently supported audio types are {0}.", String.Join(", ", VideoUtility.GetSupportedAudioTypes()))
                RecordStateBroadcaster.SendRecordState(clkPkg.ID, errorMessage, inProgress)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{42E78B6B-C3E7-4E7E-90E0-C7D1CFBC54EA}")
            End Try
        End Sub

        ''' <summary>
        ''' RecordConversionError runs before the ProcessError is built. If that database update
        ''' throws, the catch below logs it and nothing is broadcast or persisted.
        ''' </summary>
        Public Sub RecordFileNotFoundError(ByVal chapter As ClkPackage.Chapter)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot find chapter file. Conversion failed. {0}", GetInfo(chapter)), "{C3A8F5B7-202F-4708-8388-AAFE6D866012}")
                RecordConversionError(chapter)
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "File missing. Could not find this file. Conversion failed."
                serviceError.Object = ProcessError.ErrorObject.Chapter
                ' The exception is only created, never thrown, so its ToString holds just its type
                ' and message. Environment.StackTrace adds the current call stack to show where
                ' the missing file was found.
                serviceError.StackTrace = New System.IO.FileNotFoundException(String.Format("Couldn't find file at {0}", chapter.Path)).ToString() & System.Environment.NewLine & System.Environment.StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
                ' The record state is sent to the chapter's RecordID with inProgress fixed at
                ' True, whatever the package's Uploaded value.
                RecordStateBroadcaster.SendRecordState(chapter.RecordID, String.Format("Missing chapter file. Error: Cannot find chapter file at {0}", chapter.Path), True)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{571F7CE6-4689-48DF-8BB1-393E713CEDAD}")
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the Chapter overload, but the ProcessError is tagged with
        ''' ErrorObject.Audio.
        ''' </summary>
        Public Sub RecordFileNotFoundError(ByVal chapter As ClkPackage.Audio)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot find audio chapter file. Conversion failed. {0}", GetInfo(chapter)), "{97301E61-52F5-44B1-84B6-FFEFC134839C}")
                RecordConversionError(chapter)
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "File missing. Could not find this file. Conversion failed."
                serviceError.Object = ProcessError.ErrorObject.Audio
                serviceError.StackTrace = New System.IO.FileNotFoundException(String.Format("Couldn't find file at {0}", chapter.Path)).ToString() & System.Environment.NewLine & System.Environment.StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
                RecordStateBroadcaster.SendRecordState(chapter.RecordID, String.Format("Missing chapter file. Error: Cannot find chapter file at {0}", chapter.Path), True)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{D4D719CF-EA39-428B-B054-604741D3234E}")
            End Try
        End Sub

        ''' <summary>
        ''' Like RecordFileNotFoundError, it sets CompressError and reports a ProcessError, but it
        ''' sends no record-state message.
        ''' </summary>
        Public Sub RecordFileLengthZeroError(ByVal chapter As ClkPackage.Chapter)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("File size zero. Conversion failed. {0}", GetInfo(chapter)), "{DC841640-C4A2-4903-970F-F4C094BE385D}")
                RecordConversionError(chapter)
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "File size zero. Could not convert this file. Conversion failed."
                serviceError.Object = ProcessError.ErrorObject.Chapter
                serviceError.StackTrace = New System.IO.IOException(String.Format("File size zero. Could not convert this file {0}", chapter.Path)).StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{4E493D5D-6908-496F-BD66-EC553A2EBD06}")
            End Try
        End Sub

        ''' <summary>
        ''' Audio-chapter counterpart of the overload above, tagged with ErrorObject.Audio.
        ''' </summary>
        Public Sub RecordFileLengthZeroError(ByVal chapter As ClkPackage.Audio)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("File size zero. Conversion failed. {0}", GetInfo(chapter)), "{88DABCF9-7A14-4E3C-A08F-25C7E82502B9}")
                RecordConversionError(chapter)
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "File size zero. Could not convert this file. Conversion failed."
                serviceError.Object = ProcessError.ErrorObject.Audio
                serviceError.StackTrace = New System.IO.IOException(String.Format("File size zero. Could not convert this file {0}", chapter.Path)).StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{4E493D5D-6908-496F-BD66-EC553A2EBD06}")
            End Try
        End Sub

        ''' <summary>
        ''' Sets the parent record's home status to CompressError. Without a loaded Record it only
        ''' logs and returns, so no database write happens.
        ''' </summary>
        Public Sub RecordConversionError(ByVal chapter As ClkPackage.Chapter)
            If chapter.Record Is Nothing Then
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot find the chapter's parent record to update the HomeStatus. Chapter: {0}", GetInfo(chapter)), "{53E08322-E7EB-440f-997C-9873350AD3BA}")
                Return
            End If
            ' The flag is set only after the database call succeeds. A failed update therefore
            ' leaves it False, and a later call tries again.
            If Not chapter.Record.CompressError Then
                Using dataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                    ' The status is written using chapter.RecordID, not Record.ID.
                    dataSource.UpdateRecordHomeStatus(chapter.RecordID, ClkPackage.Record.HomeStatusCode.CompressError, True)
                End Using
                chapter.Record.CompressError = True
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the Chapter overload: one database write per record while
        ''' Record.CompressError stays False.
        ''' </summary>
        Public Sub RecordConversionError(ByVal chapter As ClkPackage.Audio)
            If chapter.Record Is Nothing Then
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot find the audio chapter's parent record to update the HomeStatus. Chapter: {0}", GetInfo(chapter)), "{0FAF7BE8-3318-44BA-B2D8-0FBE29AB8C0E}")
                Return
            End If
            If Not chapter.Record.CompressError Then
                Using dataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                    dataSource.UpdateRecordHomeStatus(chapter.RecordID, ClkPackage.Record.HomeStatusCode.CompressError, True)
                End Using
                chapter.Record.CompressError = True
            End If
        End Sub

        ''' <summary>
        ''' Reports the failure only. The record's home status is left unchanged, and no
        ''' record-state message is sent.
        ''' </summary>
        Public Sub RecordDatabaseEntryNotUpdatedError(ByVal chapter As ClkPackage.Chapter)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot update chapter file info in database. {0}", GetInfo(chapter)), "{BF58D5AF-BF62-4355-9C3D-DCD8CA8B5055}")
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "Database error. Could not update chapter's database info."
                serviceError.Object = ProcessError.ErrorObject.Chapter
                serviceError.StackTrace = New System.IO.FileNotFoundException(String.Format("Could not update chapter's database info {0}", chapter.Path)).StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{72A1DBA7-FC0E-4FFA-B716-43AC426E8820}")
            End Try
        End Sub

        ''' <summary>
        ''' Audio-chapter counterpart, tagged with ErrorObject.Audio and worded for audio chapters.
        ''' </summary>
        Public Sub RecordDatabaseEntryNotUpdatedError(ByVal chapter As ClkPackage.Audio)
            Try
                Service.Log.ServiceLog.RecordMessage((Nothing), String.Format("Cannot update audio chapter file info in database. {0}", GetInfo(chapter)), "{99908B27-AC5C-4744-A8CC-CCFA6F8E75E9}")
                Dim serviceError As New ProcessError()
                serviceError.ID = chapter.ID
                serviceError.Message = "Database error. Could not update audio chapter's database info."
                serviceError.Object = ProcessError.ErrorObject.Audio
                serviceError.StackTrace = New System.IO.FileNotFoundException(String.Format("Could not update audio chapter's database info {0}", chapter.Path)).StackTrace
                serviceError.UpdateTime = Date.Now
                ErrorStateBroadcaster.SendErrorMessage(serviceError)
                ProcessErrorStateWriter.Write(serviceError)
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                RecordMessage(ex, Nothing, "{F2DE2F31-4947-49F1-8100-1CDE93F39A3B}")
            End Try
        End Sub

        ''' <summary>
        ''' Called with a record ID from the package-level reports. It writes CompressError every
        ''' time, because it has no in-memory flag to check, and it has no catch, so its failures
        ''' reach the caller's handler.
        ''' </summary>
        Private Sub RecordNoChapterFoundError(ByVal recordId As Integer)
            Using dataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                dataSource.UpdateRecordHomeStatus(recordId, ClkPackage.Record.HomeStatusCode.CompressError, True)
            End Using
        End Sub

    End Module

End Namespace
