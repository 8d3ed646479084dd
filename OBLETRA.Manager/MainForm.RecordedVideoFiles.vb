' Loads the recorded shows of a 24-7 host from each tuner's local capture XML into SubChannel
' objects and the editing tables, and looks up transcode rows by ID. The host-wide
' GetRecordedVideoFiles walks every tuner, builds or extends each SubChannel's CapturedShowList,
' and turns importing Edit entries into TCQTag rows while tracking the lowest local show ID. The
' per-SubChannel overload clears and reloads one channel's list under that tuner's capture-file
' mutex, fills editingQueueTable, and then rebuilds the per-show transcode table for the first
' row. The three lookup functions scan a table model or convertQueueList for a TCQTag with a
' matching ID.
Imports ElvaRia.Components.FootpedalLibrary
Imports ElvaRia.Components.MediaEditor
Imports System.Xml
Imports CaptureAndConvert.Utility
Imports System.ComponentModel
Imports XPTable.Models
Imports XPTable.Renderers
Imports XPTable.Events
Imports System.IO
Imports CaptureAndConvert
Imports System.Drawing
Imports System.Threading
Imports Lucene.Net.Analysis.Standard

Imports CaptureAndConvert.Graphs

Imports System.ServiceProcess
Imports CalbeVex
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System.Xml.Serialization
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Upload.Components.Utility
Imports ElvaRia.Base
Imports ZalroNex
Imports ZalroNex.VidAccessProxy
Imports ElvaRia.Res

