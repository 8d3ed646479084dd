Imports System.Drawing
Imports System.Threading
Imports ElvaRia.Components.FootpedalLibrary
Imports FenviNor

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

    'Flag to indicate whether the first key tab press occurred
    'on current new section being added.

    'The starting time for the new section that is being added.

#Region "Player Methods"

    'For the handle which will be registered with WaitHandle to 
    'cntPlayer the trackbar.

    'Unbind the cntPlayer from the trackbar
    Private Sub UnbindPlayerFromTrackBar()

        'Unregister the handle
        Try

            If Not (Me.cntTrkRegHandle Is Nothing) Then
                ' Because Nothing is passed, Unregister gives no signal when pending callbacks
                ' finish. A callback already running may still complete after this returns.
                Me.cntTrkRegHandle.Unregister(Nothing)
            End If

            Exit Sub

        Catch ex As ThreadAbortException

            ' ThreadAbortException is caught separately so the general handler below does not log
            ' a thread abort as an error. It is passed on unchanged.
            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while unbinding " & _
                                "cntPlayer from trackbar.", _
                                "{CF49FEAB-F9B9-46dc-A5DA-819838D3D19F}")

            Exit Sub

        End Try

    End Sub


#Region "Player to Datagridview"

    'Defines the semaphore to work with the 
    'waitforsingleobjcet and registerforsingleobject

    Private Sub BindPlayerToDataGridView()
        'Bind the cntPlayer to the datagridview
        Try
            If Not (Me.cntPlayer Is Nothing) Then
                ' The wait is registered with a 61 ms timeout and executeOnlyOnce set to False.
                ' The callback therefore runs again after each signal of cntDgvSigHandle, and
                ' after every 61 ms without one, until the handle is unregistered. cntDgvSigHandle
                ' must already exist. Calling this twice without unbinding overwrites
                ' cntDgvRegHandle and loses the earlier registration.
                cntDgvRegHandle = _
                        ThreadPool.RegisterWaitForSingleObject( _
                                                    cntDgvSigHandle, _
                                                    AddressOf WaitForDataGridViewCallbackOrTimeout, _
                                                    Me.cntDgvState, _
                                                    CvConstants.DATAGRIDVIEW_UPDATE_FREQUENCY, _
                                                    False)
            End If

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while binding " & _
                                "cntPlayer to datagrid view.", _
                                "{3FA87D4F-67C7-4b82-8602-C231639F7915}")

            Exit Sub

        End Try

    End Sub

    Private Sub UnbindPlayerFromDataGridView()
        'Unbind the cntPlayer from datagridview
        Try

            If Not (Me.cntDgvRegHandle Is Nothing) Then
                ' Because Nothing is passed, Unregister gives no signal when pending callbacks
                ' finish. A callback already running may still complete after this returns.
                Me.cntDgvRegHandle.Unregister(Nothing)
            End If

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while unbinding " & _
                                "cntPlayer from datagrid view.", _
                                "{2D9CCEC0-1229-424c-8504-421ED17FB1DC}")

            Exit Sub

        End Try

    End Sub

#End Region

