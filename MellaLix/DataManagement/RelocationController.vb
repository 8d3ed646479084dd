' Moves the library's binary data to a new directory and points the installation at it. Run drives
' a fixed sequence: it checks registry permission, verifies the existing data with a nested
' VerificationController, and checks free space and the missing-file ratio. It then copies each
' record's files and rewrites the DataPath registry value, the network share and the runtime path.
' Finally it optionally re-verifies and deletes the old copies. The verification result is shared
' state: its record list and file totals feed the checks, the copy loop and the deletion loop.
' Failures either throw into Run's Catch or raise ProcedureAborted and set the aborted flag that
' Run polls between steps.
Imports MellaLix.Provisioning
Imports Microsoft.VisualBasic.CompilerServices
Imports FenviNor.CvNetEx
Imports FenviNor
Imports System.IO
Imports Microsoft.Win32
Imports System.Net
Imports System.Security.Permissions

Namespace DataManagement
Class RelocationController
  Inherits ProcedureControllerBase

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Questions to the user go out through this event. A handler sets Cancelled to decline, and with
  ''' no handler every question is answered as "continue".
  ''' </summary>
  Public Event ProcedureAborting As EventHandler(Of ProcedureAbortingEventArgs)

  ''' <summary>
  ''' Share name used when the registry holds no remoteDataPath value. The trailing dollar sign
  ''' makes it a hidden Windows share.
  ''' </summary>
  Private Const BINARY_SHARE_NAME As String = "ElvaRiaData$"

  ''' <summary>
  ''' Set by the steps that report their own failure through OnProcedureAborted instead of throwing.
  ''' Run checks it after those steps so it stops without raising a second abort.
  ''' </summary>
  Private aborted As Boolean = False
  ''' <summary>
  ''' Read by the verification abort handler. It is True before relocation, so a failed check ends
  ''' the procedure, and False for the optional check afterwards, so a failure there is ignored.
  ''' </summary>
  Private abortIfVerificationFails As Boolean

  ''' <summary>
  ''' The current (old) data directory, read from CvNetEx at the start of each Run. It is the source
  ''' for copying and the only place deletion touches.
  ''' </summary>
  Private binaryDataDirPath As String = Nothing
  Private databaseFilePath As String = Nothing
  ''' <summary>
  ''' Its Result is shared by every step: the record list and totals it holds drive the space check,
  ''' the missing-file check, copying and deletion.
  ''' </summary>
  Private WithEvents hdlCtrlVerification As VerificationController

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New(ByVal container As System.ComponentModel.IContainer)
    ' Chains to the parameterless constructor so the verification controller exists before this
    ' instance joins the container.
    MyClass.New()

    If (container IsNot Nothing) Then
      container.Add(Me)
    End If
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New()
    MyBase.New()

    ' Must run before the verification controller is built, because that controller is given
    ' Me.components, which InitializeComponent creates.
    Me.InitializeComponent()

    Result = New RelocationResult
    hdlCtrlVerification = New VerificationController(Me.components)
    ' The field is WithEvents but has no Handles clauses, so these AddHandler calls are what
    ' connect the nested controller's events.
    AddHandler hdlCtrlVerification.ProcedureStarted, AddressOf hdlCtrlVerification_ProcedureStarted
    AddHandler hdlCtrlVerification.ProcedureAborted, AddressOf hdlCtrlVerification_ProcedureAborted
    AddHandler hdlCtrlVerification.ProcedureFinished, AddressOf hdlCtrlVerification_ProcedureFinished
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The base Dispose sits in Finally so it still runs if disposing a child throws.
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      If hdlCtrlVerification IsNot Nothing Then
        hdlCtrlVerification.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
  End Sub

  ''' <summary>
  ''' Raised synchronously, and callers read e.Cancelled right after this returns, so a handler must
  ''' decide before returning. With no subscriber Cancelled stays False and the procedure continues.
  ''' </summary>
  Protected Overridable Sub OnProcedureAborting(ByVal e As ProcedureAbortingEventArgs)
    RaiseEvent ProcedureAborting(Me, e)
  End Sub

  ''' <summary>
  ''' Any abort, whether from a thrown exception or a failed step, also stops a verification that is
  ''' still running.
  ''' </summary>
  Protected Overrides Sub OnProcedureAborted(e As System.EventArgs)
    If hdlCtrlVerification.Running Then
      hdlCtrlVerification.Abort()
    End If
    MyBase.OnProcedureAborted(e)
  End Sub

  Public Property NewDataDirPath As String
  Public Property Result As New RelocationResult
  ''' <summary>
  ''' Returns Nothing unless the last verification marked the data as verified.
  ''' </summary>
  Public ReadOnly Property VerificationResult As VerificationResult
    Get
      If hdlCtrlVerification.Result.DataVerified Then
        Return hdlCtrlVerification.Result
      End If
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' The order of steps matters. Permissions are checked before any file is touched, and
  ''' verification comes first because its result feeds every later step. The registry is updated
  ''' only after all files are copied. Exceptions from any step land in the Catch and become a
  ''' ProcedureAborted event, including the space check's IOException and the
  ''' OperationCanceledException from a declined missing-file prompt.
  ''' </summary>
  Protected Overrides Sub Run()
    Dim prgDisp As IProgressDisplayer = Nothing

    Try
      OnProcedureStarted(EventArgs.Empty)

      ' Resets both results so totals and counters from an earlier run do not carry into this one.
      Result.Reset()
      hdlCtrlVerification.Result.Reset()
      aborted = False

      ' Initialize paths to binary data and database file
      Using hdlCvNetEx As New CvNetEx
        binaryDataDirPath = hdlCvNetEx.GetLibraryServerDataPath
        databaseFilePath = hdlCvNetEx.GetLibraryServerDatabasePath
      End Using

      ' Make sure the NewDataDirPath value ends with the correct directory separator
      NewDataDirPath = String.Concat(Me.NewDataDirPath.TrimEnd(Path.DirectorySeparatorChar), Path.DirectorySeparatorChar)

      ' Get display controller
      prgDisp = GetDisplayer(Of IProgressDisplayer)()
      prgDisp.Progress = 0
      prgDisp.Message = String.Empty

      ' Verify registry access
      VerifyRegistryAccess()
      ' Only the steps that set aborted are followed by a check; the space and file-count checks
      ' throw instead.
      If aborted Then
        Return
      End If

      ' Try to run data verification
      TryToVerifyData()
      If aborted Then
        Return
      End If

      ' Throw error when data to be copies are larger than destination drive space
      VerifyTotalFileSize()

      ' Throw warning when significant number of data file can not be found
      VerifyTotalFileNumber()

      ' Relocate data
      RelocateData()

      ' Update registries
      UpdateRegistryEntries()
      If aborted Then
        Return
      End If

      ' Update binary data network share
      UpdateShareSettings()

      ' Update ElvaRia runtime configuration
      UpdateRuntimeSettings()

      ' Try to verify data after relocation
      TryToVerifyDataAfterRelocation()
      If aborted Then
        Return
      End If

      ' Try to clear old binary data
      TryToDeleteOldBinaryData()
      If aborted Then
        Return
      End If

      ' Update display
      prgDisp.Message = "Data relocation complete."

      ' Set only on the path where no step aborted or threw.
      Result.DataRelocated = True
      OnProcedureFinished(EventArgs.Empty)

    Catch ex As Exception
      ' Listeners get the original error through CvEventArgs.Exception.
      OnProcedureAborted(New CvEventArgs() With {.Exception = ex})
    End Try
  End Sub

  ''' <summary>
  ''' Blocks until the nested verification finishes. If it aborts, its handler raises this
  ''' controller's abort and sets aborted, which Run checks next.
  ''' </summary>
  Private Sub TryToVerifyData()
    ' Setup flag to tell data verification result event handler that it should abort
    ' the procedure if verification is aborted
    abortIfVerificationFails = True

    ' Start verification
    hdlCtrlVerification.Start(Services)
    hdlCtrlVerification.WaitForFinished()
  End Sub

  ''' <summary>
  ''' Asks the user whether to re-verify. The same event carries real abort prompts, but here
  ''' Cancelled True means "skip validation", not "abort relocation".
  ''' </summary>
  Private Sub TryToVerifyDataAfterRelocation()
    Dim msg As String = String.Format("The relocation of ElvaRia data is now complete.{0}{0}Would you like to run a data validation test to ensure that the ElvaRia data relocation process was successful?", Chr(13) & Chr(10))
    Dim e As New ProcedureAbortingEventArgs() With {
      .Message = msg,
      .Cancelled = False
    }

    OnProcedureAborting(e)

    If Not e.Cancelled Then
      ' Setup flag to tell data verification result event handler that it should not abort
      ' the procedure even if verification is aborted
      abortIfVerificationFails = False

      ' Start verification
      hdlCtrlVerification.Start(Services)
      hdlCtrlVerification.WaitForFinished()
    End If
  End Sub

  ''' <summary>
  ''' A negative space value skips the check. Example: 3,221,225,472 bytes of data against
  ''' 2,147,483,648 free reports 3072MB against 2048MB and throws, which Run turns into an abort.
  ''' </summary>
  Private Sub VerifyTotalFileSize()
    Dim intNewDataDriveSpace As Long = DataManagementController.GetDiskSpace(Me.NewDataDirPath)

    If intNewDataDriveSpace >= 0 AndAlso hdlCtrlVerification.Result.TotalFileSize > intNewDataDriveSpace Then
      Throw New IOException(String.Format("There is insufficient disk space available on the drive of the selected location.{0}{0}Source Drive: {1}MB{0}Destination Drive: {2}MB", Chr(13) & Chr(10), Math.Round(hdlCtrlVerification.Result.TotalFileSize / (1024 * 1024), 2), Math.Round(intNewDataDriveSpace / (1024 * 1024), 2)))
    End If
  End Sub

  Private Sub VerifyTotalFileNumber()
    With hdlCtrlVerification.Result
      ' Prompts when under 97% of referenced files exist: 960 of 1000 gives 96 and asks, while 970
      ' gives 97 and continues. The 100.0 forces floating division, so a total of zero gives NaN
      ' or infinity, neither of which is below 97, and no prompt appears.
      If .TotalNumberOfExistingFiles * 100.0 / .TotalNumberOfFiles < 97 Then
        Dim e As New ProcedureAbortingEventArgs
        e.Message = String.Format("ElvaRia data path verification results:{0}{0}Total File References in Database: {1}{0}Total Files accounted for in Data Path: {2}{0}{0}ElvaRia is missing a large number of files. Do you want to continue with the relocation?", Chr(13) & Chr(10), .TotalNumberOfFiles, .TotalNumberOfExistingFiles)
        OnProcedureAborting(e)
        If e.Cancelled Then
          ' Declining becomes an exception so the Catch in Run aborts the procedure before any
          ' file is copied.
          Throw New OperationCanceledException
        End If
      End If
    End With
  End Sub

  Private Sub hdlCtrlVerification_ProcedureStarted(ByVal sender As Object, ByVal e As System.EventArgs)

  End Sub

  Private Sub hdlCtrlVerification_ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Only the pre-relocation verification turns a failure into an abort; the post-relocation one
    ' leaves the procedure running.
    If abortIfVerificationFails Then
      Dim strMessage As String = "Error occurred while verifying ElvaRia data."

      Dim argsNew As New CvEventArgs
      ' Appends the verification's own message after a line break and keeps its exception, when
      ' the event carries them.
      If TypeOf e Is CvEventArgs Then
        Dim cve As CvEventArgs = CType(e, CvEventArgs)
        If Not String.IsNullOrEmpty(cve.Message) Then
          strMessage = String.Format("{0}{1}{2}", strMessage, Chr(13) & Chr(10), cve.Message)
        End If
        argsNew.Exception = cve.Exception
      End If

      argsNew.Message = strMessage
      OnProcedureAborted(argsNew)

      ' Set after raising so Run returns at its next check instead of continuing to the size
      ' check.
      aborted = True
    End If
  End Sub

  Private Sub hdlCtrlVerification_ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs)

  End Sub

