' Reacts to a transcode-graph failure for a 24-7 show and records per-edit status and target
' directories in each tuner's local capture XML. It also decides whether remote splice points and
' chapters fit a local show's time range, and re-extracts embedded DLL or AX files when the copy
' on disk is older or unreadable. The XML writers hold the tuner's mutex across load, change and
' save, and use XPathLiteral to match the file name safely. Extraction relies on
' GetDllOrAxFileVersion and CompareFileVersion. Every logging method is Synchronized on this form
' and writes to LogWriter, or else to each CV247Host. The search-box handlers keep the two boxes
' in step and reset the sort handler before each SearchSubtitle call.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Runtime.InteropServices.Marshal
Imports System.ServiceProcess
Imports System.Threading
Imports System.Web.HttpUtility
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Xml.XPath

Imports CaptureAndConvert
Imports CaptureDataStruct
Imports ElvaRia.Components.Configuration.CVConfig
Imports TalmeNexObjects
Imports com.elvaria.components.CVEnum
Imports ElvaRia.Components.DVRUtility.DVRInfoCollectProvider
Imports ElvaRia.Components.DVRUtility.DVRInfoCollectEventArgs
Imports ElvaRia.Components.DVRUtility.DeviceInfoProviderBase
Imports ElvaRia.Components.DVRUtility.DeviceInfoProviderBase.DeviceTunerInfo
Imports ElvaRia.Components.FootpedalSDK
Imports ElvaRia.Utility.Win32Utility
Imports ElvaRia.Components.DVRUtility.FFMpegConverter
Imports ElvaRia.Components.DVRUtility.SliceConverter
Imports ElvaRia.Components.DVRUtility.FFMpegWrapper.EncodingParameterSelector
Imports ElvaRia.Components.DVRUtility.FFMpegWrapper
Imports com.elvaria.components.Model.Video
Imports com.elvaria.lucene.search
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports XPTable.Models
Imports XPTable.Editors

Imports ElvaRia.Utilities.VideoEncoding.Encoding
Imports ElvaRia.Utilities.VideoEncoding.Encoding.EncodingFactory
Imports ElvaRia.Utilities.Zip
Imports ElvaRia.Utilities.Video.MediaHelper
Imports ElvaRia.Utilities.Utility
Imports ElvaRia.Components.Common
Imports ElvaRia.Utilities.Video.SubSelectFrom
Imports ElvaRia.Utilities.Video.MediaProperties
Imports ElvaRia.Components.CommonFolder
Imports System.Xml.XPath.Extensions
Imports com.elvaria.components.Model
Imports ElvaRia.Utilities.Path