#Region "Player to Textbox"

    'Bind the cntPlayer with 3 text box for real time editing.
    Private Sub BindPlayerToEditingTextBox()

        Try
            ' Each handler added here must be removed again in UnbindPlayerFromEditingTextBox.
            ' Otherwise it keeps firing into this form.
            AddHandler Me.txtCurrentTimeEdit.TimeUpdated, _
                       New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnCurrentTimeChanged)

            AddHandler Me.txtStartTimeEdit.TimeUpdated, _
                       New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnStartTimeChanged)

            AddHandler Me.txtStartTimeEdit.TimeEditingComplete, _
                       New TimeSelectionBox.TimeEditingCompleteEventHandler(AddressOf Me.OnStartTimeEditingComplete)

            AddHandler Me.txtEndTimeEdit.TimeUpdated, _
                       New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnEndTimeChanged)

            AddHandler Me.txtEndTimeEdit.TimeEditingComplete, _
                       New TimeSelectionBox.TimeEditingCompleteEventHandler(AddressOf Me.OnEndTimeEditingComplete)

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while binding " & _
                                "cntPlayer to editing text box.", _
                                "{C60A867A-40EA-43dc-99AF-4F72A3756E63}")

            Exit Sub

        End Try

    End Sub

    Private Sub UnbindPlayerFromEditingTextBox()

        Try
            ' RemoveHandler with a new delegate works because delegates compare equal when they
            ' have the same target and method. The delegate does not need to be the same instance
            ' that was added.
            RemoveHandler Me.txtCurrentTimeEdit.TimeUpdated, _
                          New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnCurrentTimeChanged)

            RemoveHandler Me.txtStartTimeEdit.TimeUpdated, _
                          New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnStartTimeChanged)

            RemoveHandler Me.txtStartTimeEdit.TimeEditingComplete, _
                          New TimeSelectionBox.TimeEditingCompleteEventHandler(AddressOf Me.OnStartTimeEditingComplete)

            RemoveHandler Me.txtEndTimeEdit.TimeUpdated, _
                          New TimeSelectionBox.TimeUpdatedEventHandler(AddressOf Me.OnEndTimeChanged)

            RemoveHandler Me.txtEndTimeEdit.TimeEditingComplete, _
                          New TimeSelectionBox.TimeEditingCompleteEventHandler(AddressOf Me.OnEndTimeEditingComplete)

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while unbinding " & _
                                "cntPlayer from editing text box.", _
                                "{612F95EB-0588-47aa-8D70-3A2C30EDC68B}")
            Exit Sub

        End Try

    End Sub

#End Region

#Region "Player to Controller"

    Private Sub BindPlayerToPlaybackController()
        'Set the cntPlayer to the controller and add
        'listeners to it
        Try

            If Not (Me.ctrlPlayback Is Nothing) Then
                ' The player is handed to the controller before the handlers are attached, so that
                ' any event the controller raises already has a player to work with.
                Me.ctrlPlayback.MainPlayer = cntPlayer
                Me.ctrlPlayback.AutoRestartMonitor = True

                'Set the handler functions to request to update player info
                AddHandler Me.ctrlPlayback.RequestPlayerCurrentPositionUpdate, _
                           AddressOf OnRequestPlayerCurrentPositionUpdate

                AddHandler Me.ctrlPlayback.RequestPlayerStateUpdate, _
                           AddressOf OnRequestPlayerStateUpdate

                AddHandler Me.ctrlPlayback.FinishSectionPlayback, _
                           AddressOf OnPlaybackControlFinishSectionPlayback

            End If

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while binding " & _
                                "cntPlayer to playback controller.", _
                                "{7FD32A60-8DA3-4b7f-B56B-F7AB2BCB47EE}")

            Exit Sub

        End Try

    End Sub

    Private Sub UnbindPlayerFromPlaybackController()
        'Stop the playback controller and remove
        'monitor and cntPlayer listeners
        Try

            If Not (Me.ctrlPlayback Is Nothing) Then
                'Stop the montior
                Me.ctrlPlayback.StopMonitoring()

                'Remove listeners
                RemoveHandler Me.ctrlPlayback.RequestPlayerCurrentPositionUpdate, _
                              AddressOf OnRequestPlayerCurrentPositionUpdate

                RemoveHandler Me.ctrlPlayback.RequestPlayerStateUpdate, _
                              AddressOf OnRequestPlayerStateUpdate

                RemoveHandler Me.ctrlPlayback.FinishSectionPlayback, _
                              AddressOf OnPlaybackControlFinishSectionPlayback

                Me.ctrlPlayback.AutoRestartMonitor = False
                Me.ctrlPlayback.MainPlayer = Nothing
            End If

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while unbinding " & _
                                "cntPlayer from playback controller.", _
                                "{974292F0-4B66-44ab-8ED4-EFA99A9085AA}")

            Exit Sub

        End Try

    End Sub

#End Region

#End Region