#Region "Core"
  ''' <summary>
  ''' Copies records type by type in a fixed order: video, audio, image collections, learning
  ''' objects. Progress is shared across all four calls through Result.TotalNumberOfFilesProcessed,
  ''' so the bar climbs once from 0 to 100 rather than once per type.
  ''' </summary>
  Private Sub RelocateData()
    Dim prgDisp As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()

    ' Initialize counter
    Dim result As VerificationResult = hdlCtrlVerification.Result
    ' The denominator comes from the verification count: after 50 files of 200, progress shows 25.
    Me.Result.TotalNumberOfFiles = result.TotalNumberOfFiles
    Me.Result.TotalNumberOfFilesProcessed = 0

    prgDisp.Progress = 0
    prgDisp.Message = "Relocating ElvaRia data..."

    prgDisp.Message = "Relocating video data..."
    RelocateRecords(ClkPackage.ObjectType.Video)

    prgDisp.Message = "Relocating audio data..."
    RelocateRecords(ClkPackage.ObjectType.Audio)

    prgDisp.Message = "Relocating image collection data..."
    RelocateRecords(ClkPackage.ObjectType.ImageCollection)

    prgDisp.Message = "Relocating learning object data..."
    RelocateRecords(ClkPackage.ObjectType.LearningObject)

    prgDisp.Progress = 100
    prgDisp.Message = "Relocation successful."
  End Sub

  ''' <summary>
  ''' On failure it reports the abort itself and sets aborted rather than throwing, so the Catch in
  ''' Run is not reached.
  ''' </summary>
  Private Sub VerifyRegistryAccess()
    Try
      ' Check for registry access permission
      Dim policy As RegistryPermission = _
          New RegistryPermission(RegistryPermissionAccess.AllAccess, "SOFTWARE\ElvaRia\ElvaRia Library")
      policy.Demand()
    Catch ex As Exception
      ' Update display
      GetDisplayer(Of IProgressDisplayer).Message = "Data relocation incomplete"

      Dim strMsg As String = Nothing
      strMsg = String.Format("ElvaRia Publisher didn't have sufficient permission to access registry under the registry key:{0}{0}My Computer\HKEY_LOCAL_MACHINE\{1}{0}{0}Data relocation cancelled. Your ElvaRia data has not been relocated.", Chr(13) & Chr(10), "SOFTWARE\ElvaRia\ElvaRia Library")

      Dim abortargs As New CvEventArgs
      abortargs.Message = strMsg
      abortargs.Exception = ex
      OnProcedureAborted(abortargs)

      aborted = True
    End Try
  End Sub

  ''' <summary>
  ''' Record types absent from the verification record list are skipped. Each record contributes a
  ''' cover image, its chapters (video chapters add a subtitle and a cached file) and its resources.
  ''' Each file is copied from binaryDataDirPath to NewDataDirPath by passing the same entry through
  ''' the same DataManagementController helper with each root.
  ''' </summary>
  Private Sub RelocateRecords(ByVal recordType As ClkPackage.ObjectType)
    Dim result As VerificationResult = hdlCtrlVerification.Result
    Dim resultList As Dictionary(Of Integer, CvdvRecord) = Nothing

    Dim prgDisp As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()

    ' Loop through each of the record
    If result.RecordList.ContainsKey(recordType) Then
      resultList = result.RecordList.Item(recordType)

      For Each recordPair As KeyValuePair(Of Integer, CvdvRecord) In resultList
        Dim record As CvdvRecord = recordPair.Value
        prgDisp.Message = String.Format("Relocating {0}...", recordPair.Value.Title)

        ' Relocate cover image
        If record.CoverImage IsNot Nothing Then
          prgDisp.Message = String.Format("Relocating {0} (cover image)...", recordPair.Value.Title)
          Dim sourceFileInfo As FileInfo = DataManagementController.GetCoverImageFileInfo(Me.binaryDataDirPath, record.CoverImage)
          Dim destinationFileInfo As FileInfo = DataManagementController.GetCoverImageFileInfo(Me.NewDataDirPath, record.CoverImage)
          ' The counter below advances whether or not CopyFile copied anything, so missing or
          ' unchanged files still move the progress bar.
          CopyFile(sourceFileInfo, destinationFileInfo)

          ' Update counter
          Me.Result.TotalNumberOfFilesProcessed += 1
          prgDisp.Progress = CInt((Me.Result.TotalNumberOfFilesProcessed * 100) / Me.Result.TotalNumberOfFiles)
        End If

        ' Relocate chapters
        If record.Chapters IsNot Nothing Then
          Dim intChapterNumber As Integer = 1
          Dim intChapterTotalCount As Integer = record.Chapters.Count
          ' intChapterNumber only feeds the "chapter n/m" message; the second of five chapters
          ' shows 2/5.
          For Each chapterPair As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Chapters
            Dim sourceFileInfo As FileInfo = DataManagementController.GetChapterFileInfo(Me.binaryDataDirPath, recordType, chapterPair.Value)
            Dim destinationFileInfo As FileInfo = DataManagementController.GetChapterFileInfo(Me.NewDataDirPath, recordType, chapterPair.Value)

            ' Update display
            prgDisp.Message = String.Format("Relocating {0} (chapter {1}/{2})...", recordPair.Value.Title, intChapterNumber, intChapterTotalCount)

            ' Copy data from old location to new location
            CopyFile(sourceFileInfo, destinationFileInfo)

            ' Update counter
            Me.Result.TotalNumberOfFilesProcessed += 1
            prgDisp.Progress = CInt((Me.Result.TotalNumberOfFilesProcessed * 100) / Me.Result.TotalNumberOfFiles)

            ' Check if the chapter is a video and has text
            If TypeOf chapterPair.Value Is CvdvVideoChapter Then
              Dim chapter As CvdvVideoChapter = CType(chapterPair.Value, CvdvVideoChapter)
              If chapter.Subtitle IsNot Nothing Then
                sourceFileInfo = DataManagementController.GetSubtitleFileInfo(Me.binaryDataDirPath, chapter.Subtitle)
                destinationFileInfo = DataManagementController.GetSubtitleFileInfo(Me.NewDataDirPath, chapter.Subtitle)

                ' Copy data from old location to new location
                CopyFile(sourceFileInfo, destinationFileInfo)

                ' Update counter
                Me.Result.TotalNumberOfFilesProcessed += 1
                prgDisp.Progress = CInt((Me.Result.TotalNumberOfFilesProcessed * 100) / Me.Result.TotalNumberOfFiles)
              End If

              ' Check if chapter has cache
              If chapter.CachedFile IsNot Nothing Then
                ' The Exists test is on the cached file object itself. When it is False nothing is
                ' copied, yet the counter still advances because it sits outside this If.
                If chapter.CachedFile.Exists Then
                  ' Update display
                  prgDisp.Message = String.Format("Relocating {0} (chapter cache {1}/{2})...", recordPair.Value.Title, intChapterNumber, intChapterTotalCount)

                  sourceFileInfo = DataManagementController.GetCachedFileInfo(Me.binaryDataDirPath, chapter.CachedFile)
                  destinationFileInfo = DataManagementController.GetCachedFileInfo(Me.NewDataDirPath, chapter.CachedFile)

                  ' Copy data from old location to new location
                  CopyFile(sourceFileInfo, destinationFileInfo)
                End If

                ' Update counter
                Me.Result.TotalNumberOfFilesProcessed += 1
                prgDisp.Progress = CInt((Me.Result.TotalNumberOfFilesProcessed * 100) / Me.Result.TotalNumberOfFiles)
              End If
            End If
            intChapterNumber = intChapterNumber + 1
          Next
        End If

        ' Relocate resources
        If record.Resources IsNot Nothing Then
          Dim intResourceNumber As Integer = 1
          Dim intResourceTotalCount As Integer = record.Resources.Count
          For Each resourcePair As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Resources
            Dim sourceFileInfo As FileInfo = DataManagementController.GetResourceFileInfo(Me.binaryDataDirPath, resourcePair.Value)
            Dim destinationFileInfo As FileInfo = DataManagementController.GetResourceFileInfo(Me.NewDataDirPath, resourcePair.Value)

            ' Update display
            prgDisp.Message = String.Format("Relocating {0} (resource {1}/{2})...", recordPair.Value.Title, intResourceNumber, intResourceTotalCount)

            ' Copy data from old location to new location
            CopyFile(sourceFileInfo, destinationFileInfo)

            ' Update counter
            Me.Result.TotalNumberOfFilesProcessed += 1
            prgDisp.Progress = CInt((Me.Result.TotalNumberOfFilesProcessed * 100) / Me.Result.TotalNumberOfFiles)

            intResourceNumber = intResourceNumber + 1
          Next
        End If

        ' Update display
        prgDisp.Message = String.Format("Relocated {0}...", recordPair.Value.Title)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Copies only when the source exists and the destination is missing or differs in length or UTC
  ''' write time, so files that already match are skipped when relocation runs again. Returns True
  ''' only when a copy was made; a missing source is skipped without error.
  ''' </summary>
  Private Function CopyFile(ByVal sourceFileInfo As FileInfo, ByVal destinationFileInfo As FileInfo) As Boolean
    Dim shouldCopy As Boolean = False

    ' Check if data exists in old location and requires relocation
    If sourceFileInfo.Exists Then
      ' Compare source and destination to see if the destination data differs
      If destinationFileInfo.Exists Then
        ' Check if file size is different OR
        ' Check if the last modified date differs
        If sourceFileInfo.Length <> destinationFileInfo.Length OrElse _
            sourceFileInfo.LastWriteTimeUtc <> destinationFileInfo.LastWriteTimeUtc Then
          shouldCopy = True
        End If
      Else
        shouldCopy = True
      End If

      If shouldCopy Then
        ' Ensure that destination directories exist
        If Not destinationFileInfo.Directory.Exists Then
          ' Create also builds any missing parent directories.
          destinationFileInfo.Directory.Create()
        End If

        ' Copy data from old location to new location
        sourceFileInfo.CopyTo(destinationFileInfo.FullName, True)
        Return True
      End If
    End If

    Return False
  End Function