Imports System.ComponentModel.PropertyChangedEventArgs
Imports Lucene.Net.Search
Imports ZalroNex
Imports CalbeVex

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region "Transcode a 24-7 show"
    'write into log #protected by#: -
    'reading from log #protected by#: -
    'write into log #protected by#: -
    'reading from log #protected by#: -

    'Handle a failure event from the convert graph
    Private Sub VideoTranscode_OnFailure(ByVal appException As System.ApplicationException)
        'Get the current transcoding video item in the convertQueueList
        Dim vidX As XPTable.Models.Row
        ' The failure handling has four stages: log the full exception, stop the worker thread,
        ' find the row that was transcoding, then mark that row as failed and take it out of the
        ' shows queue.
        Try
            LnLog("Received a Failure event from the convert graph:" & vbCrLf & appException.ToString())

            'terminate the transcode sub thread forcefully
            transcodeForAShowThread.Abort()

            'SyncLock
            SyncLock convertQueueList.SyncRoot
                ' Stops at the first row whose status is Transcoding; if no row has that status,
                ' the method exits without changing any row.
                Dim found As Boolean = False
                ' The scan holds convertQueueList.SyncRoot. After the loop exits, vidX still
                ' refers to the matching row, and that row is used after the lock is released.
                Dim enum1 As IEnumerator = convertQueueList.GetEnumerator()
                While enum1.MoveNext
                    vidX = enum1.Current
                    Dim tmpTcTag As TCQTag = vidX.Tag
                    If tmpTcTag.VideoEditStatus = VideoEditingStatus.Transcoding Then
                        'found
                        found = True
                        Exit While
                    End If
                End While
                ' Exit Sub inside SyncLock releases the lock, and because it is inside the Try it
                ' still runs the Finally that resets the cursor.
                If Not found Then
                    Exit Sub
                End If
            End SyncLock

            'Retrieve the detail as an instance of TCQTag from the row's Tag property
            Dim tcTag As TCQTag = vidX.Tag
            ' The status is read again after the lock is released, so a row that another thread
            ' marked Removed in the meantime is left untouched. The worker thread has already been
            ' aborted by this point.
            If tcTag.VideoEditStatus = VideoEditingStatus.Removed Then
                'the current transcode row is removed from the queue, exit the method immediately
                Exit Sub
            End If

            'Set the transcode progress for a show monitor thread(ViewOutputProgressForAShow) to terminated status
            exitProgressForAShowMonitorThread = True

            'Set the timesignal.
            timeSignal.Set()

            'record the error message
            Dim videoFileName As String = ""

            If Not IsNothing(tcTag) Then
                videoFileName = tcTag.EqTag.FileName
            End If

            ' The user-facing text holds only appException.Message; the full exception with its
            ' stack was logged above. ErrorMsg is set before tcTag is passed to the status update
            ' and the table rebuild that follow.
            tcTag.ErrorMsg = "Encountered an error whilst transcoding current video file." & vbCrLf & vbCrLf & _
                "This error may be caused by the video file being corrupted due to poor reception." & vbCrLf & vbCrLf & _
                "Please ensure you have good reception for your 24-7." & vbCrLf & vbCrLf & _
                "Affected video file: [" & videoFileName & "]" & vbCrLf & vbCrLf & "Error Details:" & vbCrLf & appException.Message

            'Update the TCQTag data and its relevant XPTable Cell
            UpdateTranscodeRowStatusToTranscodingError(tcTag)

            'Remove an entry for the transcode queue for shows list
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

            'Rebuild the view on the transcode queue for shows table so that it displays in order of [Created].
            RebuildTranscodeQueueForShowsTable()

            'Invalidate the ENTIRE table, so that it can show the error message to user.
            transcodeQueueForShowsTable.Invalidate()

        Catch ex As Exception
            ' If any step above throws, the row found earlier is marked directly in
            ' transcodeQueueForAShowTable. Its status text becomes TranscodingError, cell 4 data
            ' becomes 0, and the action cell shows AddToLibrary and is enabled. Only that row is
            ' then redrawn.
            Log("Encountered an exception in VideoTranscode_OnFailure." & vbCrLf & ex.ToString())
            vidX.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.TranscodingError)
            vidX.Cells(4).Data = 0
            vidX.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
            vidX.Cells(5).Enabled = True
            transcodeQueueForAShowTable.InvalidateRow(vidX)
        Finally
            ' Runs on every exit path, including both early Exit Sub lines.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Stores videoEditStatus as an integer EditStatus child of the matching Edit element in the
    ''' tuner's local 24-7 capture XML. Errors are logged and not rethrown, so the caller cannot
    ''' tell whether the file changed.
    ''' </summary>
    Private Sub WriteTranscodeStatus(ByVal tcTag As TCQTag, ByVal videoEditStatus As VideoEditingStatus)
        Dim equeueTag As EQTag = tcTag.EqTag
        Dim fileName As String
        Dim aTXtWriter As XmlTextWriter = Nothing
        Dim lock As Mutex
        Dim lockTaken As Boolean = False
        Try
            ' The mutex list is zero-based while TunerFriendlyID starts at 1, so tuner 1 uses
            ' element 0.
            lock = equeueTag.OBLETRA.LocalCaptureFileMutexList(equeueTag.TunerFriendlyID - 1)

            Try
                lockTaken = lock.WaitOne(Constants.WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT, False)
            Catch ex As AbandonedMutexException
                ' An abandoned mutex is still acquired by the waiting thread, so lockTaken is set
                ' to True to make sure the Finally releases it.
                lockTaken = True
                LogException(ex)
            Catch ex As Exception
                ' Any other wait failure leaves lockTaken False, which leads to the throw below;
                ' the outer Catch then logs it.
                LogException(ex)
            End Try
            If Not lockTaken Then
                Throw New ApplicationException("Could not obtain the capture file lock for tuner " & equeueTag.TunerFriendlyID)
            End If
            ' The file name is resolved and the file loaded only once the lock is held.
            fileName = equeueTag.OBLETRA.GetLocal247CaptureXmlFileName(equeueTag.TunerFriendlyID)
            Dim ProgramsNode As XElement = XElement.Load(fileName)
            Dim editNode As XElement = Nothing

            ' If the root element has any Program child, the search is Program/Edit; otherwise it
            ' is QItem/Edit. Both searches match on the bare file name and the edit ID. For
            ' example, EqTag.FileName D:\Rec\show.wmv with ID 12 gives
            ' Program[@FileName='show.wmv']/Edit[@ID=12].
            If ProgramsNode.Elements().Where(Function(x) x.Name.LocalName.Equals("Program")).Count > 0 Then
                editNode = ProgramsNode.XPathSelectElement(String.Format("Program[@FileName={0}]/Edit[@ID={1}]", XPathLiteral(Path.GetFileName(tcTag.EqTag.FileName)), tcTag.ID))
            Else
                editNode = ProgramsNode.XPathSelectElement(String.Format("QItem[@FileName={0}]/Edit[@ID={1}]", XPathLiteral(Path.GetFileName(tcTag.EqTag.FileName)), tcTag.ID))
            End If

            ' SetElementValue adds the EditStatus child if it is absent, otherwise replaces its
            ' value. If no Edit matched, editNode is Nothing, the resulting exception is logged,
            ' and the file is not saved.
            editNode.SetElementValue("EditStatus", CInt(videoEditStatus))
            ' The whole document is rewritten while the mutex is still held, so load, change and
            ' save form one step against other holders of the same mutex.
            ProgramsNode.Save(fileName)

        Catch ex As Exception
            Log(ex.ToString())
        Finally
            If Not IsNothing(aTXtWriter) Then
                aTXtWriter.Close()
            End If
            ' ReleaseMutex is called only when this thread owns the mutex; releasing one it does
            ' not own would throw.
            If lockTaken Then
                lock.ReleaseMutex()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same lock, lookup and save sequence as WriteTranscodeStatus, but stores the
    ''' directory text as a TargetDirectory child of the matching Edit element.
    ''' </summary>
    Private Sub WriteTranscodeTargetDirectory(ByVal tcTag As TCQTag, ByVal directory As String)
        Dim equeueTag As EQTag = tcTag.EqTag
        Dim fileName As String

        Dim aTXtWriter As XmlTextWriter = Nothing
        Dim lock As Mutex
        Dim lockTaken As Boolean = False
        Try
            lock = equeueTag.OBLETRA.LocalCaptureFileMutexList(equeueTag.TunerFriendlyID - 1)

            Try
                lockTaken = lock.WaitOne(Constants.WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT, False)
            Catch ex As AbandonedMutexException
                lockTaken = True
                LogException(ex)
            Catch ex As Exception
                LogException(ex)
            End Try
            If Not lockTaken Then
                Throw New ApplicationException("Could not obtain the capture file lock for tuner " & equeueTag.TunerFriendlyID)
            End If
            fileName = equeueTag.OBLETRA.GetLocal247CaptureXmlFileName(equeueTag.TunerFriendlyID)
            Dim ProgramsNode As XElement = XElement.Load(fileName)
            Dim editNode As XElement = Nothing

            If ProgramsNode.Elements().Where(Function(x) x.Name.LocalName.Equals("Program")).Count > 0 Then
                editNode = ProgramsNode.XPathSelectElement(String.Format("Program[@FileName={0}]/Edit[@ID={1}]", XPathLiteral(Path.GetFileName(tcTag.EqTag.FileName)), tcTag.ID))
            Else
                editNode = ProgramsNode.XPathSelectElement(String.Format("QItem[@FileName={0}]/Edit[@ID={1}]", XPathLiteral(Path.GetFileName(tcTag.EqTag.FileName)), tcTag.ID))
            End If

            ' Creates the TargetDirectory child or overwrites its existing text.
            editNode.SetElementValue("TargetDirectory", directory)

            ProgramsNode.Save(fileName)
        Catch ex As Exception
            Log(ex.ToString)
        Finally
            If Not IsNothing(aTXtWriter) Then
                aTXtWriter.Close()
            End If
            If lockTaken Then
                lock.ReleaseMutex()
            End If
        End Try

    End Sub

#End Region

    'Check whether remote splice points are all within the local start time and stop time range
    Private Function areSplicePointsWithinRange(ByVal localStartTime As Long, ByVal localStopTime As Long, _
                                                ByVal remoteDesiredSplicePoints As Long(), ByVal remoteStartTime As Long) As Boolean
        ' Splice points are offsets from remoteStartTime, and each absolute point must fall within
        ' the inclusive local range. For example, with remoteStart 1000, points {200, 500} and
        ' local range 1100 to 1600, the points 1200 and 1500 pass and the result is True. A point
        ' of 700 gives 1700, which is above 1600, so the result is False. An empty array returns
        ' True.
        For Each spp As Long In remoteDesiredSplicePoints
            If spp + remoteStartTime < localStartTime Or spp + remoteStartTime > localStopTime Then
                Return False
            End If
        Next

        Return True
    End Function
    'Check whether at least first and last desired remote chapters is included within the specified local start and stop time range
    Private Function areDesiredChaptersWithinLocalShowRange(ByVal localStartTime As Long, ByVal localStopTime As Long, _
                                                ByVal remoteSplicePoints As Long(), ByVal remoteStartTime As Long, ByVal remoteStopTime As Long, _
                                                ByVal remoteDesiredChapters As Boolean()) As Boolean

        Try

            ' n splice points give n+1 chapters and n+2 boundaries: remoteStartTime, each absolute
            ' splice point, then remoteStopTime. Chapter i runs from boundary i to boundary i+1.
            Dim chapterStartAndStopTime As Long() = Array.CreateInstance(GetType(Long), remoteSplicePoints.Length + 2)
            chapterStartAndStopTime(0) = remoteStartTime
            For index As Integer = 0 To remoteSplicePoints.Length - 1
                chapterStartAndStopTime(index + 1) = remoteStartTime + remoteSplicePoints(index)
            Next
            chapterStartAndStopTime(chapterStartAndStopTime.Length - 1) = remoteStopTime

            Dim firstDesiredChapterIndex As Integer, lastDesiredChapterIndex As Integer

            ' If no chapter is marked desired, both indexes stay 0, so chapter 0's span is the one
            ' checked.
            For index As Integer = 0 To remoteDesiredChapters.Length - 1
                If remoteDesiredChapters(index) Then
                    firstDesiredChapterIndex = index
                    Exit For
                End If
            Next

            For index As Integer = remoteDesiredChapters.Length - 1 To 0 Step -1
                If remoteDesiredChapters(index) Then
                    lastDesiredChapterIndex = index
                    Exit For
                End If
            Next

            ' Only the start of the first desired chapter and the stop of the last are compared.
            ' For example, start 0, splices {100, 200} and stop 300 give boundaries {0, 100, 200,
            ' 300}. Desired {F, T, T} selects 100 to 300. A local range of 50 to 300 then returns
            ' True, and 150 to 300 returns False.
            Dim firstDesiredChapterStartTime As Long = chapterStartAndStopTime(firstDesiredChapterIndex)
            Dim lastDesiredChapterStopTime As Long = chapterStartAndStopTime(lastDesiredChapterIndex + 1)

            If firstDesiredChapterStartTime < localStartTime Or localStopTime < lastDesiredChapterStopTime Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            ' A flag array with more entries than there are chapters makes the boundary lookup go
            ' out of range. That exception lands here and the result is False.
            Log("Encountered an exception in areDesiredChaptersWithinLocalShowRange" & vbCrLf & ex.ToString())
            Return False
        End Try

    End Function

    Private Sub AddIconToXPTblCell(ByRef c As XPTable.Models.Cell, ByVal iconImage As System.Drawing.Image, _
                                  ByVal _cellPadding As XPTable.Models.CellPadding)
        ' If any argument is Nothing, the cell is left unchanged. Or evaluates all three checks,
        ' which is harmless here because IsNothing cannot throw.
        If Not (IsNothing(c) Or IsNothing(iconImage) Or IsNothing(_cellPadding)) Then
            c.Image = iconImage
            c.ImageSizeMode = XPTable.Models.ImageSizeMode.Normal
            c.Padding = _cellPadding
        End If
    End Sub

    'Check whether the version number listed in the assembly information is 1.0.5.16 or earlier
    Private Function IsAEarlierVersion() As Boolean
        Try

            Dim majorVersionAval As Integer = 1, minVersionAval As Integer = 0, buildVersionAval As Integer = 5, revisionVersionAval As Integer = 16

            If _assemblyVersion.Major < majorVersionAval Then
                Return True
            ElseIf _assemblyVersion.Major = majorVersionAval Then
                If _assemblyVersion.Minor < minVersionAval Then
                    Return True
                ElseIf _assemblyVersion.Minor = minVersionAval Then
                    If _assemblyVersion.Build < buildVersionAval Then
                        Return True
                    ElseIf _assemblyVersion.Build = buildVersionAval Then
                        If _assemblyVersion.Revision <= revisionVersionAval Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ' After an exception the function falls through and returns False, the Boolean
            ' default.
            Log("Encountered an exception in IsAEarlierVersion" & vbCrLf & ex.ToString())
        End Try
        'Unknown error
    End Function


    'Check whether the XML Backup file for CaptureSchedule in last version is well-formatted and is correct
    'write into log #protected by#: Validate247CaptureBackUpXmlFile
    'reading from log #protected by#: Validate247CaptureBackUpXmlFile

    Private Function Validate247CaptureBackUpXmlFile(ByVal xmlFilePath As String) As Boolean
        Dim r As XmlValidatingReader = Nothing
        Dim xtr As XmlTextReader = Nothing
        Try
            ' The flag is reset before reading because OnValidate247CaptureXmlFile only ever sets
            ' it to False. A value left over from an earlier run would otherwise fail this file.
            is247CaptureXmlFileValid = True
            Log("Validating 24_7_Capture_bak.xml file: " & xmlFilePath & " ...")

            If Not File.Exists(xmlFilePath) Then
                Log("Could not find " & xmlFilePath)
                Return False
            End If

            xtr = New XmlTextReader(xmlFilePath)

            r = New XmlValidatingReader(xtr)
            ' Auto validates against any DTD or schema the document references. Malformed XML
            ' surfaces as an exception from Read.
            r.ValidationType = ValidationType.Auto

            AddHandler r.ValidationEventHandler, AddressOf OnValidate247CaptureXmlFile

            ' The Select takes no action for any node type. The loop only drives the reader so
            ' validation events fire, and the flag is checked after each Read so reading stops at
            ' the first reported problem.
            While r.Read
                ' Reads each piece of content from the stream. 
                Select Case r.NodeType
                    Case XmlNodeType.Element
                    Case XmlNodeType.Attribute
                    Case XmlNodeType.Text
                    Case XmlNodeType.CDATA
                    Case XmlNodeType.Document
                    Case XmlNodeType.DocumentType
                    Case XmlNodeType.DocumentFragment
                    Case XmlNodeType.Notation
                    Case XmlNodeType.Whitespace
                    Case XmlNodeType.SignificantWhitespace
                    Case XmlNodeType.EndElement
                    Case XmlNodeType.EndEntity
                    Case XmlNodeType.XmlDeclaration
                End Select
                If Not is247CaptureXmlFileValid Then
                    Return False
                End If
            End While

            ' Reaching the end with no validation event means the file is accepted.
            Return True

        Catch ex As Exception
            ' A read or parse exception is logged, and the function then returns False, the
            ' Boolean default.
            Log("Encountered an exception in Validate247CaptureBackUpXmlFile" & vbCrLf & ex.ToString())
        Finally
            ' The reader is closed and its handler detached on every path, so repeated validations
            ' do not stack handlers on old readers.
            If Not IsNothing(r) Then
                r.Close()
                RemoveHandler r.ValidationEventHandler, AddressOf OnValidate247CaptureXmlFile
                r = Nothing
            End If
            If Not IsNothing(xtr) Then
                xtr.Close()
            End If
        End Try
    End Function

    Private Sub OnValidate247CaptureXmlFile(ByVal pSender As Object, ByVal PE As ValidationEventArgs)
        ' Severity is not checked, so warnings mark the file invalid just as errors do.
        Me.is247CaptureXmlFileValid = False
        Log("Validation event: " & PE.Message)
    End Sub

    'Get the last recording hdd index in the format of "HDDx" (x can be 1,2,3...)
    Private Function GetRecordingHDDIndex(ByVal videoFileName As String)
        Try
            'The File name can be formated to "A_V_Sync-Montevideo-00004.wmv" \Recording_HDD1\2008_08_15_LR-Fr.flv
            Dim directoryPath As String = Path.GetDirectoryName(videoFileName)

            ' Only the last character of the directory is read. For example,
            ' D:\Recording_HDD3\show.flv gives directory D:\Recording_HDD3, then "3", then 3. A
            ' non-digit throws, is logged, and the untyped function returns Nothing.
            Return CShort(directoryPath.Substring(directoryPath.Length - 1))
        Catch ex As Exception
            Log("Encountered an exception in GetRecordingHDDIndex." & vbCrLf & ex.ToString())
        End Try
    End Function

    'write into log #protected by#: -
    'reading from log #protected by#: -
    ''' <summary>
    ''' Local show IDs are kept at or below zero and count down, so 0 becomes -1 and -1 becomes -2;
    ''' a positive value is rejected.
    ''' </summary>
    Private Sub GenerateNextLocalShowID()
        If (largestLocalShowID > 0) Then
            Throw New ApplicationException("Invalid largestLocalShowID is found: " & largestLocalShowID)
        End If
        ' The new ID is left in largestLocalShowID itself, and callers read the field after this
        ' call.
        largestLocalShowID -= 1
        Log("Generates a new local show id: " & largestLocalShowID)
    End Sub

    Private Function GetCurrentProxy() As IWebProxy
        Try
            ' The choice follows ZalroNexObject's flag. Any exception is logged and then passed
            ' on, so callers must handle it.
            If ZalroNexObject.IsRenvoVelProxyEnabled Then
                Return ZalroNexObject.GetRenvoVelProxy(False)
            Else
                Return ZalroNexObject.GetEmptyProxy
            End If
        Catch ex As Exception
            Log("Encountered an exception in GetCurrentProxy." & vbCrLf & ex.ToString())
            Throw ex
        End Try
    End Function

    'Get actualStopTime from XmlNode object
    Private Function GetActualStopTimeFromRemoteXmlNode(ByVal fileName As String, ByVal nodeList As XmlNodeList) As String
        'Loop through each XmlNode object until the fileName is found
        Dim iNodeEnumerator As IEnumerator = nodeList.GetEnumerator()
        Dim iNode As XmlNode = Nothing
        ' Attributes are matched by position, not name. Attribute 0 must equal fileName exactly,
        ' and attribute 4 is returned only when its upper-cased name is ACTUALSTOPTIME; otherwise
        ' the result is "0". If no node matches, the function ends with its default of Nothing.
        While iNodeEnumerator.MoveNext
            iNode = iNodeEnumerator.Current
            'Compare fileName
            If iNode.Attributes.Item(0).Value.Equals(fileName) Then
                If iNode.Attributes.Item(4).Name.ToUpper.Equals("ACTUALSTOPTIME") Then
                    'Return ActualStopTime attributes' value
                    Return iNode.Attributes.Item(4).Value
                Else
                    Return "0"
                End If
            End If
        End While
    End Function

    'Check whether a program node is removed from 247 when 247 is synched with remote web
    Private Function IsProgramNodeFound(ByVal targetProgramNode As XmlNode, ByVal programNodeList As XmlNodeList) As Boolean
        Try
            Dim iNodeEnumerator As IEnumerator = programNodeList.GetEnumerator()
            Dim iNode As XmlNode = Nothing
            While iNodeEnumerator.MoveNext
                ' Only the list node's values are trimmed before comparing; the target's
                ' attributes 0 and 2 are used as they are.
                iNode = iNodeEnumerator.Current
                'Compare fileName
                If iNode.Attributes.Item(0).Value.Trim().Equals(targetProgramNode.Attributes.Item(0).Value) Then
                    'Compare recorded time and time zone
                    If iNode.Attributes.Item(2).Value.Trim().Equals(targetProgramNode.Attributes.Item(2).Value) Then
                        'Found
                        Return True
                    End If
                End If
            End While
            'Not Found
            Return False
        Catch ex As Exception
            Log("Encountered an exception in IsProgramNodeRemovedFrom247" & vbCrLf & ex.ToString())
            'if any exception occurs, treat it as found
            Return True
        End Try
    End Function

    'extract the binary file i.e. dll or ax file from assembly resources
    Private Sub ExtractBinaryFileFromResource(ByVal binaryFileName As String, ByVal destFolder As String, ByVal projectNameSpace As String, ByVal extractedFileVersion As String)
        LnLog("Start to extract " & binaryFileName & "...")

        Dim bytesRead As Integer = 0, tempFilePath As String = "", destFilePath As String = "", fileNameLocatedInAssembly As String = ""
        Dim buffer As Byte() = Nothing
        Dim fs As Stream = Nothing
        Dim stmFile As FileStream = Nothing
        Dim ffmpegAssembly As System.Reflection.Assembly = Nothing

        ' Trailing separators are trimmed first, so C:\bin\ and C:\bin both give C:\bin\ followed
        ' by binaryFileName.
        destFilePath = destFolder.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar & binaryFileName

        Dim forceOverwriting As Boolean = False

        If (Not File.Exists(destFilePath)) Then
            forceOverwriting = True
            Log("Could not locate " & destFilePath & ". Extract it from the assembly resources...")
        Else
            'Check FFMPEG version number
            Log("Found " & destFilePath & ", checking version...")

            ' An empty string means the version could not be read, so the file is treated as
            ' needing extraction.
            Dim detectedFileVersion As String = GetDllOrAxFileVersion(destFilePath)
            If (detectedFileVersion.Equals(String.Empty)) Then
                'error
                forceOverwriting = True
                Log("Could not retrieve version number of existing file: " & destFilePath & ", need to extract the file from resources...")
            Else
                ' CompareFileVersion yields -1 when it fails (different part counts, unparsable or
                ' oversized parts), so the file is then extracted again.
                If CompareFileVersion(detectedFileVersion, extractedFileVersion, ".") >= 0 Then
                    Log("Existing file [" & detectedFileVersion & "] is equal to or newer than the one to extract [" & extractedFileVersion & "]." & vbCrLf)
                    Exit Sub
                End If
            End If

            ' Reached both when the existing version is lower and when it was unreadable.
            Log("Existing file [" & detectedFileVersion & "] is older than the extracted one [" & extractedFileVersion & "], need to extract the file from resources...")
            forceOverwriting = True
        End If

        If forceOverwriting = True Then
            ' The resource is copied to a temporary file first, so the destination is replaced
            ' only after a complete copy exists.
            tempFilePath = Path.GetTempFileName()
            ffmpegAssembly = System.Reflection.Assembly.GetEntryAssembly()

            ' The resource is looked up in the entry assembly by namespace and file name; for
            ' example, Proj and codec.ax give Proj.codec.ax.
            fileNameLocatedInAssembly = projectNameSpace & "." & binaryFileName


            Dim BUFFER_LEN As Long = 4096 * 1024

            ' ReDim takes an upper bound, so the buffer has BUFFER_LEN + 1 bytes, that is 4194305.
            ' Each Read asks for at most BUFFER_LEN of them.
            ReDim buffer(BUFFER_LEN)
            Try
                fs = ffmpegAssembly.GetManifestResourceStream(fileNameLocatedInAssembly)

                If IsNothing(fs) Then
                    Log("Could not get manifest resource stream from " & destFilePath)
                    Throw New Exception("Could not get manifest resource stream from " & destFilePath)
                End If

                stmFile = New FileStream(tempFilePath, FileMode.Create)

                ' Copying stops when Read returns 0; the last Write of zero bytes changes nothing.
                Do
                    bytesRead = fs.Read(buffer, 0, BUFFER_LEN)
                    stmFile.Write(buffer, 0, bytesRead)
                Loop While bytesRead > 0

                stmFile.Flush()

            Catch ex As Exception
                Log("Encountered an exception while extracting binary file from resource." & vbCrLf & ex.ToString())
                ' The failure propagates to the caller, and the destination file has not been
                ' touched at this point.
                Throw ex
            Finally
                If Not (stmFile Is Nothing) Then
                    stmFile.Close()
                End If

                If Not (fs Is Nothing) Then
                    fs.Close()
                End If
            End Try

            'Check whether the extracted temp file does exist
            If Not File.Exists(tempFilePath) Then
                Log("Could not find the extracted temporary binary file.")
                Throw New Exception("Could not find the extracted temporary binary file.")
            End If

            Try
                ' Clearing the attributes lets a read-only copy be deleted. A failed delete is
                ' only logged here.
                If File.Exists(destFilePath) Then
                    File.SetAttributes(destFilePath, FileAttributes.Normal)
                    File.Delete(destFilePath)
                End If
            Catch ex As Exception
                Log("Encountered an exception while deleting the existing file." & vbCrLf & ex.ToString())
            End Try

            If (File.Exists(destFilePath)) Then
                File.SetAttributes(destFilePath, FileAttributes.Archive)
            End If
            ' File.Move throws if the destination still exists, so a delete that failed above
            ' surfaces here.
            File.Move(tempFilePath, destFilePath)

            If (Not File.Exists(destFilePath)) Then
                Log("Could not find the extracted binary file." & vbCrLf)
                Throw New Exception("Could not find the extracted " & binaryFileName & ".")
            End If

            Log(binaryFileName & "[" & extractedFileVersion & "] is extracted successfully." & vbCrLf)
        End If

    End Sub
    'compare the version number of 2 files
    '********* NOTE ************* THE COMPARASION IS IN A RESTRICTED MANNER WHICH IS FOUR TIER MAX E.G. [Major].[Minor].[Build].[Revision], and each part
    ' can be only stored within 16bit integer, max value 65535
    '********* RETURN VALUES ***********
    'Return 1 if detectedVersion is newer than expectedVersion
    'Return -1 if detectedVersion is older than expectedVersion
    'Return 0 if detectedVersion is equal to expectedVersion
    Private Function CompareFileVersion(ByVal detectedVersion As String, ByVal expectedVersion As String, ByVal delimStr As String) As Integer
        Try
            Dim delim As Char() = delimStr.ToCharArray()
            Dim detectedVersionNumbers As String() = detectedVersion.Split(delim)
            Dim expectedVersionNumbers As String() = expectedVersion.Split(delim)

            If detectedVersionNumbers.Length <> expectedVersionNumbers.Length Then
                Throw New ApplicationException("Length of detected version is different from expected version.")
            End If

            If detectedVersionNumbers.Length = 0 Then
                Throw New ApplicationException("Invalid arguments are found whilst comparing 2 file version numbers.")
            End If

            For index As Integer = 0 To detectedVersionNumbers.Length - 1
                Try
                    ' Each part is parsed as Int32; a part that cannot be parsed raises an
                    ' exception, which is logged, and the function then returns -1.
                    Dim detectedPart As Int32 = Convert.ToInt32(detectedVersionNumbers(index))
                    Dim expectedPart As Int32 = Convert.ToInt32(expectedVersionNumbers(index))

                    ' The first part that differs decides the result; equal parts move on to the
                    ' next, less significant one.
                    If detectedPart > expectedPart Then
                        Return 1
                    ElseIf detectedPart < expectedPart Then
                        Return -1
                    Else
                        'equal, continue to compare next part which has less weight than previous part
                    End If

                    ' 0 is returned only after the last part also compares equal.
                    If (index + 1 = detectedVersionNumbers.Length) And (detectedPart = expectedPart) Then
                        Return 0
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            Next
        Catch ex As Exception
            Log("Encountered an exception in CompareFileVersion" & vbCrLf & ex.ToString())
            Return -1
        End Try
    End Function
    'get the version number of the DLL or AX file
    'return string.empty if it's a failure
    'Return the file version number if it succeds
    Private Function GetDllOrAxFileVersion(ByVal filePath As String) As String
        Dim fvi As FileVersionInfo = Nothing
        Try
            ' Builds a four-part, dot-separated string from the file version fields, the same
            ' shape that CompareFileVersion expects with "." as the delimiter. Any failure to read
            ' the file returns an empty string.
            fvi = FileVersionInfo.GetVersionInfo(filePath)
            Return fvi.FileMajorPart.ToString & "." & fvi.FileMinorPart.ToString & "." & fvi.FileBuildPart.ToString & "." & fvi.FilePrivatePart.ToString
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    'Quote a value as an XPath string literal
    Private Function XPathLiteral(ByVal value As String) As String
        ' XPath 1.0 literals have no escape character, so the value is wrapped in whichever quote
        ' it lacks. If it holds both kinds, it is split and rebuilt with concat. For example,
        ' O'Brien "x" becomes concat('O',"'",'Brien "x"').
        If Not value.Contains("'") Then
            Return "'" & value & "'"
        ElseIf Not value.Contains("""") Then
            Return """" & value & """"
        End If
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

#Region "IServiceProvider Members"

    Public Function GetDeviceLog(ByVal deviceIndex As Integer) As Object
        ' deviceIndex is a zero-based position in CV247HostList.
        Return CV247HostList(deviceIndex).LogWriter
    End Function

    '2009-4-2 added lock
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LogException(ByVal ex As System.Exception)
        ' All five logging methods are Synchronized on this form, so lines from different threads
        ' do not interleave. Output goes to LogWriter when it is set; otherwise each non-null host
        ' receives the call.
        If Not IsNothing(ex) Then
            If Not IsNothing(Me.LogWriter) Then
                'Log to main window log box
                LogWriter.WriteLine(ex.ToString())
                LogWriter.Flush()
            ElseIf Not IsNothing(Me.CV247HostList) Then
                'log to the optional log client
                For Each aHost As CV247Host In CV247HostList
                    If Not IsNothing(aHost) Then
                        aHost.LogException(ex)
                    End If
                Next
            End If
        End If
    End Sub

    '2009-4-2 added lock
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub Log(ByVal msg As String)
        ' Writes one line with a timestamp prefix.
        If Not IsNothing(msg) Then
            If Not IsNothing(Me.LogWriter) Then
                'Log to main window log box
                LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg)
                LogWriter.Flush()
            ElseIf Not IsNothing(Me.CV247HostList) Then
                'log to the optional log client
                For Each aHost As CV247Host In CV247HostList
                    If Not IsNothing(aHost) Then
                        aHost.Log(msg)
                    End If
                Next
            End If
        End If
    End Sub

    '2009-4-2 added lock
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub Log2(ByVal msg As String)
        ' Writes the text with no timestamp and no line break, so several calls can build one
        ' line.
        If Not IsNothing(msg) Then
            If Not IsNothing(Me.LogWriter) Then
                'Log to main window log box
                LogWriter.Write(msg)
                LogWriter.Flush()
            Else
                'log to the optional log client
                For Each aHost As CV247Host In CV247HostList
                    aHost.Log2(msg)
                Next
            End If
        End If
    End Sub

    '2009-4-2 added lock
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LnLog(ByVal msg As String)
        ' Adds a blank line before the timestamped message.
        If Not IsNothing(msg) Then
            If Not IsNothing(Me.LogWriter) Then
                'Log to main window log box
                LogWriter.WriteLine(vbCrLf & CalbeVex.Instance.NowTimeString & msg)
                LogWriter.Flush()
            ElseIf Not IsNothing(Me.CV247HostList) Then
                'log to the optional log client
                For Each aHost As CV247Host In CV247HostList
                    If Not IsNothing(aHost) Then
                        aHost.LnLog(msg)
                    End If
                Next
            End If
        End If
    End Sub

    '2009-4-2 added lock
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LogLn(ByVal msg As String)
        ' Adds a blank line after the timestamped message.
        If Not IsNothing(msg) Then
            If Not IsNothing(Me.LogWriter) Then
                'Log to main window log box
                LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg & vbCrLf)
                LogWriter.Flush()
            ElseIf Not IsNothing(Me.CV247HostList) Then
                'log to the optional log client
                For Each aHost As CV247Host In CV247HostList
                    If Not IsNothing(aHost) Then
                        aHost.LogLn(msg)
                    End If
                Next
            End If
        End If
    End Sub


#End Region

    Private Sub btnSearch1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch1.Click
        ' Blank or whitespace-only text does nothing. Setting txtSearch2 raises its TextChanged
        ' handler, which mirrors the text back and resets btnSearch2's caption.
        If Not txtSearch1.Text.Trim.Equals(String.Empty) Then
            txtSearch2.Text = txtSearch1.Text
            btnSearch1.Text = "Back"
            ' 2011-04-18 to add sort of total hits items.
            _sortHandler = New CustomOrderedHits.CustomSortHandle(AddressOf SortSearchResults)
            SearchSubtitle("", Nothing)
        End If
    End Sub

    Private Sub btnSearch2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch2.Click
        ' Earlier search state is cleared before the new sort handler and search are set up.
        clearPreSearch()
        ' 2011-04-18 to add sort of total hits items.
        ' Be carefule, we must set _sortHandle as new CustmOrderedHits.CustomSortHandle() for next sort.
        _sortHandler = New CustomOrderedHits.CustomSortHandle(AddressOf SortSearchResults)
        SearchSubtitle("", Nothing)
    End Sub

    Private Sub txtSearch2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch2.TextChanged
        txtSearch1.Text = txtSearch2.Text
        btnSearch2.Text = "Search"
    End Sub

    Private Sub txtSearch2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch2.KeyPress
        ' Only Enter (character code 13) with non-empty text starts a search.
        If Asc(e.KeyChar) = 13 Then

            If txtSearch2.Text <> "" Then
                _searchtext = ""
                txtSearch1.Text = txtSearch1.Text

                _sortHandler = New CustomOrderedHits.CustomSortHandle(AddressOf SortSearchResults)
                SearchSubtitle("", Nothing)
                ' Marks the key as handled so the text box does no further processing of the
                ' Enter.
                e.Handled = True

            End If
        End If
    End Sub


    ''' <summary>
    ''' Any edit here clears the stored search text and the shown results. It also resets both
    ''' captions, which turns a "Back" button back into "Search".
    ''' </summary>
    Private Sub txtSearch1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch1.TextChanged
        txtSearch2.Text = txtSearch1.Text
        btnSearch2.Text = "Search"
        btnSearch1.Text = "Search"
        _searchtext = ""

        RemoveSearchResults()
    End Sub

End Class