#Region "Other Element Methods"

    Private Sub SetFileMenuInfoText()
        'This Sub and following subs is used as informative
        'aids to the user on how the menus, control, and control
        'works
        Try

            ' Called off the UI thread, the method reposts itself with BeginInvoke and returns at
            ' once. The panel text is then set later on the UI thread, not before this call
            ' returns.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.SetFileMenuInfoText))
            Else
                ' This assignment replaces the panel text, so any earlier hint is lost.
                Me.pnlInfo.InformationText = String.Format("{0}: " & vbTab & vbTab & "{1}" & vbCrLf, _
                                                           "Save subtitle data", _
                                                           Me.GetShortcutKeyString( _
                                                                Me.miFileSave.ShortcutKeys))
            End If

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while setting " & _
                                "file menu info txt.", _
                                "{EF031F63-A57C-4790-AEE6-E2E17189D8BA}")

            Exit Sub

        End Try

    End Sub

    Private Sub SetSubtitleEditInfoText()
        Try

            If Me.InvokeRequired Then
                ' Called off the UI thread, the method reposts itself with BeginInvoke and returns
                ' at once. The panel text is then set later on the UI thread, not before this call
                ' returns.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.SetSubtitleEditInfoText))
            Else

                If (Me.CurrentEditMode = EditMode.Add) Then
                    'If there is no text edited in the editing box
                    If Me.intNxtNewStartTime < 0 Then

                        Me.pnlInfo.InformationText = "Begin transcribing the audio as you hear it."
                    Else
                        ' blFirstTabPress selects between the hint shown before the first Tab and
                        ' the hint shown after it.
                        If Not Me.blFirstTabPress Then
                            'Text has been put into the box but no tab press yet
                            Me.pnlInfo.InformationText = "Press the Tab key each time you wish to move to a new subtitle line"

                        Else
                            'Continue
                            Me.pnlInfo.InformationText = "If you're having trouble keeping up, adjust the Playback Rate above"
                        End If
                    End If
                Else
                    'Modify mode
                    If Not Me.blFirstTabPress Then
                        'Progress user on first time prompting about the modifying a section operations
                        Me.pnlInfo.InformationText = "Press Tab to save changes and go to next subtitle"
                    Else
                        'The following need to be always configured to the  LAST tab behaviour!
                        Me.pnlInfo.InformationText = String.Format("If you're having trouble keeping up, adjust the Playback Rate above")
                    End If

                End If

            End If

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while setting " & _
                                "edit menu info txt.", _
                                "{B19D1A95-B898-4fc6-A53C-A868C171FB65}")

            Exit Sub

        End Try

    End Sub

    Private Sub SetPlayerInfoText()
        Try

            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.SetPlayerInfoText))
            Else
                'If there is no selected section
                If (ctrlPlayback.SelectedSectionStart < 0 Or ctrlPlayback.SelectedSectionLength <= 0) Then
                    Me.pnlInfo.InformationText = "Play/Pause toggle: Ctrl + P or Pause"
                Else
                    Me.pnlInfo.InformationText = "Play/Pause toggle: Ctrl + P or Pause"
                End If
            End If

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while setting " & _
                                "cntPlayer info txt.", _
                                "{4F398CC2-6454-4b87-BEC9-F7714232EB23}")

            Exit Sub

        End Try

    End Sub

    Private Sub SetDataGridViewInfoText()
        Try

            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.SetDataGridViewInfoText))
            Else

                ' The first assignment replaces the panel text, and the next two append to it.
                Me.pnlInfo.InformationText = String.Format("{0}: " & vbTab & vbTab & "{1}" & vbCrLf, _
                                                           "Play Previous Section", _
                                                           "Ctrl + Shift + [-]" & vbCrLf)


                ' The extra tab makes up for the shorter label, so the key column lines up with
                ' the line above.
                Me.pnlInfo.InformationText &= String.Format("{0}: " & vbTab & vbTab & vbTab & "{1}" & vbCrLf, _
                                                       "Play Next Section", _
                                                       "Ctrl + Shift + [-]" & vbCrLf)

                Me.pnlInfo.InformationText &= String.Format("{0}: " & vbTab & vbTab & vbTab & "{1}" & vbCrLf, _
                                                       "Toogle Repeat", _
                                                       "Ctrl + Shift + R" & vbCrLf)

            End If

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while setting " & _
                                "data grid view info txt.", _
                                "{BBA14746-7769-4787-BB97-F488047D9258}")

            Exit Sub

        End Try

    End Sub

#End Region

