' Rebuilds the main form's two transcode-queue tables, restores a corrupted XML file from its
' backup, connects to capture hosts over network shares, saves their logon principals, and sets up
' paths and log files. RebuildTranscodeQueueForAShowTable reads a per-tuner capture XML file while
' holding a per-tuner mutex, and turns each tag of the selected file into a TCQTag row. The shows
' table is refilled from convertQueueList under its SyncRoot, which is the same lock
' RemoveRowFromTranscodeQueueForShowsList takes. TryConnect247Devices fills empty slots of
' CV247HostList through AddTo247ConnectedList, then hands the logon controls to
' PersistPrincipalsFile, which drops principals that no connected host matches. SetPathParams sets
' sourceVideoFilePath, which the queue rebuild puts in front of every video file name it builds.
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.DVRUtility
Imports XPTable.Events
Imports System.Data.SqlClient
Imports System.Threading
Imports CaptureAndConvert.Utilities

Imports System.Runtime.Serialization.Formatters.Binary
Imports ElvaRia.Components.Core.Utility
Imports CaptureAndConvert.Objects.XMLTag
Imports System.ComponentModel
Imports System.CodeDom
Imports ElvaRia.Components.Core.LogHandler


Partial Public Class MainForm
	Inherits Form
	Implements System.IServiceProvider