#End Region

#Region "Registry synchronization"
  ''' <summary>
  ''' Runs after all files are copied, so DataPath is not changed before the new directory is
  ''' filled. CreateSubKey opens the key or creates it if absent. On failure this method raises the
  ''' abort itself and sets aborted.
  ''' </summary>
  Private Sub UpdateRegistryEntries()
    Try
      Using hdlReg As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        hdlReg.SetValue("DataPath", Me.NewDataDirPath)
      End Using
    Catch ex As Exception
      ' Update display
      GetDisplayer(Of IProgressDisplayer).Message = "Data relocation incomplete"

      Dim strMsg As String = Nothing
      strMsg = String.Format("ElvaRia Publisher was unable to alter the DataPath registry value under the registry key:{0}{0}My Computer\HKEY_LOCAL_MACHINE\{1}{0}{0}Data relocation cancelled. Your ElvaRia data has not been relocated.", Chr(13) & Chr(10), "SOFTWARE\ElvaRia\ElvaRia Library")

      Dim abortargs As New CvEventArgs
      abortargs.Message = strMsg
      abortargs.Exception = ex
      OnProcedureAborted(abortargs)

      aborted = True
    End Try
  End Sub

#End Region

#Region "Share Settings"

  ''' <summary>
  ''' Reuses the share name from the registered remoteDataPath so UpdateShareSettings replaces that
  ''' share; an absent value gives BINARY_SHARE_NAME. Example: \\LIBSRV\ElvaRiaData$\ parses as a
  ''' file URI whose PathAndQuery is /ElvaRiaData$/, and the slash trim turns it into ElvaRiaData$.
  ''' A value that is not a valid URI throws UriFormatException, which UpdateShareSettings catches.
  ''' </summary>
  Private Function GetShareName() As String
    Dim strResult As String = BINARY_SHARE_NAME

    Using hdlReg As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
      Dim objRemoteDataUri As Object = hdlReg.GetValue("remoteDataPath")
      If objRemoteDataUri IsNot Nothing Then
        Dim strRemoteDataUri As String = CStr(objRemoteDataUri)
        If Not String.IsNullOrEmpty(strRemoteDataUri) Then
          Dim uri As New Uri(strRemoteDataUri)
          strResult = uri.PathAndQuery.Trim(Path.DirectorySeparatorChar)
          strResult = uri.PathAndQuery.Trim(Path.AltDirectorySeparatorChar)
        End If
      End If
    End Using

    Return strResult
  End Function

  ''' <summary>
  ''' For example, host LIBSRV and name ElvaRiaData$ give \\LIBSRV\ElvaRiaData$\. This is the form
  ''' GetShareName reads back.
  ''' </summary>
  Private Function GetSharePath(ByVal shareName As String) As String
    Dim hostName As String = Dns.GetHostName()
    Return String.Format("\\{0}\{1}\", hostName, shareName)
  End Function

  ''' <summary>
  ''' Deletes the share by name and recreates it on the new directory. It then records \\host\name\
  ''' as remoteDataPath so GetShareName finds the same name next time.
  ''' </summary>
  Private Sub UpdateShareSettings()
    Try
      ' Create network share
      Dim strNewDataDirPath As String = Me.NewDataDirPath
      Dim strNewShareName As String = GetShareName()
      Dim strNewShareUri As String = GetSharePath(strNewShareName)
      Dim exSharing As Exception = Nothing

      Dim intResult As Integer = 0
      ' The delete result is overwritten below; only the creation result is tested.
      intResult = NetworkShareHelper.DeleteShare(True, strNewShareName)
      ' Exceptions are captured inside the dispatched delegate and rethrown after it, so they
      ' reach the Catch of this method.
      UiInvokeExtension.Dispatch(Sub()
                                   Try
                                     intResult = NetworkShareHelper.CreateShare(True, strNewShareName, strNewDataDirPath)
                                   Catch ex As Exception
                                     exSharing = ex
                                   End Try
                                 End Sub)
      If exSharing IsNot Nothing Then Throw exSharing
      ' A non-zero return code from CreateShare is treated as failure.
      If intResult <> 0 Then Throw New Exception("Unable to create network share for binary data directory.")

      ' Update share settings in registry
      Using hdlReg As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        hdlReg.SetValue("remoteDataPath", strNewShareUri)
      End Using
    Catch ex As Exception
      ' Update display
      GetDisplayer(Of IProgressDisplayer).Message = "Data relocation incomplete"

      Dim strMsg As String = Nothing
      strMsg = "ElvaRia Publisher was unable to alter the binary data network share. Please update the network share settings in "

      Dim abortargs As New CvEventArgs
      abortargs.Message = strMsg
      abortargs.Exception = ex
      OnProcedureAborted(abortargs)

      aborted = True
    End Try
  End Sub

#End Region

#Region "Update Runtime Settings"
  Private Sub UpdateRuntimeSettings()
    LibraryMain.DataPath = NewDataDirPath
  End Sub
#End Region

#Region "Data clearing"
  ''' <summary>
  ''' Cancelled defaults to False, so with no handler the old data is deleted.
  ''' </summary>
  Private Sub TryToDeleteOldBinaryData()

    ' Ask user if he/she want to clear the old data
    Dim msg As String = "Do you wish to clear ElvaRia binary data from the previous location?"
    Dim abortargs As New ProcedureAbortingEventArgs
    abortargs.Message = msg
    OnProcedureAborting(abortargs)

    If Not abortargs.Cancelled Then
      DeleteOldBinaryData()
    End If
  End Sub

  ''' <summary>
  ''' Deletes in the same type order as RelocateData. One counter is passed by reference, so
  ''' progress accumulates across all four types against the verification total.
  ''' </summary>
  Private Sub DeleteOldBinaryData()
    Dim perfDisp As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()

    ' Initialize the old data deletion code
    Dim result As VerificationResult = hdlCtrlVerification.Result
    Me.Result.TotalNumberOfFiles = result.TotalNumberOfFiles
    Dim intNumberOfFilesDeleted As Integer = 0
    perfDisp.Progress = 0
    perfDisp.Message = "Deleting old ElvaRia data..."

    perfDisp.Message = "Deleting old video data..."
    Me.DeleteOldBinaryData(ClkPackage.ObjectType.Video, intNumberOfFilesDeleted)

    perfDisp.Message = "Deleting old audio data..."
    Me.DeleteOldBinaryData(ClkPackage.ObjectType.Audio, intNumberOfFilesDeleted)

    perfDisp.Message = "Deleting old image collection data..."
    Me.DeleteOldBinaryData(ClkPackage.ObjectType.ImageCollection, intNumberOfFilesDeleted)

    perfDisp.Message = "Deleting old learning object data..."
    Me.DeleteOldBinaryData(ClkPackage.ObjectType.LearningObject, intNumberOfFilesDeleted)

    perfDisp.Progress = 100
    perfDisp.Message = "Old data deleted successful."
  End Sub

  ''' <summary>
  ''' Deletes only files under binaryDataDirPath; directories are left in place. The counter
  ''' advances for each reference whether or not a file was there.
  ''' </summary>
  Private Sub DeleteOldBinaryData(ByVal recordType As ClkPackage.ObjectType, ByRef intNumberOfFilesDeleted As Integer)
    Dim ResultList As Dictionary(Of Integer, CvdvRecord) = Nothing
    Dim result As VerificationResult = hdlCtrlVerification.Result

    ' Get display controller
    Dim prgDisp As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()

    ' Loop through each of the record
    If result.RecordList.ContainsKey(recordType) Then
      ResultList = result.RecordList.Item(recordType)

      Dim intTotalNumberOfFiles As Integer = result.TotalNumberOfFiles

      For Each recordPair As KeyValuePair(Of Integer, CvdvRecord) In ResultList
        Dim record As CvdvRecord = recordPair.Value

        ' Update display
        prgDisp.Message = String.Format("Deleting {0}...", recordPair.Value.Title)

        ' Delete cover image
        If record.CoverImage IsNot Nothing Then
          Dim filInfCoverImage As FileInfo = DataManagementController.GetCoverImageFileInfo(Me.binaryDataDirPath, record.CoverImage)
          If filInfCoverImage.Exists Then filInfCoverImage.Delete()

          ' Update counter
          intNumberOfFilesDeleted += 1
          prgDisp.Progress = CInt((intNumberOfFilesDeleted * 100) / intTotalNumberOfFiles)

          ' Also removes a cover image at a second fixed path; ID 42 gives <old
          ' dir>Cache\Home\CoverImages\CVCI_42.jpg. The parts are joined with no separator, so the
          ' path only matches when binaryDataDirPath ends with one.
          Dim strOldCoverImagePath As String = String.Format("{0}{1}{2}{3}{4}{5}", binaryDataDirPath, "Cache\Home\", "CoverImages\", "CVCI_", record.ID, ".jpg")
          If File.Exists(strOldCoverImagePath) Then File.Delete(strOldCoverImagePath)
        End If

        ' Delete chapters
        If record.Chapters IsNot Nothing Then
          For Each chapterPair As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Chapters
            Dim filInfChapter As FileInfo = DataManagementController.GetChapterFileInfo(Me.binaryDataDirPath, recordType, chapterPair.Value)
            If filInfChapter.Exists Then filInfChapter.Delete()

            ' Update counter
            intNumberOfFilesDeleted += 1
            prgDisp.Progress = CInt((intNumberOfFilesDeleted * 100) / intTotalNumberOfFiles)

            ' Check if the chapter is a video and has text
            If TypeOf chapterPair.Value Is CvdvVideoChapter Then
              Dim chapter As CvdvVideoChapter = CType(chapterPair.Value, CvdvVideoChapter)
              If chapter.Subtitle IsNot Nothing Then
                Dim filInfSubtitle As FileInfo = DataManagementController.GetSubtitleFileInfo(Me.binaryDataDirPath, chapter.Subtitle)
                If filInfSubtitle.Exists Then filInfSubtitle.Delete()

                ' Update counter
                intNumberOfFilesDeleted += 1
                prgDisp.Progress = CInt((intNumberOfFilesDeleted * 100) / intTotalNumberOfFiles)
              End If

              ' Check if chapter has cache
              If chapter.CachedFile IsNot Nothing Then
                ' As in copying, Exists is checked on the cached file object rather than the
                ' mapped old path, and the counter advances either way.
                If chapter.CachedFile.Exists Then
                  Dim filInfCacheFile As FileInfo = DataManagementController.GetCachedFileInfo(Me.binaryDataDirPath, chapter.CachedFile)
                  filInfCacheFile.Delete()
                End If

                ' Update counter
                intNumberOfFilesDeleted += 1
                prgDisp.Progress = CInt((intNumberOfFilesDeleted * 100) / intTotalNumberOfFiles)
              End If
            End If
          Next
        End If


        ' Delete resources
        If record.Resources IsNot Nothing Then
          For Each resourcePair As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Resources
            Dim filInfResource As FileInfo = DataManagementController.GetResourceFileInfo(Me.binaryDataDirPath, resourcePair.Value)
            If filInfResource.Exists Then filInfResource.Delete()

            ' Update counter
            intNumberOfFilesDeleted += 1
            prgDisp.Progress = CInt((intNumberOfFilesDeleted * 100) / intTotalNumberOfFiles)
          Next
        End If
      Next
    End If
  End Sub

#End Region

End Class
End Namespace