#Region "Application Settings Methods"

    Private Sub LoadUserSettings()
        Try
            'Load other user settings
            Me.miOptionAutoCreateNew.Checked = My.Settings.AutoCreateNewSectionAfterAdding
            Me.chkRepeatPlaybackSelectedSection.Checked = My.Settings.RepeatPlaybackSelectedSection

            ' The input delay is copied both ways. SaveUserSettings writes ctrlText.InputDelay
            ' back, so a value changed in the control is kept.
            Me.ctrlText.InputDelay = My.Settings.InputDelay

            'Reads the settings from application setting and
            'store to the recent opened movie subtitle edit entry
            '(the defined entry object).
            LoadRecentOpenedMovieSubtitleEditEntries()

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while loading settings.", _
                                "{2F1673B4-719A-4a92-896E-3CDD6F884CAB}")

            Exit Sub

        End Try

    End Sub

    Private Sub SaveUserSettings()
        Try
            'Save other user settings
            My.Settings.AutoCreateNewSectionAfterAdding = Me.miOptionAutoCreateNew.Checked
            My.Settings.RepeatPlaybackSelectedSection = Me.chkRepeatPlaybackSelectedSection.Checked

            My.Settings.InputDelay = Me.ctrlText.InputDelay

            'Save the recent opened movie subtitle edit entries
            SaveRecentOpenedMovieSubtitleEditEntries()

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while saving " & _
                                "user settings.", _
                                "{08AF1DBD-6043-4bcd-A669-F7297EC459BD}")

            Exit Sub

        End Try

    End Sub

#End Region