#Region "Utilities"

    ''' <summary>
    ''' Shows only the tags that belong to the selected editing-queue row. A Nothing row clears the
    ''' table before any file or mutex is touched. Otherwise the table is cleared only after the
    ''' whole XML has been parsed, so any exception during parsing is logged and the rows already
    ''' shown stay as they were.
    ''' </summary>
    Private Sub RebuildTranscodeQueueForAShowTable(ByVal selectedEditQueueRowTag As EQTag)
        Dim errInfo As String
        Dim captureFileMutex As Mutex
        Dim mutexOwned As Boolean = False
        Try
            'Clear transcodeQueueForAShow table so that every time there is only one RTC tag for an editing queue
            If IsNothing(selectedEditQueueRowTag) Then
                transcodeQueueForAShowTable.TableModel.Rows.Clear()
                Return
            End If

            ' errInfo holds the capture XML file name. It is reused in the log message when the
            ' lock cannot be taken.
            errInfo = selectedEditQueueRowTag.OBLETRA.GetLocal247CaptureXmlFileName(selectedEditQueueRowTag.TunerFriendlyID)

            ' Tuner IDs are 1-based and the mutex list is 0-based, so tuner 1 uses slot 0.
            captureFileMutex = selectedEditQueueRowTag.OBLETRA.LocalCaptureFileMutexList(selectedEditQueueRowTag.TunerFriendlyID - 1)
            Try
                ' A timed wait keeps the UI thread from blocking forever while another holder
                ' writes the capture file.
                mutexOwned = captureFileMutex.WaitOne(Constants.WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT, False)
            Catch ex As AbandonedMutexException
                ' An abandoned mutex still passes ownership to this thread, so the file is read
                ' anyway and the mutex is released in Finally.
                mutexOwned = True
                LogException(ex)
            Catch ex As Exception
                ' Any other wait failure leaves mutexOwned False, so the method returns at the
                ' next check without loading the file.
                LogException(ex)
            End Try
            If Not mutexOwned Then
                Log("Could not lock the capture file " + errInfo)
                Return
            End If

            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.Load(errInfo)
            Dim chapterNodes As Xml.XmlNodeList

            'Starting of finding the RTC tag for the EQ tag.
            Dim node1Enumerator As System.Collections.IEnumerator = xmlDoc.ChildNodes.GetEnumerator
            Dim node1 As Xml.XmlNode = Nothing
            Dim rtcTagList = New ArrayList
            While node1Enumerator.MoveNext
                node1 = CType(node1Enumerator.Current, Xml.XmlNode)
                ' Only the first CapturedDVBT element is processed. The Exit While further down
                ' stops the scan after it, even when no file inside it matched.
                If (node1.NodeType = Xml.XmlNodeType.Element And node1.Name.Equals("CapturedDVBT")) Then
                    Dim enumerator11 As System.Collections.IEnumerator = node1.ChildNodes.GetEnumerator
                    Dim node3 As Xml.XmlNode = Nothing
                    While enumerator11.MoveNext
                        node3 = CType(enumerator11.Current, Xml.XmlNode)
                        Dim fileAttributes As Xml.XmlAttributeCollection = node3.Attributes
                        ' Attributes are read by position, not by name: slot 0 is the file name
                        ' and slot 1 is the sub channel. An element with fewer attributes throws,
                        ' and the exception ends the whole rebuild.
                        Dim sourceFileNameAtt As Xml.XmlAttribute = CType(fileAttributes.Item(0), Xml.XmlAttribute)
                        Dim dummy1 As Boolean = sourceFileNameAtt.Name.Equals("FileName")
                        Dim subChannelAt As Xml.XmlAttribute = CType(fileAttributes.Item(1), Xml.XmlAttribute)
                        Dim subChannel As String = ""
                        If subChannelAt.Name.Equals("SubChannel") Then
                            subChannel = subChannelAt.Value
                        End If
                        ' Only the file name part is compared, so entries whose paths differ only
                        ' in their folder match the same editing-queue row.
                        If IO.Path.GetFileName(sourceFileNameAtt.Value).Equals(IO.Path.GetFileName(selectedEditQueueRowTag.FileName)) Then
                            Dim enumerator15 As System.Collections.IEnumerator = node3.ChildNodes.GetEnumerator
                            Dim node4 As Xml.XmlNode = Nothing
                            While enumerator15.MoveNext
                                node4 = CType(enumerator15.Current, Xml.XmlNode)
                                Dim tagAttributes As Xml.XmlAttributeCollection = node4.Attributes
                                Dim UniqIDAtt As Xml.XmlAttribute = CType(tagAttributes.Item(0), Xml.XmlAttribute)
                                Dim dummy2 As Boolean = UniqIDAtt.Name.Equals("ID")
                                Dim titleAt As Xml.XmlAttribute = CType(tagAttributes.Item(1), Xml.XmlAttribute)
                                Dim dummy3 As Boolean = titleAt.Name.Equals("Title")
                                ' Slots 2 and 3 hold DateTime tick counts, not formatted dates.
                                ' The ticks are passed on unchanged to TCQTag through
                                ' recordStartTime.Ticks.
                                Dim recordStartTimeBinaryTicks As Long = Convert.ToInt64(CType(tagAttributes.Item(2), Xml.XmlAttribute).Value)
                                Dim recordStartTime As Date = New DateTime(recordStartTimeBinaryTicks)
                                Dim recordEndTimeBinaryTicks As Long = Convert.ToInt64(CType(tagAttributes.Item(3), Xml.XmlAttribute).Value)
                                Dim recordEndTime As Date = New DateTime(recordEndTimeBinaryTicks)
                                Dim earlyEndRec As Boolean = False
                                Try
                                    ' The early-end flag sits in slot 7 and counts only when its
                                    ' trimmed text is exactly "1". Older tags with fewer
                                    ' attributes, or a read failure, leave it False.
                                    If tagAttributes.Count >= 8 Then
                                        If tagAttributes.Item(7).InnerText.Trim.Equals("1") Then
                                            earlyEndRec = True
                                        End If
                                    End If
                                Catch ex As Exception
                                    earlyEndRec = False
                                End Try
                                Dim enumerator16 As System.Collections.IEnumerator = node4.ChildNodes.GetEnumerator
                                Dim node5 As Xml.XmlNode

                                Dim splitPoints As String = Nothing
                                Dim desiredChapters As String = Nothing
                                Dim productYear As String = Nothing
                                Dim rating As String = Nothing
                                Dim description As String = Nothing
                                Dim customerName As String = Nothing
                                Dim editStatus As String = Nothing
                                Dim exceptions As String = Nothing
                                Dim importFiles As String = Nothing
                                Dim showSubmitIcon As Short = 0
                                Dim chapterNames() As String = Nothing
                                Dim isCustomChapters() As Boolean = Nothing
                                Dim virtualChapterNames() As String = Nothing
                                ' Child elements are matched by name. If a name repeats, the last
                                ' one wins, and any missing element leaves its value Nothing.
                                While enumerator16.MoveNext
                                    node5 = CType(enumerator16.Current, Xml.XmlNode)
                                    If node5.Name.Equals("SplitPoints") Then
                                        splitPoints = node5.InnerText
                                    ElseIf node5.Name.Equals("DesiredChapters") Then
                                        desiredChapters = node5.InnerText
                                    ElseIf node5.Name.Equals("ProductYear") Then
                                        productYear = node5.InnerText
                                    ElseIf node5.Name.Equals("Rating") Then
                                        rating = node5.InnerText
                                    ElseIf node5.Name.Equals("Description") Then
                                        description = node5.InnerText
                                    ElseIf node5.Name.Equals("CustomerName") Then
                                        customerName = node5.InnerText
                                    ElseIf node5.Name.Equals("EditStatus") Then
                                        editStatus = node5.InnerText
                                    ElseIf node5.Name.Equals("Error") Then
                                        exceptions = node5.InnerText
                                    ElseIf node5.Name.Equals("ImportFiles") Then
                                        importFiles = node5.InnerText
                                    ElseIf node5.Name.Equals("ShowSubmitIcon") Then
                                        Try
                                            ' Text that is not a valid Short, such as an empty
                                            ' element, falls back to 0.
                                            showSubmitIcon = CShort(node5.InnerText)
                                        Catch ex As Exception
                                            showSubmitIcon = 0
                                        End Try
                                    ElseIf node5.Name = "chapters" Then
                                        ' The three chapter arrays are parallel and share one
                                        ' index. Boolean.Parse throws on a missing or non-boolean
                                        ' customNamed attribute, and that exception ends the
                                        ' rebuild in the outer Catch.
                                        chapterNodes = node5.SelectNodes("chapter")
                                        If chapterNodes.Count > 0 Then
                                            ReDim chapterNames(chapterNodes.Count - 1)
                                            ReDim isCustomChapters(chapterNodes.Count - 1)
                                            ReDim virtualChapterNames(chapterNodes.Count - 1)
                                            For chapterIndex As Integer = 0 To chapterNodes.Count - 1
                                                chapterNames(chapterIndex) = CType(chapterNodes(chapterIndex), Xml.XmlElement).GetAttribute("caption")
                                                isCustomChapters(chapterIndex) = Boolean.Parse(CType(chapterNodes(chapterIndex), Xml.XmlElement).GetAttribute("customNamed"))
                                                virtualChapterNames(chapterIndex) = CType(chapterNodes(chapterIndex), Xml.XmlElement).GetAttribute("virtualChapter")
                                            Next
                                        End If
                                    End If
                                End While
                                Dim transcodeQueueTag As TCQTag

                                Dim importFilePath As List(Of String) = New List(Of String)

                                Try
                                    If Not IsNothing(importFiles) Then
                                        If Not importFiles.Equals(String.Empty) Then
                                            ' Import names are comma-separated and get the source
                                            ' path in front and ".avi" at the end. For example,
                                            ' "a, b" becomes sourceVideoFilePath + "a.avi" and
                                            ' sourceVideoFilePath + "b.avi". A failure clears the
                                            ' list, so the chapter-based names below are used
                                            ' instead.
                                            Dim files() As String = importFiles.Split(CChar(","))
                                            For Each file As String In files
                                                importFilePath.Add(Me.sourceVideoFilePath + file.Trim + ".avi")
                                            Next
                                        End If
                                    End If
                                Catch ex As Exception
                                    importFilePath.Clear()
                                End Try
                                ' Chapter-based names are built only when there are no import
                                ' files. desiredChapters must then be present, because Split on
                                ' Nothing throws into the outer Catch.
                                If importFilePath.Count = 0 Then
                                    Dim chaptersSequenceNumbers() As String = desiredChapters.Split(CChar("-"))
                                    ' Names are built from the source file's base name. For
                                    ' example, "show.ts" with chapters "1-1" gives "show-2.avi"
                                    ' and "show-3.avi".
                                    Dim sourceFileNameWithoutSuffix = IO.Path.GetFileNameWithoutExtension(sourceFileNameAtt.Value)
                                    Dim number As Integer = 1
                                    Dim numberStart As Boolean = False
                                    For Each chapter As String In chaptersSequenceNumbers
                                        ' A chapter flag becomes a Boolean through the implicit
                                        ' String conversion, so "0" and "1" (or "False" and
                                        ' "True") are accepted. Numbering starts at the first
                                        ' selected chapter: "0-1-1-0-1" yields suffixes -2, -3 and
                                        ' -5. Empty pieces are skipped, as in TCQTag.
                                        If Not chapter.Equals("") AndAlso chapter Then
                                            numberStart = True
                                            importFilePath.Add(Me.sourceVideoFilePath + sourceFileNameWithoutSuffix + "-" + (number + 1).ToString + ".avi")
                                        End If
                                        If numberStart Then
                                            number = number + 1
                                        End If
                                    Next
                                End If

                                ' editStatus is converted from its text to VideoEditingStatus. The
                                ' selected editing-queue tag is passed along so each transcode row
                                ' keeps a link to its parent.
                                transcodeQueueTag = New TCQTag(titleAt.Value, productYear, rating, description, subChannel, _
                                                                splitPoints, desiredChapters, recordStartTime.Ticks, recordEndTime.Ticks, customerName, _
                                                                importFilePath, UniqIDAtt.Value, CType(editStatus, VideoEditingStatus), selectedEditQueueRowTag, exceptions, showSubmitIcon, earlyEndRec, TCQTransCodeMode.Default)
                                transcodeQueueTag.ChapterNames = chapterNames
                                transcodeQueueTag.CustomNames = isCustomChapters
                                transcodeQueueTag.VirtualChapters = virtualChapterNames

                                rtcTagList.Add(transcodeQueueTag)
                            End While
                        End If
                    End While

                    Exit While
                End If
            End While

            ' The row list is turned into a typed array first, and the table is cleared only now,
            ' after parsing has finished.
            Dim rtcTagArray() As TCQTag = CType(rtcTagList.ToArray(GetType(TCQTag)), TCQTag())
            transcodeQueueForAShowTable.TableModel.Rows.Clear()
            For Each rtcTag As TCQTag In rtcTagArray
                AddRowToTranscodeQueueForAShowTable(rtcTag)
            Next

            Return
        Catch ex As Exception
            Log("Encountered an exception in RebuildTranscodeQueueForAShowTable" + vbNewLine + ex.ToString)
            Return
        Finally
            ' The mutex is released only when this call acquired it. captureFileMutex is still
            ' Nothing if the method returned on the Nothing tag or failed before reaching the
            ' mutex.
            If Not IsNothing(captureFileMutex) AndAlso mutexOwned Then
                captureFileMutex.ReleaseMutex()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the shows table from convertQueueList, which holds the row objects themselves.
    ''' Nothing entries are skipped.
    ''' </summary>
    Private Sub RebuildTranscodeQueueForShowsTable()
        Try
            transcodeQueueForShowsTable.TableModel.Rows.Clear()
            ' Layout is suspended while rows are added, then resumed and invalidated so the table
            ' is redrawn once at the end.
            transcodeQueueForShowsTable.SuspendLayout()
            If convertQueueList.Count > 0 Then
                ' The list is locked on its SyncRoot so that
                ' RemoveRowFromTranscodeQueueForShowsList cannot change it during the enumeration.
                SyncLock convertQueueList.SyncRoot
                    For Each row As XPTable.Models.Row In convertQueueList
                        If Not IsNothing(row) Then
                            AddRowToTranscodeQueueForShowsTable(row)
                        End If
                    Next
                End SyncLock
            End If
            transcodeQueueForShowsTable.ResumeLayout()
            transcodeQueueForShowsTable.Invalidate()

        Catch ex As Exception
            ' Layout is resumed on failure too, so the table is not left suspended.
            transcodeQueueForShowsTable.ResumeLayout()
            Log("Encountered an exception in RebuildTranscodeQueueForShowsTable" + vbNewLine + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes from convertQueueList the first row whose TCQTag ID equals rowID. It does not touch
    ''' the displayed table, so RebuildTranscodeQueueForShowsTable must run afterwards for the
    ''' change to show.
    ''' </summary>
    Private Sub RemoveRowFromTranscodeQueueForShowsList(ByVal rowID As String)
        Try
            If IsNothing(rowID) Then Return
            SyncLock convertQueueList.SyncRoot
                For Each row As XPTable.Models.Row In convertQueueList
                    ' A Nothing row or a Nothing tag throws here. The exception is logged and the
                    ' search ends.
                    If CType(row.Tag, TCQTag).ID = rowID Then
                        convertQueueList.Remove(row)
                        ' Returning straight after Remove matters, because continuing the For Each
                        ' over a changed list would throw on the next step.
                        Return
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            Log("Encountered an exception in RemoveRowFromTranscodeQueueForShowsList" + vbNewLine + ex.ToString)
            Return
        End Try
    End Sub

#End Region

#Region "DVR Managment - Helper methods"

    ''' <summary>
    ''' Restore the file with the backup one, if one of them is corrupted
    ''' </summary>
    Private Function RestoreFile(ByVal orgFile As String) As Boolean
        Try
            Log(orgFile & " seems corrupted. Restore it with its backup file.")
            ' The backup always lives next to the original and ends in "_bak.xml". For example,
            ' "C:\x\cap.xml" is backed up as "C:\x\cap_bak.xml".
            Dim bakFile As String = IO.Path.GetDirectoryName(orgFile) & "\" & IO.Path.GetFileNameWithoutExtension(orgFile) & "_bak.xml"
            If IO.File.Exists(bakFile) Then
                If IO.File.Exists(orgFile) Then
                    Dim fi As New System.IO.FileInfo(orgFile)
                    ' Setting the attributes to Archive alone clears ReadOnly, so the delete
                    ' succeeds.
                    fi.Attributes = IO.FileAttributes.Archive
                    fi.Delete()
                End If
                'Copy the backup file to the original one
                Dim bakFi As New System.IO.FileInfo(bakFile)
                bakFi.Attributes = IO.FileAttributes.Archive
                ' CopyTo does not overwrite, which is why the original was deleted first.
                bakFi.CopyTo(orgFile)
                MessageBox.Show("ElvaRia 24-7 Manager restored a corrupted xml file.")
                Log("ElvaRia 24-7 Manager restored a corrupted xml file " & bakFile & "at ." & Now.ToLongTimeString)
            Else
                ' False means no backup exists. Every other path returns True, including one where
                ' an exception was caught and logged.
                Return False
            End If
        Catch ex As Exception
            Log("Encountered an exception while resorting corrupted xml file - " & orgFile & vbNewLine & ex.ToString)
        End Try
        Return True
    End Function

#End Region

#Region "General  - General Methods"

    ''' <summary>
    ''' Shows the logon dialog again and again until at least one host slot is filled or the dialog
    ''' is closed without OK. After that, the principals are saved unless the result was Cancel.
    ''' </summary>
    Private Sub TryConnect247Devices()
        LnLog("TryConnect247Devices...")
        Dim logonForm As New CV247LogonForm2()
        Dim succeed As Boolean = False
        Dim mayRepeat As Boolean = True
        Dim userCancelled As Boolean = False
        Dim dr As DialogResult
        Dim removeHostList As List(Of Integer)
        Do
            dr = logonForm.ShowDialog
            If dr <> Windows.Forms.DialogResult.OK Then
                mayRepeat = False
                ' Only Cancel counts as a user cancel. Any other non-OK result still leads to the
                ' principals being saved.
                If dr = Windows.Forms.DialogResult.Cancel Then
                    userCancelled = True
                End If
                Exit Do
            End If
            For Each cv247LogonControl As CV247LogonControl In logonForm.CV247LogonControList
                succeed = False
                Try
                    Dim uIp As String = cv247LogonControl.Server
                    ' Servers that already have a matching entry in CV247HostList are skipped, so
                    ' connecting again does not open duplicate shares.
                    If IsNothing(Me.CV247HostList.Find(AddressOf New UserIP(cv247LogonControl.Server).IsMatch)) Then
                        Dim errInfo As String = String.Empty
                        UpdateDVRLoadScreenMsg(String.Format("{0} is connecting to {1}", "ElvaRia 24-7 Manager", uIp), 2000, "Please wait...")
                        ' DoEvents lets the load screen repaint the new message before the network
                        ' call, which can block for a while.
                        Application.DoEvents()
                        'try out connection on the server.
                        Dim uNCSvr As String = "\\" & uIp & "\TalmeNex"
                        Try
                            ' If the share can already be reached, it counts as a success and no
                            ' credentials are sent.
                            If Not SafeDirectoryExists(uNCSvr) Then
                                succeed = Win32.WNet.AddConnection(Me, uNCSvr, cv247LogonControl.User, cv247LogonControl.Password, False, errInfo)
                            Else
                                succeed = True
                            End If
                        Catch ex As Exception
                            succeed = False
                            errInfo = ex.Message
                        End Try
                        If succeed = False Then
                            ' The error text is shown on that server's logon control, so the next
                            ' dialog pass shows why it failed.
                            cv247LogonControl.Message = errInfo
                            UpdateDVRLoadScreenMsg(String.Format("{0} is connecting to {1}", "ElvaRia 24-7 Manager", uIp), 3000, errInfo)
                        Else
                            AddTo247ConnectedList(cv247LogonControl.Server)
                            cv247LogonControl.SavePrincipals()
                        End If
                    End If
                Catch ex As Exception
                    LogException(ex)
                End Try
            Next
            ' Slots still Nothing are the ones that were not filled. Their indexes are collected
            ' in ascending order.
            removeHostList = New List(Of Integer)
            For i As Integer = 0 To Me.CV247HostList.Count - 1 Step 1
                If IsNothing(Me.CV247HostList.Item(i)) Then
                    removeHostList.Add(i)
                End If
            Next
            ' If fewer slots are empty than exist, at least one host connected. The empty slots
            ' are then removed from the highest index down, so earlier indexes stay valid. For
            ' example, [host, Nothing, Nothing] removes slot 2 and then slot 1. If every slot is
            ' still empty, the dialog is shown again.
            If removeHostList.Count < Me.CV247HostList.Count Then
                For i As Integer = removeHostList.Count - 1 To 0 Step -1
                    Me.CV247HostList.RemoveAt(removeHostList(i))
                Next
                mayRepeat = False
            End If
        Loop While mayRepeat
        If Not userCancelled Then
            PersistPrincipalsFile(logonForm.CV247LogonControList)
        End If
        logonForm.Dispose()
    End Sub

    ''' <summary>
    ''' Rewrites the principals file next to the executable, named like "Mgr.exe.principals". It
    ''' does nothing if that file does not already exist. Duplicate servers are removed from the
    ''' list passed in, so the caller's list changes as well.
    ''' </summary>
    Private Sub PersistPrincipalsFile(ByVal logonControlList As List(Of CV247LogonControl))
        Dim dirtyFlag As Boolean = False
        Dim handledPrincipalList As New List(Of Xml.XmlNode)
        Dim PrincipalsDoc As New Xml.XmlDocument
        Dim filePath As String = Application.ExecutablePath & ".principals"
        Dim toHandleNodeList As List(Of CV247LogonControl)
        If IO.File.Exists(filePath) Then
            PrincipalsDoc.Load(filePath)
            ' RemoveAll drops all principal elements and the root's attributes, so the file is
            ' rebuilt completely from the controls.
            PrincipalsDoc.DocumentElement.RemoveAll()
            toHandleNodeList = New List(Of CV247LogonControl)
            For i As Integer = 0 To logonControlList.Count - 1 Step 1
                If (i + 1) < logonControlList.Count Then
                    ' For each control, later controls with the same server are collected. For
                    ' servers [A, A, A], pass 0 collects items 1 and 2 and pass 1 collects item 2
                    ' again. The second Remove of item 2 finds nothing, so only the first A is
                    ' kept.
                    toHandleNodeList.AddRange(logonControlList.GetRange(i + 1, logonControlList.Count - 1 - i).FindAll(AddressOf New LogonControlServerName(logonControlList(i).Server).IsMatch))
                End If
            Next
            For Each cv247LogonControl As CV247LogonControl In toHandleNodeList
                logonControlList.Remove(cv247LogonControl)
            Next
            For Each control As CV247LogonControl In logonControlList
                Dim principalNode As Xml.XmlElement = PrincipalsDoc.CreateElement("principal")
                principalNode.SetAttribute("server", control.Server)
                ' The id is the server name in lower case, while the server attribute keeps the
                ' case the user typed.
                principalNode.SetAttribute("id", control.Server.ToLower)
                PrincipalsDoc.DocumentElement.AppendChild(principalNode)
                ' User and password are written only when saving the login was ticked, and the
                ' password is stored through the control's Encrpt.
                If control.saveLoginCheckBox.Checked Then
                    principalNode.SetAttribute("user", control.User)
                    principalNode.SetAttribute("password", control.Encrpt(control.Password))
                End If
                principalNode.SetAttribute("authentication", True.ToString())
                ' This is overwritten on every pass, so "last" ends up holding the final control's
                ' server.
                PrincipalsDoc.DocumentElement.SetAttribute("last", control.Server.ToLower)
                dirtyFlag = True
            Next
            If Not PrincipalsDoc Is Nothing Then
                For Each principalNode As Xml.XmlNode In PrincipalsDoc.DocumentElement.SelectNodes("principal")
                    '#### handle removed node - START
                    If IsNothing(CV247HostList.Find(AddressOf New UserIP(principalNode).IsMatch)) Then
                        handledPrincipalList.Add(principalNode)
                    End If
                    '#### handle removed node - END
                Next
                For Each nodeItem As Xml.XmlNode In handledPrincipalList
                    nodeItem.ParentNode.RemoveChild(nodeItem)
                    dirtyFlag = True
                Next
                If dirtyFlag Then
                    PrincipalsDoc.Save(filePath)
                    ' A file left with no principals is deleted instead of being kept empty.
                    If PrincipalsDoc.DocumentElement.SelectNodes("principal").Count = 0 Then
                        IO.File.Delete(filePath)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts a new CV247Host into the first Nothing slot of CV247HostList. If no slot is empty, the
    ''' host is not recorded, so the list has to be pre-filled with Nothing slots.
    ''' </summary>
    Private Sub AddTo247ConnectedList(ByVal hostIP As String)
        Dim index As Short = -1
        For i As Integer = 0 To Me.CV247HostList.Count - 1 Step 1
            If IsNothing(Me.CV247HostList.Item(i)) Then
                index = CShort(i)
                Exit For
            End If
        Next
        If index > -1 Then
            Me.CV247HostList.Item(index) = New CV247Host()
            Me.CV247HostList.Item(index).HostIP = hostIP
        End If
    End Sub

    ''' <summary>
    ''' Any exception is treated as a missing directory, so callers get False rather than a thrown
    ''' exception.
    ''' </summary>
    Private Function SafeDirectoryExists(ByVal path As String) As Boolean
        Dim exists As Boolean = False
        Try
            exists = IO.Directory.Exists(path)
        Catch ex As Exception
        End Try
        Return exists
    End Function

    ''' <summary>
    ''' Gets the host ready for use: sets up its log file, normalises its HostIP and prepares the
    ''' source video folder. Failures are logged and rethrown, so True is the only value ever
    ''' returned.
    ''' </summary>
    Private Function SetPathParams(ByRef m_247 As CV247Host) As Boolean
        Try
            RedirectLogging(m_247)

            If m_247.HostIP.StartsWith("\\") Then
                ' A leading "\\" is stripped, so "\\host" becomes "host". Later code can then add
                ' its own UNC prefix.
                m_247.HostIP = m_247.HostIP.Remove(0, 2)
            End If

            sourceVideoFilePath = CConfig.TalmeNex.SourceVideoPath
            If sourceVideoFilePath = "" Then
                ' An empty configured path falls back to a subfolder of the user's temp folder.
                sourceVideoFilePath = IO.Path.GetTempPath + "ElvaRia\247\"
                Log("Registry key: 'ConversionFilePath' is empty, default to:".PadRight(Constants.LOG_FILE_PADDING, CChar(" ")) + sourceVideoFilePath)
            Else
                Log("Registry key: 'ConversionFilePath':".PadRight(Constants.LOG_FILE_PADDING, CChar(" ")) + sourceVideoFilePath)
            End If
            ' A trailing backslash is needed because file names are added to this path directly,
            ' without Path.Combine.
            If Not sourceVideoFilePath.EndsWith("\") Then
                sourceVideoFilePath = sourceVideoFilePath.Insert(sourceVideoFilePath.Length, "\")
            End If

            ' A new folder is created empty. An existing folder is cleaned of temporary files
            ' instead.
            If Not IO.Directory.Exists(sourceVideoFilePath) Then
                IO.Directory.CreateDirectory(sourceVideoFilePath)
            Else
                CleanUpTemporaryFiles()
            End If

            isDebugOn = CConfig.TalmeNex.Debug
            m_247.SetRecordedVideoPath()

        Catch ex As Exception
            Log("Encountered an exception in SetPathParams" + vbNewLine + ex.ToString)
            Throw ex
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Splits on a delimiter of any length. Empty pieces between delimiters are kept, but a
    ''' trailing empty piece is dropped. For example, "::" on "a::::b::" gives "a", "", "b". On an
    ''' exception, the error is logged and Nothing is returned.
    ''' </summary>
    Private Function SplitStringByStrDel(ByVal del As String, ByVal srcStr As String) As String()
        Try
            Dim arrLst As New ArrayList
            Dim indexOfel As Integer = srcStr.IndexOf(del, 0)
            While (indexOfel = -1) <> True
                arrLst.Add(srcStr.Substring(0, indexOfel))
                srcStr = srcStr.Remove(0, indexOfel + del.Length)
                indexOfel = srcStr.IndexOf(del, 0)
            End While
            ' This adds the text after the last delimiter, or the whole string if no delimiter was
            ' found.
            If Not String.IsNullOrEmpty(srcStr) Then
                arrLst.Add(srcStr)
            End If
            Return CType(arrLst.ToArray(GetType(String)), String())
        Catch ex As Exception
            Log("Encountered an exception in SplitStringByStrDel" + vbNewLine + ex.ToString)
            Return Nothing
        End Try
    End Function

    Private Sub StartupLogging()
        Try
            ' The startup log file name is the log folder, a fixed prefix and a yyMMddhhmmss
            ' timestamp. Any failure is ignored and leaves LogWriter unchanged.
            _startupLogFile = String.Format("{0}NorvoTixLog{1}.txt", GetLogDirectory, DateTime.Now.ToString("yyMMddhhmmss"))
            Me.LogWriter = Logger.CreateANewLogFileAndAddToTraceListener(_startupLogFile)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RedirectLogging(ByVal server As CV247Host)
        Try
            ' Each host gets its own log file named after its HostIP. The listener is stored on
            ' the host, and any failure leaves the host's writer unchanged.
            Dim _newLogWriter As System.Diagnostics.TextWriterTraceListener = Logger.CreateANewLogFileAndAddToTraceListener(String.Format("{0}NorvoTixLog{1}.txt", GetLogDirectory, server.HostIP))
            server.LogWriter = _newLogWriter
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Logs subfolder under the application base directory, creating it if needed. If
    ''' that fails, it falls back to the base directory itself. Callers add file names directly, so
    ''' the returned path ends in a backslash.
    ''' </summary>
    Private Function GetLogDirectory() As String
        Dim dirName As String = System.AppDomain.CurrentDomain.BaseDirectory
        Try
            dirName = String.Format("{0}Logs\ElvaRia 24-7\", System.AppDomain.CurrentDomain.BaseDirectory)
            If Not IO.Directory.Exists(dirName) Then
                If (IO.Directory.CreateDirectory(dirName) Is Nothing) Then
                    dirName = System.AppDomain.CurrentDomain.BaseDirectory
                End If
            End If
        Catch ex As Exception
            dirName = System.AppDomain.CurrentDomain.BaseDirectory
        End Try

        Return dirName
    End Function

#End Region


End Class