Partial Public Class MainForm
  Inherits Form
  Implements IServiceProvider

  'In the case of a catasrtrohic system failure (ie, power outage) while recording a show, these
  'local shows will be given a negative number as ID.

  Private Sub GetRecordedVideoFiles(ByVal m_obletra As CV247Host)
    Try
      LnLog("GetRecordedVideoFiles...")
      ' The shared convert queue is emptied at the start of a full reload.
      convertQueueList.Clear()
      Dim exCount As Object = 0
      ' Tuner numbers run from 1, while Tuners and SubChannelNameList are zero-based, hence the i
      ' - 1 indexing.
      For i = 1 To m_obletra.GetValidChannelsNumber()
        Dim tunerObj As TunerConfig.Tuner = m_obletra.LastConfigObj.Tuners(i - 1)
        ' Resolves the DVB service from the tuner's tuning parameters against the host's tuner
        ' service list; it is only used when a new SubChannel has to be created below.
        Dim dvbtService = CalbeVex.Instance().GetDVBServiceByTuningParam(ApplicationSource.CV247Manager, tunerObj.VideoSource, tunerObj.Frequency, tunerObj.ONID, tunerObj.TSID, tunerObj.SID, 0, tunerObj.SubChannel, Nothing, CalbeVex.Instance().GetTunerServiceList(tunerObj.VideoSource, m_obletra.DVBTTuningXmlFile, 0))
        ' If the recording drive is unreachable, a placeholder SubChannel in Shared streaming mode
        ' is registered whose CapturedShowList holds a single Nothing entry, so code reading that
        ' list must tolerate a Nothing item.
        If Not m_obletra.IsHardDriveAccessible(CByte(i)) Then
          Dim cn = m_obletra.SubChannelNameList(i - 1)
          Log("Found a fake sub channel - " + cn)
          Dim sc As New SubChannel(cn, CByte(i), m_obletra, CaptureAndConvert.LiveStreamingModes.Shared)
          sc.CapturedShowList = New List(Of EQTag)
          sc.CapturedShowList.Add(Nothing)
          m_obletra.SubChannelList.Add(sc)
          Continue For
        End If

        Dim local247CaptureXmlFileName = m_obletra.GetLocal247CaptureXmlFileName(CByte(i))
        ' Default folder for recordings is the directory of the host-side capture XML, with a
        ' trailing backslash; a CaptureDirectory attribute can replace it below.
        Dim capturedPath = IO.Path.GetDirectoryName(m_obletra.Get247CaptureXmlFileName(CByte(i))) + "\"

        LnLog("Looking for " + local247CaptureXmlFileName)

        ' A missing local capture XML gets the same placeholder SubChannel as an unreachable
        ' drive.
        If Not System.IO.File.Exists(local247CaptureXmlFileName) Then
          Dim cn = m_obletra.SubChannelNameList(i - 1)
          Log("Found a fake sub channel - " + cn)
          Dim sc As New SubChannel(cn, CByte(i), m_obletra, CaptureAndConvert.LiveStreamingModes.Shared)
          sc.CapturedShowList = New List(Of EQTag)
          sc.CapturedShowList.Add(Nothing)
          m_obletra.SubChannelList.Add(sc)
          LnLog("Could not locate local " + local247CaptureXmlFileName _
                + ". No recorded videos can be displayed on Tuner " + CStr(i) + "!!!")
          Continue For
        End If
        Log("Found " + local247CaptureXmlFileName)
        Try
          ' Any load or conversion failure from here on is caught per tuner at the end of the loop
          ' and counted in exCount, so one bad file does not stop the other tuners.
          Dim el247Capture As XElement = XElement.Load(local247CaptureXmlFileName)
          Dim captureList As IEnumerable

          ' Newer files list Program elements and older ones QItem elements; Program is used
          ' whenever at least one exists.
          If el247Capture.Elements.Where(Function(x) x.Name.LocalName.Equals("Program")).Count > 0 Then
            captureList = el247Capture.Elements(XName.Get("Program", ""))
          Else
            captureList = el247Capture.Elements(XName.Get("QItem", ""))
          End If
          For Each capture As XElement In captureList
            If Not String.IsNullOrEmpty(capture.@CaptureDirectory) Then
              ' Turns a local drive path into a share on the host by dropping the first three
              ' characters (drive letter, colon, backslash); for example "D:\Rec\Ch1" becomes "\\"
              ' + HostIP + "\Rec\Ch1". The value then stays in effect for later captures that lack
              ' the attribute.
              capturedPath = IO.Path.Combine("\\" & m_obletra.HostIP, capture.@CaptureDirectory.Substring(3))
            End If
            Dim recordedVID As String = IO.Path.Combine(capturedPath, capture.@FileName)

            Dim recordedVideo As EQTag
            ' If the host has no sub channel for this tuner yet, a new SubChannel is created with
            ' this capture as its first show, along with its channel icon and the tuner's live
            ' streaming settings. Otherwise the capture is appended to the SubChannel with the
            ' matching name, unless its path is already listed.
            If Not m_obletra.IsSubChannelFoundInChannelList2(CByte(i)) Then
              Log("Found a new sub channel - " + capture.@SubChannel)
              Dim showList As New List(Of EQTag)

              recordedVideo = New EQTag(CByte(i), recordedVID _
                                        , CLng(capture.@StartTime) _
                                        , CLng(capture.@StopTime) _
                                        , CLng(capture.@ActualStopTime) _
                                        , m_obletra)

              showList.Add(recordedVideo)
              Dim newSubChannel = New SubChannel(dvbtService, CByte(i), m_obletra, m_obletra.GetTunerConfigObject(CByte(i)).LiveStreamingMode)
              Dim subChannelTunerItem = New TunerComboBoxItem(newSubChannel.TunerFriendlyID, newSubChannel.TunerDVBService, m_obletra.CVCulture)
              subChannelTunerItem.LoadChannelIcon(Me)
              newSubChannel.DefaultImg = subChannelTunerItem.ChannelIcon
              newSubChannel.CapturedShowList = showList
              newSubChannel.CVLiveStreamingQuality = m_obletra.GetTunerConfigObject(CByte(i)).LiveStreamingQuality
              m_obletra.SubChannelList.Add(newSubChannel)
            Else
              Dim sc As SubChannel = m_obletra.GetSubChannelByName(CByte(i), CStr(capture.@SubChannel))
              If sc Is Nothing Then
                Log("SubChannel  object [" + CStr(capture.@SubChannel) + "] has a NULL reference.")
              Else
                If sc.CapturedShowList Is Nothing Then
                  Log(capture.@SubChannel + " has no recorded videos.")
                  ' Exit Sub leaves the whole method, so the remaining captures and tuners are not
                  ' read and the splash check at the end is skipped.
                  Exit Sub
                Else
                  If IsRecordedVideoInEditQueue(recordedVID, sc.CapturedShowList) = False Then
                    sc.CapturedShowList.Add(New EQTag(CByte(i), recordedVID, CLng(capture.@StartTime) _
                                                      , CLng(capture.@StopTime) _
                                                      , CLng(capture.@ActualStopTime) _
                                                      , m_obletra))
                  End If

                End If
              End If

            End If
            ' Each Edit child accepted by IsImporting becomes a transcode entry. Its EQTag reads
            ' the capture's StartTimeStamp and StopTimeStamp attributes, and all timestamps are
            ' .NET ticks.
            For Each svrShow In (From e In capture.Elements(XName.Get("Edit", "")) Where IsImporting(e) Select e)
              Dim eqTag As EQTag = New EQTag(CByte(i), recordedVID _
                                        , CLng(capture.@StartTimeStamp) _
                                        , CLng(capture.@StopTimeStamp) _
                                        , CLng(capture.@ActualStopTime) _
                                        , m_obletra)
              Dim tmpDate As New Date(CLng(svrShow.@StartTimeStamp))
              Dim cqTag As New TCQTag(CStr(svrShow.@Title) _
                                      , CStr(svrShow.<ProductYear>.Value) _
                                      , svrShow.<Rating>.Value _
                                      , CStr(svrShow.<Description>.Value) _
                                      , capture.@SubChannel & tmpDate.ToString("dd/MM/yyyy") _
                                      , CStr(svrShow.<SplitPoints>.Value) _
                                      , CStr(svrShow.<DesiredChapters>.Value) _
                                      , CLng(svrShow.@StartTimeStamp) _
                                      , CLng(svrShow.@StopTimeStamp) _
                                      , CStr(svrShow.<CustomerName>.Value) _
                                      , New List(Of String) _
                                      , svrShow.@ID _
                                      , CType(CInt(svrShow.<EditStatus>.Value), VideoEditingStatus) _
                                      , eqTag _
                                      , svrShow.<Error>.Value _
                                      , CShort(svrShow.<ShowSubmitIcon>.Value) _
                                      , CInt(svrShow.@Deleted) = 1 _
                                      , TCQTransCodeMode.Default)
              ' ChapterNames, CustomNames and VirtualChapters are built from the same chapter
              ' elements in document order, so index k in each array describes the same chapter.
              ' Boolean.Parse throws on a missing or non-boolean customNamed, which aborts this
              ' tuner through the outer catch.
              cqTag.ChapterNames = (From e In svrShow.Elements(XName.Get("chapters", "")).Elements(XName.Get("chapter", ""))
                        Select e.@caption).ToArray

              cqTag.CustomNames = (From e In svrShow.Elements(XName.Get("chapters", "")).Elements(XName.Get("chapter", ""))
                                                Select Boolean.Parse(e.@customNamed)).ToArray

              cqTag.VirtualChapters = (From e In svrShow.Elements(XName.Get("chapters", "")).Elements(XName.Get("chapter", ""))
                                       Select e.@virtualChapter).ToArray

              ' An empty TransCodeMode element falls back to the environment default.
              If Not String.IsNullOrEmpty(CStr(svrShow.<TransCodeMode>.Value)) Then
                cqTag.TransCodeMode = CType(CInt(svrShow.<TransCodeMode>.Value), TCQTransCodeMode)
              Else
                cqTag.TransCodeMode = Envt.DefaultTransCodeMode
              End If
              cqTag.TargetDirectory = CStr(svrShow.<TargetDirectory>.Value)

              Dim row = New Row
              row.Tag = cqTag
              ' Local IDs are negative, so Math.Min keeps the most negative one as the seed; with
              ' local IDs -3 and -7 the seed becomes -7.
              If CDbl(svrShow.@ID) < 0 Then
                ' It is a local show ID.
                largestLocalShowID = Math.Min(CLng(svrShow.@ID), largestLocalShowID)
              End If
              ' The cells are, in order: a blank cell, title, customer, status text, 0, and the
              ' Add to Library action, plus an error-icon cell only for error statuses.
              row.Cells.Add(New Cell(""))
              row.Cells.Add(New Cell(svrShow.@Title))
              row.Cells.Add(New Cell(CStr(svrShow.<CustomerName>.Value)))
              row.Cells.Add(New Cell(GetVideoStatusStr(CType(CInt(svrShow.<EditStatus>.Value), VideoEditingStatus))))
              row.Cells.Add(New Cell(0))
              row.Cells.Add(New Cell(GetActionStr(Actions.AddToLibrary)))
              If IsErrorStatus(CType(CInt(svrShow.<EditStatus>.Value), VideoEditingStatus)) Then
                Dim errStatusCell As New Cell("")
                AddIconToXPTblCell(errStatusCell, transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
                errStatusCell.ToolTipText = CStr(svrShow.<Error>.Value)
                row.Cells.Add(errStatusCell)
              End If

              ' A show found in a running state is written back as NotImported.
              If IsRunningStatus(cqTag.VideoEditStatus) Then
                WriteTranscodeStatus(cqTag, VideoEditingStatus.NotImported)
              End If
            Next
          Next


        Catch ex As Exception
          LogException(ex)
          exCount += 1
        End Try

      Next

      Log($"Current Local show seed = {largestLocalShowID}")

      ' The splash appears only when every valid tuner threw during XML processing; placeholder
      ' sub channels do not add to exCount.
      If exCount = m_obletra.GetValidChannelsNumber() Then
        CV247SpashForm.Instance().ShowSplash(String.Format("{0} detected an error to {1}{1} load TV channels on 24-7 device {2}.", "ElvaRia 24-7 Manager", vbCrLf, m_obletra.HostIP), 5000)
      End If


    Catch ex As Exception
      Log("Encountered an exception in GetRecordedVideoFiles" + vbNewLine + ex.ToString)
    End Try

  End Sub

  ''' <summary>
  ''' True for the four error states (import, import subtitle, transcode, rip subtitle), which
  ''' decide whether a row gets the error icon.
  ''' </summary>
  Private Function IsErrorStatus(ByVal status As VideoEditingStatus)
    Return status = VideoEditingStatus.ImportingError _
      OrElse status = VideoEditingStatus.ImportingSubtitleError _
      OrElse status = VideoEditingStatus.TranscodingError _
     OrElse status = VideoEditingStatus.RippingSubtitleError
  End Function

  ''' <summary>
  ''' Reloads the recorded shows of one sub channel from its tuner's local capture XML, replacing
  ''' the editing queue table contents.
  ''' </summary>
  Private Sub GetRecordedVideoFiles(ByVal sc As SubChannel)
    Try
      Dim capturedPath As String = ""
      If IsNothing(sc) Then
        Exit Sub
      End If
      ' The host is found again by IP in CV247HostList, not taken from sc.Host directly.
      Dim m_obletra = CV247HostList.Find(Function(value) value.HostIP = sc.Host.HostIP)
      ' Clearing the table and list first prevents duplicates when a channel is reloaded.
      editingQueueTable.TableModel.Rows.Clear()
      sc.CapturedShowList.Clear()
      If Not m_obletra.IsHardDriveAccessible(sc.TunerFriendlyID) Then
        MsgBox("ElvaRia 24-7 Manager detected that the hard drive used to record channel [" _
                 + sc.SubChannelName + "] is not accessible.", MsgBoxStyle.Exclamation, Me.Text)
        Exit Sub
      End If

      Dim local247CaptureXmlFileName = m_obletra.GetLocal247CaptureXmlFileName(sc.TunerFriendlyID)
      capturedPath = IO.Path.GetDirectoryName(m_obletra.Get247CaptureXmlFileName(sc.TunerFriendlyID)) + "\"

      If Not System.IO.File.Exists(local247CaptureXmlFileName) Then
        LnLog("Could not locate " + local247CaptureXmlFileName _
              + ", No recorded videos can be displayed on Tuner" + CStr(sc.TunerFriendlyID) + "!!!")
        MsgBox("ElvaRia 24-7 Manager could not find the " + local247CaptureXmlFileName _
              + " on the ElvaRia 24-7. " + vbNewLine + vbNewLine _
              + "Some possible reasons are:" + vbNewLine + vbNewLine _
              + "1. C:\TalmeNex folder on the 24-7 is not accessible." + vbNewLine _
              + "2. The ElvaRia 24-7 Manager and the 24-7 device are not in the same Workgroup or Domain." + vbNewLine _
              + "3. The 24-7 device is offline." + vbNewLine _
              + "4. A hard drive may have stopped working on the 24-7 device." + vbNewLine _
              + "5. An invalid registry: 'Name' value was presented on the ElvaRia 24-7 Manager machine." _
              , MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, Me.Text)
        Exit Sub
      End If

      Dim myMutex As Mutex
      Dim ownsMutex As Boolean = False
      Try
        ' There is one mutex per tuner, indexed by TunerFriendlyID - 1, guarding the local capture
        ' XML against concurrent access.
        myMutex = sc.Host.LocalCaptureFileMutexList.Item(sc.TunerFriendlyID - 1)
        Try
          ownsMutex = myMutex.WaitOne(Constants.WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT, False)
        Catch exMutex As Exception
          LogException(exMutex)
          ' An AbandonedMutexException still grants ownership to this thread, so it counts as
          ' acquired and is released in Finally.
          ownsMutex = TypeOf exMutex Is AbandonedMutexException
        End Try
        If Not ownsMutex Then
          Log("Could not obtain the capture file lock for " + local247CaptureXmlFileName)
          ' Exiting inside the Try still runs Finally, where ownsMutex is False, so nothing is
          ' released.
          Exit Sub
        End If

        Dim capturedFileXDoc As New XmlDocument
        capturedFileXDoc.Load(local247CaptureXmlFileName)

        ' Only top-level CapturedDVBT elements are processed, and each child is read by attribute
        ' position: 0 file name, 1 sub channel, 2 start ticks, 3 stop ticks, 4 actual stop, and 7
        ' capture directory when there are at least eight attributes. Reordering attributes in the
        ' file changes the meaning.
        Dim itr As System.Collections.IEnumerator = capturedFileXDoc.ChildNodes.GetEnumerator
        Dim nd As XmlNode = Nothing
        While itr.MoveNext
          nd = DirectCast(itr.Current, XmlNode)

          If nd.NodeType = XmlNodeType.Element And nd.Name.Equals("CapturedDVBT") Then
            'iterate through the CapturedDVBT node and re-populate to EditqueueTable and CapturedShowList
            Dim itr_CapturedDVBT = nd.ChildNodes.GetEnumerator
            While itr_CapturedDVBT.MoveNext
              Dim ndChild = DirectCast(itr_CapturedDVBT.Current, XmlNode)
              Dim iAtt As XmlAttributeCollection = ndChild.Attributes
              Dim nd_filename As XmlNode = iAtt.Item(0)
              Dim nd_subchannel As XmlNode = iAtt.Item(1)
              Dim nd_startime As XmlNode = iAtt.Item(2)
              Dim rvStartDate As New Date(Convert.ToInt64(nd_startime.Value))
              Dim nd_stopTime As XmlNode = iAtt.Item(3)
              Dim rvStopDate As New Date(Convert.ToInt64(nd_stopTime.Value))
              Dim rvActualStopTime As Long = 0
              ' A non-numeric actual stop time leaves it at 0.
              Try
                rvActualStopTime = CLng(iAtt.Item(4).Value)
              Catch ex As InvalidCastException
              End Try

              ' Entries belonging to other sub channels on the same tuner are skipped.
              If sc.SubChannelName.Equals(nd_subchannel.Value) Then
                If sc Is Nothing Then
                  Log("SubChannel object [" + nd_subchannel.Value + "] has a NULL reference.")
                  Exit Sub
                End If
                If sc.CapturedShowList Is Nothing Then
                  Log(nd_subchannel.Value + " has no recorded videos.")
                  Exit Sub
                Else

                  Try
                    If iAtt.Count >= 8 Then
                      Dim ndCaptureDir As XmlNode = iAtt.Item(7)
                      If Not String.IsNullOrEmpty(ndCaptureDir.Value) Then
                        ' This applies the same drive-letter-to-share conversion as the host-wide
                        ' overload, and the result also carries over to later entries.
                        capturedPath = System.IO.Path.Combine("\\" & m_obletra.HostIP, ndCaptureDir.Value.Substring(3))
                      End If
                    End If
                  Catch ex As InvalidCastException
                  End Try

                  ' An entry is added only if its full path is not already listed and the file
                  ' exists on the share; each added entry also gets a row in the editing queue
                  ' table.
                  If IsRecordedVideoInEditQueue(IO.Path.Combine(capturedPath, nd_filename.Value), sc.CapturedShowList) = False Then
                    If System.IO.File.Exists(IO.Path.Combine(capturedPath, nd_filename.Value)) Then
                      Dim eqt As New EQTag(sc.TunerFriendlyID, IO.Path.Combine(capturedPath, nd_filename.Value), rvStartDate.Ticks, rvStopDate.Ticks, rvActualStopTime, m_obletra)
                      sc.CapturedShowList.Add(eqt)
                      AddRowToEditQueueTable(eqt)

                    End If
                  End If

                End If
              End If

            End While

          End If

        End While

      Catch ex As Exception
        Log(ex.ToString)
        Exit Sub
      Finally
        ' The mutex is released only when it was acquired; the Finally block also runs on the Exit
        ' Sub calls inside the Try.
        If Not IsNothing(myMutex) AndAlso ownsMutex Then
          myMutex.ReleaseMutex()
        End If
      End Try


      ' When rows exist, the first row's cells 0 to 3 are selected, the focus cell is set to
      ' (0,0), and the per-show transcode table is rebuilt for that row's EQTag.
      If editingQueueTable.TableModel.Rows.Count >= 1 Then
        Me.editingQueueTable.Focus()
        Me.editingQueueTable.TableModel.Selections.SelectCells(0, 0, 0, 3)
        Me.editingQueueTable.TableModel.Selections.SelectCell(0, 0)
        Dim row As Row = Me.editingQueueTable.TableModel.Rows.Item(0)
        If IsNothing(row) Then
          Exit Sub
        End If
        RebuildTranscodeQueueForAShowTable(DirectCast(row.Tag, EQTag))

      End If

    Catch ex As Exception
      Log("Encountered an exception in GetRecordedVideoFiles." + vbNewLine + ex.ToString)
    End Try

  End Sub


  'Return the TT row with rowID from the transcodeQueueForAShowTable table. 
  Friend Function GetRowFromTranscodeQueueForAShowTable(ByVal RowID As String) As Row
    ' A linear scan comparing TCQTag.ID with RowID returns the first match, or Nothing. A Tag that
    ' is not a TCQTag throws, and the exception is logged.
    Try
      For Each row As Row In Me.transcodeQueueForAShowTable.TableModel.Rows
        If CType(row.Tag, TCQTag).ID = RowID Then
          Return row
        End If
      Next
    Catch ex As Exception
      Log(ex.ToString)
    End Try
    Return Nothing
  End Function

  'Return the TT row with rowID from the transcodeQueueForShowsTable table. 
  Friend Function GetRowFromTranscodeQueueForShowsTable(ByVal RowID As String) As Row
    ' This scans transcodeQueueForShowsTable in the same way as the previous function.
    Try
      For Each row As Row In Me.transcodeQueueForShowsTable.TableModel.Rows
        If CType(row.Tag, TCQTag).ID = RowID Then
          Return row
        End If
      Next
      Return Nothing
    Catch ex As Exception
      Log(ex.ToString)
    End Try

  End Function
  Private Function GetRowFromTranscodeQueueForShowsList(ByVal RowID As String) As Row
    Try
      ' Iteration holds the list's SyncRoot lock, so other code locking the same root cannot
      ' change convertQueueList mid-scan. Returning from inside SyncLock releases the lock.
      SyncLock (Me.convertQueueList.SyncRoot)
        For Each row As Row In Me.convertQueueList
          If CType(row.Tag, TCQTag).ID = RowID Then
            Return row
          End If
        Next
      End SyncLock
    Catch ex As Exception
      Log(ex.ToString)
    End Try
    Return Nothing
  End Function

End Class