#Region "Recent Opened Edit Entries List Methods"

    Private Sub LoadRecentOpenedMovieSubtitleEditEntries()
        'Initialize (if null) and load the recent opened movie
        'subtitle edit entries into the cntLstMiOpenedMovies list.

        Dim intCntCount As Integer
        Dim miOpnOnMovie As ToolStripMenuItem
        Dim entOpenedMovie As CvMovieSubtitleEditEntry

        Try

            'Initialize (if null) application setting
            'store for opened movie path
            If My.Settings.OpenedMovies Is Nothing Then
                ' This creates an empty store when no value was ever saved, so the count check and
                ' the loop below can run.
                My.Settings.OpenedMovies = New Collections.Specialized.StringCollection
            End If

            'Initialize (if null) application setting
            'store for opened movie subtitle file path
            If My.Settings.OpenedMovieSubtitleFiles Is Nothing Then
                My.Settings.OpenedMovieSubtitleFiles = New Collections.Specialized.StringCollection
            End If

            'Sanity check
            If My.Settings.OpenedMovies.Count <> My.Settings.OpenedMovieSubtitleFiles.Count Then
                My.Settings.OpenedMovies.Clear()
                My.Settings.OpenedMovieSubtitleFiles.Clear()
            End If

            'Clear recently opened movie
            Me.ClearRecentOpenedMovieSubtitleEditEntries()

            'Add recently opened movie(s) into the opened movie menu and list
            For intCntCount = 0 To My.Settings.OpenedMovies.Count - 1

                'Try to create new edit entry
                miOpnOnMovie = Nothing
                entOpenedMovie = Nothing

                ' A failing entry is logged and skipped, and the remaining entries still load.
                Try

                    'Create new edit entry
                    entOpenedMovie = New CvMovieSubtitleEditEntry()
                    entOpenedMovie.SourceVideoPath = My.Settings.OpenedMovies.Item(intCntCount)
                    entOpenedMovie.SourceSubtitleFilePath = My.Settings.OpenedMovieSubtitleFiles.Item(intCntCount)

                    'Create the menu entry
                    miOpnOnMovie = New ToolStripMenuItem(entOpenedMovie.SourceVideoPath, Nothing, AddressOf Me.OnRecentOpenedVideoMenuItemClick)
                    miOpnOnMovie.Tag = entOpenedMovie

                    'Add to the file-> recent opened movie(s)
                    Me.miFileRecentOpenedMovieFiles.DropDownItems.Insert(0, miOpnOnMovie)
                    Me.cntLstMiOpenedMovies.Add(miOpnOnMovie)

                Catch ex As ThreadAbortException

                    Throw ex

                Catch ex As Exception

                    CvLog.RecordMessage(ex, _
                                        "Error occurred while adding " & _
                                        "opened movie to the list.", _
                                        "{B304501A-8146-4080-81F3-704529491642}")

                End Try

            Next

            'No recent opened movie
            If Me.cntLstMiOpenedMovies.Count > 0 Then
                Me.miFileNoMovieRecentOpened.Visible = False
            End If

            Exit Sub


        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while loading " & _
                                "recent opened movies.", _
                                "{35B8AC77-B1DD-44fb-9519-55AF09C6058F}")

            Exit Sub

        End Try

    End Sub


    Private Sub SaveRecentOpenedMovieSubtitleEditEntries()
        'Store the recent opened movie subtitle edit entries into the application setting.
        Dim intCntCnt As Integer
        Dim miOpOnMovie As ToolStripMenuItem
        Dim entOpOnMovie As CvMovieSubtitleEditEntry


        Try

            'Initialize (if null) application setting
            'store for opened movie path
            If My.Settings.OpenedMovies Is Nothing Then
                My.Settings.OpenedMovies = New Collections.Specialized.StringCollection
            Else
                'If it's not nothing, clear it
                My.Settings.OpenedMovies.Clear()
            End If

            'Initialize (if null) application setting
            'store for opened movie subtitle file path
            If My.Settings.OpenedMovieSubtitleFiles Is Nothing Then
                My.Settings.OpenedMovieSubtitleFiles = New Collections.Specialized.StringCollection
            Else
                'If it's not nothing, clear it
                My.Settings.OpenedMovieSubtitleFiles.Clear()
            End If

            ' When the list is Nothing, the method stops here. The collections have already been
            ' emptied above, so the stored settings are left empty.
            If Me.cntLstMiOpenedMovies Is Nothing Then Exit Sub


            'Loops through the recent opened movie subtitle edit entries, 
            'and add each of it into the app setting.
            For intCntCnt = 0 To Me.cntLstMiOpenedMovies.Count - 1

                'Initialize components to store the items
                entOpOnMovie = Nothing
                miOpOnMovie = Nothing

                Try
                    'Initialize the 2 entities which stores the
                    'recent opened movie
                    miOpOnMovie = _
                        CType(Me.cntLstMiOpenedMovies.Item(intCntCnt), ToolStripMenuItem)
                    'Test the content of the opened movie menu
                    If miOpOnMovie.Tag Is Nothing Then
                        'No edit entry available, continue with the next one
                        Continue For
                    Else
                        If TypeOf (miOpOnMovie.Tag) Is CvMovieSubtitleEditEntry Then
                            'Capture the opened movie entry
                            entOpOnMovie = CType(miOpOnMovie.Tag, CvMovieSubtitleEditEntry)

                            'Add the source video path to current video movie path,
                            My.Settings.OpenedMovies.Add(entOpOnMovie.SourceVideoPath)
                            'Add the matching/paired subtitle file path to
                            'the collection.
                            My.Settings.OpenedMovieSubtitleFiles.Add(entOpOnMovie.SourceSubtitleFilePath)
                        End If
                    End If

                Catch ex As ThreadAbortException

                    Throw ex

                Catch ex As Exception

                    CvLog.RecordMessage(ex, _
                                        "Error occurred while saving " & _
                                        "opened movie subtitle edit entry.", _
                                        "{DEC9388A-52BC-4d04-8641-DA7FE19944E1}")

                End Try

            Next

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while saving " & _
                                "recent opened movie subtitle edit entries.", _
                                "{B8E18E72-B816-442d-9AE0-FC65F81D7208}")

            Exit Sub

        End Try


    End Sub


    Private Sub ClearRecentOpenedMovieSubtitleEditEntries()
        'Clear the recent opened movies list
        Dim miOpOnMovie As ToolStripMenuItem

        Try
            'Dispose of all menu items
            For Each miOpOnMovie In Me.cntLstMiOpenedMovies
                miOpOnMovie.Dispose()
            Next

            'Clear the cntLstMiOpenedMovies list
            Me.cntLstMiOpenedMovies.Clear()

            'Enable no recent opened movie message
            Me.miFileNoMovieRecentOpened.Visible = True

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while clearing " & _
                                "recent opened movies.", _
                                "{C8742CE3-790B-4459-959F-79EDE8C92D48}")

            Exit Sub

        End Try


    End Sub


    Private Sub AddCurrentEditEntryToRecentOpenedEditEntryList()
        'Purposely to add current opened movie subtitle edit entry to
        'the local setting object to store it for enabling edit entry
        'later. While saving the config will be done in another sub in
        'a seperated thread.

        Dim intMovieIndex As Integer
        Dim entCurrentOpenedMovie As CvMovieSubtitleEditEntry
        Dim miMenuItemOpenedMovie As ToolStripMenuItem

        intMovieIndex = 0
        'Try to create and add the movie entry to the list
        entCurrentOpenedMovie = Nothing
        miMenuItemOpenedMovie = Nothing

        Try
            'Does not record while the library launched the subtitle edit program.
            If Me.ctrlFile.RecordFromLibrary Then
                Exit Sub
            End If

            'Search the subtitle edit entry index
            intMovieIndex = Me.GetRecentOpenedMsEditEntryIndex(Me.ctrlFile.SourceVideoPath)

            ' A path already in the list is removed and then added again at the end. This moves it
            ' to the newest position instead of keeping a duplicate.
            ' UpdateCurrentMovieSubtitleEditEntry relies on the current movie being the last item.
            If intMovieIndex >= 0 Then
                'Remove it from list before adding it to the end of the list
                Me.RemoveOpenedMsEditEntryFromRecentOpenedMsEditEntryList(intMovieIndex)
            End If

            'Remove the earliest opened movie from 
            'the list (if there are more than 5 in the list)
            While Me.cntLstMiOpenedMovies.Count >= 6
                Me.RemoveOpenedMsEditEntryFromRecentOpenedMsEditEntryList(0)
            End While

            'Create new edit entry
            entCurrentOpenedMovie = New CvMovieSubtitleEditEntry()
            entCurrentOpenedMovie.SourceVideoPath = Me.ctrlFile.SourceVideoPath
            entCurrentOpenedMovie.SourceSubtitleFilePath = Me.ctrlFile.SourceSubtitleFilePath

            'Create the menu entry
            miMenuItemOpenedMovie = New ToolStripMenuItem( _
                                            entCurrentOpenedMovie.SourceVideoPath, _
                                            Nothing, _
                                            AddressOf Me.OnRecentOpenedVideoMenuItemClick)

            miMenuItemOpenedMovie.Tag = entCurrentOpenedMovie

            'Add to the file-> recent opened movie(s)
            Me.miFileRecentOpenedMovieFiles.DropDownItems.Insert(0, miMenuItemOpenedMovie)
            'No recent opened movie
            Me.miFileNoMovieRecentOpened.Visible = False
            Me.cntLstMiOpenedMovies.Add(miMenuItemOpenedMovie)

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while adding " & _
                                "an opened movie.", _
                                "{1BBE800F-4CAE-4380-84CF-DED28FD3A833}")

            Exit Sub

        End Try


    End Sub

    Private Sub RemoveOpenedMsEditEntryFromRecentOpenedMsEditEntryList(ByVal intOpenedMovieIndex As Integer)
        'Remove opened movie subtitle edit entry from the list at a particular index.
        Dim miMenuItem As ToolStripMenuItem = Nothing


        Try
            ' An index outside the list is ignored. The placeholder check below still runs.
            If intOpenedMovieIndex >= 0 And intOpenedMovieIndex < Me.cntLstMiOpenedMovies.Count Then

                miMenuItem = CType(Me.cntLstMiOpenedMovies.Item(intOpenedMovieIndex), ToolStripMenuItem)
                'Dispose of the menu item
                miMenuItem.Dispose()
                'Remove the entry from the list
                Me.cntLstMiOpenedMovies.RemoveAt(intOpenedMovieIndex)
            End If

            'No recent opened movie
            If Me.cntLstMiOpenedMovies.Count = 0 Then
                Me.miFileNoMovieRecentOpened.Visible = True
            End If

            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while removing " & _
                                "the earliest movie from recent opened movie list.", _
                                "{2DCECF40-2DBE-41ba-971F-DC35602F6464}")

            Exit Sub


        End Try

    End Sub


    Private Sub UpdateCurrentMovieSubtitleEditEntry()
        'Add/update the current opened subtitle edit entry if it's not 
        'existed in the recent opened movie subtitle edit entries list.
        Dim miMenuItem As ToolStripMenuItem
        Dim entCurrentOpenedMovie As CvMovieSubtitleEditEntry


        'Set the entries values to nothing
        entCurrentOpenedMovie = Nothing
        miMenuItem = Nothing

        Try
            ' With no file controller there is no current entry to update.
            If Me.ctrlFile Is Nothing Then Exit Sub

            'Does not update subtitle file path while recording from library
            If Me.ctrlFile.RecordFromLibrary Then
                Exit Sub
            End If

            'If opened entry menu item list is not empty, check
            'the last item (the current opened movie one) if it
            'has subtitle edit entry object
            If Me.cntLstMiOpenedMovies.Count > 0 Then
                ' The last item is taken to be the current movie because
                ' AddCurrentEditEntryToRecentOpenedEditEntryList always appends there. Only the
                ' subtitle path is changed. The Tag object is the one the menu item carries, so a
                ' later click on that item sees the new path.
                miMenuItem = CType(Me.cntLstMiOpenedMovies.Item(Me.cntLstMiOpenedMovies.Count - 1), ToolStripMenuItem)
                'Test the content of the last opened movie menu
                If miMenuItem.Tag Is Nothing Then
                    'Nothing to update
                    Exit Sub
                Else
                    If TypeOf (miMenuItem.Tag) Is CvMovieSubtitleEditEntry Then
                        'Capture the opened movie entry
                        entCurrentOpenedMovie = CType(miMenuItem.Tag, CvMovieSubtitleEditEntry)
                        'Update the subtitle path edit entry
                        entCurrentOpenedMovie.SourceSubtitleFilePath = Me.ctrlFile.SourceSubtitleFilePath
                    End If
                End If
            End If


            Exit Sub

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while updating " & _
                                "current opened movie info.", _
                                "{53FC3946-2F32-4119-A73D-9CEFBDF08F97}")

            Exit Sub

        End Try

    End Sub

    Private Function GetRecentOpenedMsEditEntryIndex(ByVal lpSrcVideoPath As String) As Integer
        'Search the opened subtitle edit entry match with the lpSrcVideoPath and
        'if found, return the index of the opened entry in the recent opened movie
        'subtitle edit entries list.
        Dim intIndex, intCntCount As Integer
        Dim miMenuItem As ToolStripMenuItem
        Dim entOnOpenedMovie As CvMovieSubtitleEditEntry

        'Set the index to -1
        intIndex = -1

        Try
            'Loops through the recent opened movie subtitle edit entries, 
            'and try to capture the passed source video path if found
            For intCntCount = 0 To Me.cntLstMiOpenedMovies.Count - 1

                'Initialize the 2 entities which stores the
                'recent opened movie
                entOnOpenedMovie = Nothing
                miMenuItem = Nothing

                Try
                    'Capture the interested menu item
                    miMenuItem = _
                        CType(Me.cntLstMiOpenedMovies.Item(intCntCount), ToolStripMenuItem)

                    'Test the content of the opened movie menu
                    If miMenuItem.Tag Is Nothing Then
                        'No edit entry available, continue with the next one
                        Continue For
                    Else
                        If TypeOf (miMenuItem.Tag) Is CvMovieSubtitleEditEntry Then
                            'Capture the opened movie entry
                            entOnOpenedMovie = CType(miMenuItem.Tag, CvMovieSubtitleEditEntry)

                            ' The comparison ignores case, so two paths differing only in letter
                            ' case count as the same video. The first match wins, and -1 is
                            ' returned when nothing matches or the search fails.
                            If String.Compare(lpSrcVideoPath, entOnOpenedMovie.SourceVideoPath, True) = 0 Then
                                intIndex = intCntCount
                            End If
                        End If
                    End If

                    'If an intIndex is found, exit the loop
                    If intIndex >= 0 Then Exit For

                Catch ex As ThreadAbortException

                    Throw ex

                Catch ex As Exception

                    CvLog.RecordMessage(ex, _
                                        "Error occurred while getting " & _
                                        "recent opened edit entry index.", _
                                        "{F263632A-D53C-4226-B5E7-E7CE0FA10BEC}")

                    'Continue searching
                    Continue For

                End Try

            Next

            Return intIndex

        Catch ex As ThreadAbortException

            Throw ex

        Catch ex As Exception

            CvLog.RecordMessage(ex, _
                                "Error occurred while getting " & _
                                "recent opened edit entry index." & vbCrLf & _
                                "Video Path: " & lpSrcVideoPath, _
                                "{F816AE6A-8B0A-4373-9E5A-363D7693BFEA}")

            ' Callers treat -1 the same as "not found", so a failed search simply leads to a new
            ' entry being added.
            Return -1

        End Try

    End Function

#End Region


End Class
