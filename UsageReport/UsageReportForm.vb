' Builds a two-tab usage report from the library data (CvLibraryData) and the request log
' (CvRequestData): tab 0 shows totals, title lists and last access for a chosen user or domain,
' and tab 1 shows a library tree whose selected record lists the users who requested it. Every
' query reads the shared CvRequestDataAccess.Criteria, so each path sets it first:
' ParseRequestsLog and a switch to tab 0 use GetCriteriaByUser, while the library date pickers and
' a switch to tab 1 use GetCriteriaByContent. The constructor prepares image lists, the request
' log file and the export controller. Load fills the filters and sets formLoaded, which lets the
' filter handlers re-run ParseRequestsLog from then on. Selecting a record starts TimerAnimation,
' which slides and grows that record type's list view over several ticks.
Imports FenviNor
Imports ElvaRia.Upload.Components

Public Class UsageReportForm
    Implements IProgressDisplayer
#Region "Private Constant"
    ''' <summary>
    ''' Resting Y positions that ResetView gives the four library list views. They are 112 px apart,
    ''' which is the 80 px normal height plus a 32 px gap. The timer slides a selected view up to
    ''' the DEFAULT position before it grows it.
    ''' </summary>
    Private Const LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT As Integer = 128
    Private Const LIBRARY_LIST_VIEW_POSITION_Y_LEARNING_OBJECT As Integer = 240
    Private Const LIBRARY_LIST_VIEW_POSITION_Y_AUDIO As Integer = 352
    Private Const LIBRARY_LIST_VIEW_POSITION_Y_IMAGE As Integer = 464
    ''' <summary>
    ''' Height the timer grows a selected view to. Starting from the normal 80 px at 16 px per tick,
    ''' it takes (416 - 80) / 16 = 21 ticks to get there.
    ''' </summary>
    Private Const LIBRARY_LIST_VIEW_HEIGHT_MAX As Integer = 416
    Private Const LIBRARY_LIST_VIEW_HEIGHT_NORMAL As Integer = 80
    ''' <summary>
    ''' Values for intFilterBy. They decide whether GetCriteriaByUser builds its criteria from the
    ''' user combo or from the domain combo.
    ''' </summary>
    Private Const BY_USER As Integer = 0
    Private Const BY_DOMAIN As Integer = 1
#End Region
#Region "IProgressDisplayer"
    ''' <summary>
    ''' Progress text for the export controller, which gets this form as its IProgressDisplayer
    ''' through the service container built in RegisterControllers. Reads and writes of the status
    ''' label go through CvUiUtil rather than touching the label directly.
    ''' </summary>
    Public Property Message() As String Implements IProgressDisplayer.Message
        Get
            Return CvUiUtil.GetControlText(Me.lblStatusUser)
        End Get
        Set(ByVal value As String)
            CvUiUtil.UpdateControlText(Me.lblStatusUser, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Rebuilds the library tree for the chosen type filter. The placeholder node and Refresh paint
    ''' a "Loading" message before RefreshTreeView runs on this same thread, and RefreshTreeView
    ''' then replaces every node with the new tree. Setting the filter to "All" when the library tab
    ''' is first shown also lands here, and that is what first builds the tree.
    ''' </summary>
    Private Sub cmbFilterByType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFilterByType.SelectedIndexChanged
        Me.tvLibraryRecords.Nodes.Clear()
        Me.tvLibraryRecords.Refresh()
        Me.tvLibraryRecords.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Loading data. Please wait  ... ")})
        RefreshTreeView()
    End Sub

    Private Sub tvLibraryRecords_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLibraryRecords.AfterSelect
        UpdateItemInformation(e.Node)
    End Sub

    ''' <summary>
    ''' Library-tab date change. The shared criteria is replaced only while tab 1 is active, because
    ''' tab 0 relies on its own user criteria. The selected node is then queried again so that its
    ''' user list reflects the new range. Any exception is swallowed here.
    ''' </summary>
    Private Sub dtpDateLib_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDateFromLib.ValueChanged, dtpDateToLib.ValueChanged
        Try
            If Me.tabMain.SelectedIndex = 1 Then CvRequestDataAccess.Criteria = GetCriteriaByContent()
            If Me.tabMain.SelectedIndex = 1 AndAlso Me.tvLibraryRecords.SelectedNode IsNot Nothing Then
                UpdateItemInformation(Me.tvLibraryRecords.SelectedNode)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each timer tick after UpdateItemInformation starts the timer, and acts on the view
    ''' that matches the selected type label. Each view is brought to the front so that it can cover
    ''' its siblings while it grows. The video view already rests at the top Y, so it only grows by
    ''' 16 px per tick. The other views first move up 16 px per tick until they reach the top Y, and
    ''' only then grow. For example, the audio view at 352 needs (352 - 128) / 16 = 14 ticks to move
    ''' up and then 21 ticks to grow.
    ''' </summary>
    Private Sub TimerAnimation_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerAnimation.Tick
        'animation here

        ' if selected lib object is video
        If Me.lblSelObjectType.Text = "Video" Then
            Me.lvVideoAccessedLib.Enabled = True
            Me.lvVideoAccessedLib.BringToFront()
            ' The height grows in 16 px steps while it is below the maximum. The first tick that
            ' finds it at or above the maximum clamps it to exactly 416 and stops the timer.
            If Me.lvVideoAccessedLib.Size.Height < LIBRARY_LIST_VIEW_HEIGHT_MAX Then

                Me.lvVideoAccessedLib.Size = New Size(Me.lvVideoAccessedLib.Size.Width, Me.lvVideoAccessedLib.Size.Height + 16)

            Else
                Me.lvVideoAccessedLib.Size = New Size(Me.lvVideoAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_MAX)
                TimerAnimation.Stop()

            End If

            'if selected lib object is learning object
        ElseIf Me.lblSelObjectType.Text = "Learning Object" Then
            Me.lvLearningObjecAccessedLib.Enabled = True
            Me.lvLearningObjecAccessedLib.BringToFront()
            If Me.lvLearningObjecAccessedLib.Size.Height < LIBRARY_LIST_VIEW_HEIGHT_MAX Then
                ' The view may only grow once it has reached the top position. Until then, each
                ' tick moves it up instead. Once it is there, the Y value is pinned to exactly 128
                ' as the view grows.
                If Me.lvLearningObjecAccessedLib.Location.Y <= LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT Then

                    Me.lvLearningObjecAccessedLib.Location = New Point(Me.lvLearningObjecAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT)
                    Me.lvLearningObjecAccessedLib.Size = New Size(Me.lvLearningObjecAccessedLib.Size.Width, Me.lvLearningObjecAccessedLib.Size.Height + 16)

                Else

                    Me.lvLearningObjecAccessedLib.Location = New Point(Me.lvLearningObjecAccessedLib.Location.X, Me.lvLearningObjecAccessedLib.Location.Y - 16)
                End If
            Else
                Me.lvLearningObjecAccessedLib.Size = New Size(Me.lvLearningObjecAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_MAX)

                TimerAnimation.Stop()
            End If

            'if selected lib object is audio
        ElseIf Me.lblSelObjectType.Text = "Audio" Then
            Me.lvAudioAccessedLib.Enabled = True
            Me.lvAudioAccessedLib.BringToFront()
            If Me.lvAudioAccessedLib.Size.Height < LIBRARY_LIST_VIEW_HEIGHT_MAX Then
                ' Audio follows the same pattern as learning objects: move up from 352 to 128
                ' first, then grow to 416.
                If Me.lvAudioAccessedLib.Location.Y <= LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT Then

                    Me.lvAudioAccessedLib.Location = New Point(Me.lvAudioAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT)
                    Me.lvAudioAccessedLib.Size = New Size(Me.lvAudioAccessedLib.Size.Width, Me.lvAudioAccessedLib.Size.Height + 16)

                Else
                    Me.lvAudioAccessedLib.Location = New Point(Me.lvAudioAccessedLib.Location.X, Me.lvAudioAccessedLib.Location.Y - 16)

                End If
            Else
                Me.lvAudioAccessedLib.Size = New Size(Me.lvAudioAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_MAX)
                TimerAnimation.Stop()

            End If

            'if selected lib object is image collection
        ElseIf Me.lblSelObjectType.Text = "Image Collection" Then
            Me.lvImageAccessedLib.Enabled = True
            Me.lvImageAccessedLib.BringToFront()
            If Me.lvImageAccessedLib.Size.Height < LIBRARY_LIST_VIEW_HEIGHT_MAX Then
                ' Image collections start lowest, at 464, so they take the most ticks: 21 to move
                ' up and another 21 to grow.
                If Me.lvImageAccessedLib.Location.Y <= LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT Then

                    Me.lvImageAccessedLib.Location = New Point(Me.lvImageAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT)
                    Me.lvImageAccessedLib.Size = New Size(Me.lvImageAccessedLib.Size.Width, Me.lvImageAccessedLib.Size.Height + 16)

                Else
                    Me.lvImageAccessedLib.Location = New Point(Me.lvImageAccessedLib.Location.X, Me.lvImageAccessedLib.Location.Y - 16)

                End If
            Else
                Me.lvImageAccessedLib.Size = New Size(Me.lvImageAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_MAX)
                TimerAnimation.Stop()

            End If
        End If

    End Sub

    Private Sub btnCloseLib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseLib.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the library tab to its resting layout: all four views are 80 px high and stacked at
    ''' 128, 240, 352 and 464. It also restores the generic captions and empties every list.
    ''' UpdateItemInformation relies on this to collapse whichever view was expanded before it opens
    ''' another one.
    ''' </summary>
    Private Sub ResetView()
        Me.lvVideoAccessedLib.Size = New Size(Me.lvVideoAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_NORMAL)
        Me.lvAudioAccessedLib.Size = New Size(Me.lvAudioAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_NORMAL)
        Me.lvLearningObjecAccessedLib.Size = New Size(Me.lvLearningObjecAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_NORMAL)
        Me.lvImageAccessedLib.Size = New Size(Me.lvImageAccessedLib.Size.Width, LIBRARY_LIST_VIEW_HEIGHT_NORMAL)

        Me.lvVideoAccessedLib.Location = New Point(Me.lvVideoAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_DEFAULT)
        Me.lvLearningObjecAccessedLib.Location = New Point(Me.lvLearningObjecAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_LEARNING_OBJECT)
        Me.lvAudioAccessedLib.Location = New Point(Me.lvAudioAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_AUDIO)
        Me.lvImageAccessedLib.Location = New Point(Me.lvImageAccessedLib.Location.X, LIBRARY_LIST_VIEW_POSITION_Y_IMAGE)

        Me.lblVideoAccessedLib.Text = " Videos Accessed:"
        Me.lblLearningObjectAccessedLib.Text = " Learning Objects Accessed:"
        Me.lblAudioAccessedLib.Text = " Audio Accessed:"
        Me.lblImageAccessLib.Text = " Image Collections Accessed:"

        Me.lvLearningObjecAccessedLib.Items.Clear()
        Me.lvVideoAccessedLib.Items.Clear()
        Me.lvImageAccessedLib.Items.Clear()
        Me.lvAudioAccessedLib.Items.Clear()
    End Sub

#Region "Private Methods"
    ''' <summary>
    ''' Any label edit still in progress is cancelled first (EndEdit(True) discards it), so that the
    ''' node can be cleared safely. The whole tree is then built off-screen under a new root and
    ''' swapped in between BeginUpdate and EndUpdate. Because rootNode is assigned before
    ''' AddSubCategories runs, a failure partway through the build still displays the nodes built up
    ''' to that point.
    ''' </summary>
    Private Sub RefreshTreeView()
        Try
            Dim editingNode As TreeNode =
                Me.tvLibraryRecords.SelectedNode
            If Not editingNode Is Nothing _
                       AndAlso editingNode.IsEditing Then
                editingNode.EndEdit(True)
            End If
        Catch ex As Exception
        End Try

        Dim rootNode As TreeNode = Nothing
        Try
            Dim tmpNode As New TreeNode
            ' Image index 4 marks the root node. BeforeExpand and BeforeCollapse check for this
            ' index and leave the root's icon alone.
            tmpNode.ImageIndex = 4
            tmpNode.SelectedImageIndex = 4
            tmpNode.Text = "My Library"
            ' The root uses category ID 0. AddSubCategories therefore treats the top-level
            ' categories as children of ID 0, and it also lists any records filed directly under
            ' ID 0.
            tmpNode.Tag = New CVTreeNodeTag(0, "My Library", "Top")
            rootNode = tmpNode

            AddSubCategories(rootNode, 0)
        Catch ex As Exception
        End Try

        Try
            If Not (rootNode Is Nothing) Then
                Me.tvLibraryRecords.BeginUpdate()
                Me.tvLibraryRecords.Nodes.Clear()
                Me.tvLibraryRecords.Nodes.Add(rootNode)
                Me.tvLibraryRecords.EndUpdate()
                rootNode.Expand()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills a node depth-first. Each child category is added and fully populated by recursion
    ''' before the next one. After the categories come the records of parentCategoryId, grouped as
    ''' videos, audio, image collections and then learning objects, each group kept only when the
    ''' type filter allows it. The ID arrives as a String and is converted to Integer for each data
    ''' call. Image indices 0 to 3 mark the record types, 5 a closed category, and 6 an expanded
    ''' category.
    ''' </summary>
    Private Sub AddSubCategories(ByVal parentNode As TreeNode, ByVal parentCategoryId As String)
        ' Code for listing all subcategories which get called recursively
        For Each category As CvCategory In CvLibraryDataAccessor.GetChildCategories(CType(parentCategoryId, Integer))
            Dim tmpNode As New TreeNode
            tmpNode.ImageIndex = 5
            tmpNode.SelectedImageIndex = 5
            tmpNode.Text = category.Title
            ' The Type string stored in the tag ("Category", "Video", "Audio", "Image Collection"
            ' or "Learning Object") is copied into lblSelObjectType. UpdateItemInformation and the
            ' timer compare that label against exactly these strings, so all of them must stay in
            ' step.
            tmpNode.Tag = New CVTreeNodeTag(category.ID, category.Title, "Category")
            Dim currentNode As TreeNode = tmpNode
            parentNode.Nodes.Add(currentNode)

            AddSubCategories(currentNode, category.ID)
        Next

        ' The filter is compared by its item text. "All" admits every type, and each other entry
        ' admits one type only. The Resource package type is shown under the "Image Collections"
        ' entry.
        If (Me.cmbFilterByType.SelectedItem = "All" OrElse Me.cmbFilterByType.SelectedItem = "Videos") Then

            For Each recordlist As CvdbRecord In CvLibraryDataAccessor.GetRecordList(CType(parentCategoryId, Integer), ClkPackage.ObjectType.Video)
                Dim tmpNode As New TreeNode
                tmpNode.ImageIndex = 0
                tmpNode.SelectedImageIndex = 0
                tmpNode.Text = recordlist.Title
                tmpNode.Tag = New CVTreeNodeTag(recordlist.ID, recordlist.Title, "Video")
                Dim currentNode As TreeNode = tmpNode
                parentNode.Nodes.Add(currentNode)
            Next
        End If

        If (Me.cmbFilterByType.SelectedItem = "All" Or Me.cmbFilterByType.SelectedItem = "Audio") Then

            For Each recordlist As CvdbRecord In CvLibraryDataAccessor.GetRecordList(CType(parentCategoryId, Integer), ClkPackage.ObjectType.Audio)
                Dim tmpNode As New TreeNode
                tmpNode.ImageIndex = 1
                tmpNode.SelectedImageIndex = 1
                tmpNode.Text = recordlist.Title
                tmpNode.Tag = New CVTreeNodeTag(recordlist.ID, recordlist.Title, "Audio")
                Dim currentNode As TreeNode = tmpNode
                parentNode.Nodes.Add(currentNode)
            Next
        End If

        If (Me.cmbFilterByType.SelectedItem = "All" Or Me.cmbFilterByType.SelectedItem = "Image Collections") Then

            For Each recordlist As CvdbRecord In CvLibraryDataAccessor.GetRecordList(CType(parentCategoryId, Integer), ClkPackage.ObjectType.Resource)
                Dim tmpNode As New TreeNode
                tmpNode.ImageIndex = 2
                tmpNode.SelectedImageIndex = 2
                tmpNode.Text = recordlist.Title
                tmpNode.Tag = New CVTreeNodeTag(recordlist.ID, recordlist.Title, "Image Collection")
                Dim currentNode As TreeNode = tmpNode
                parentNode.Nodes.Add(currentNode)
            Next
        End If

        If (Me.cmbFilterByType.SelectedItem = "All" Or Me.cmbFilterByType.SelectedItem = "Learning Objects") Then

            For Each recordlist As CvdbRecord In CvLibraryDataAccessor.GetRecordList(CType(parentCategoryId, Integer), ClkPackage.ObjectType.LearningObject)
                Dim tmpNode As New TreeNode
                tmpNode.ImageIndex = 3
                tmpNode.SelectedImageIndex = 3
                tmpNode.Text = recordlist.Title
                tmpNode.Tag = New CVTreeNodeTag(recordlist.ID, recordlist.Title, "Learning Object")
                Dim currentNode As TreeNode = tmpNode
                parentNode.Nodes.Add(currentNode)
            Next
        End If
    End Sub

    Private Sub LoadObjectUsers(ByVal targetListView As ListView, ByVal selectedNode As TreeNode)
        targetListView.Items.Clear()
        Dim libObjectInfo As CVTreeNodeTag =
            CType(selectedNode.Tag, CVTreeNodeTag)
        Dim testRecord As CvdbRecord =
            CvLibraryData.RecordList.Item(Integer.Parse(libObjectInfo.ID))

        Dim useInfoList As List(Of CvRequestDataAccess.UserBinaryRequestInfo) =
            CvRequestDataAccess.GetRecordBinaryRequestGroupByUser(testRecord.ID)

        Dim totalAccess As Integer = 0
        For Each userInfo As CvRequestDataAccess.UserBinaryRequestInfo In useInfoList
            Dim userName As String = Nothing
            If String.IsNullOrEmpty(userInfo.User.Domain) Then
                userName = userInfo.User.User
            Else
                userName = String.Format("{0}\{1}", userInfo.User.Domain, userInfo.User.User)
            End If

            Dim reportItem As New ListViewItem(userName)
            reportItem.SubItems.Add(CType(userInfo.RequestInfoList.Count, String))
            targetListView.Items.Add(reportItem)

            totalAccess += userInfo.RequestInfoList.Count
        Next

        If totalAccess > 0 Then
            ' The leading spaces push the word "Total" toward the right of the first column, next
            ' to the count.
            Dim totalItem As New ListViewItem("                                                           Total")
            totalItem.Font = New Font(totalItem.Font, FontStyle.Bold)
            totalItem.SubItems.Add(totalAccess.ToString())
            targetListView.Items.Add(totalItem)
        End If
    End Sub

    ''' <summary>
    ''' Reacts to a tree selection; nodes without a tag are ignored. A category re-enables all four
    ''' views and resets the layout. A record disables all four views, re-enables only the one for
    ''' its type, starts the timer animation and loads that view's users. ResetView runs first only
    ''' while the target view is still at rest. That collapses any other expanded view, whereas an
    ''' already expanded view keeps its layout and just reloads its items.
    ''' </summary>
    Private Sub UpdateItemInformation(ByVal SelectedTreeNode As TreeNode)
        If Not SelectedTreeNode Is Nothing AndAlso Not SelectedTreeNode.Tag Is Nothing Then
            lblSelObjectName.Text = CType(SelectedTreeNode.Tag, CVTreeNodeTag).Name
            lblSelObjectType.Text = CType(SelectedTreeNode.Tag, CVTreeNodeTag).Type

            If lblSelObjectType.Text = "Category" Then
                Me.lvAudioAccessedLib.Enabled = True
                Me.lvImageAccessedLib.Enabled = True
                Me.lvLearningObjecAccessedLib.Enabled = True
                Me.lvVideoAccessedLib.Enabled = True

                ResetView()
            Else
                Me.lvAudioAccessedLib.Enabled = False
                Me.lvImageAccessedLib.Enabled = False
                Me.lvLearningObjecAccessedLib.Enabled = False
                Me.lvVideoAccessedLib.Enabled = False

            End If

            If Me.lblSelObjectType.Text = "Video" Then
                Me.lvVideoAccessedLib.Enabled = True

                TimerAnimation.Start()

                ' For video, the normal height shows that the view is at rest, because the video
                ' view never moves. For the other types, their own resting Y plays that role.
                If Me.lvVideoAccessedLib.Size.Height = LIBRARY_LIST_VIEW_HEIGHT_NORMAL Then
                    ResetView()

                    Me.lblVideoAccessedLib.Text = " Video Accessed By:"

                End If

                LoadObjectUsers(Me.lvVideoAccessedLib, SelectedTreeNode)
            ElseIf Me.lblSelObjectType.Text = "Learning Object" Then
                Me.lvLearningObjecAccessedLib.Enabled = True

                TimerAnimation.Start()
                If Me.lvLearningObjecAccessedLib.Location.Y = LIBRARY_LIST_VIEW_POSITION_Y_LEARNING_OBJECT Then
                    ResetView()
                    Me.lblVideoAccessedLib.Text = " Learning Objects Accessed By:"
                End If

                LoadObjectUsers(Me.lvLearningObjecAccessedLib, SelectedTreeNode)
            ElseIf Me.lblSelObjectType.Text = "Audio" Then
                Me.lvAudioAccessedLib.Enabled = True

                TimerAnimation.Start()
                If Me.lvAudioAccessedLib.Location.Y = LIBRARY_LIST_VIEW_POSITION_Y_AUDIO Then
                    ResetView()
                    Me.lblVideoAccessedLib.Text = " Audio Accessed By:"

                End If

                LoadObjectUsers(Me.lvAudioAccessedLib, SelectedTreeNode)
            ElseIf Me.lblSelObjectType.Text = "Image Collection" Then
                Me.lvImageAccessedLib.Enabled = True

                TimerAnimation.Start()

                If Me.lvImageAccessedLib.Location.Y = LIBRARY_LIST_VIEW_POSITION_Y_IMAGE Then
                    ResetView()
                    Me.lblVideoAccessedLib.Text = " Image Collections Accessed By:"

                End If

                LoadObjectUsers(Me.lvImageAccessedLib, SelectedTreeNode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collapsing swaps a category's icon back to the closed image 5. The root (image 4) returns
    ''' early, so it keeps its own icon.
    ''' </summary>
    Private Sub tvLibraryRecords_BeforeCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvLibraryRecords.BeforeCollapse
        If e.Node.ImageIndex = 4 Then Exit Sub

        e.Node.ImageIndex = 5
        e.Node.SelectedImageIndex = 5

    End Sub

    ''' <summary>
    ''' Expanding shows the open-category image 6. Records have no children and never raise this
    ''' event.
    ''' </summary>
    Private Sub tvLibraryRecords_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvLibraryRecords.BeforeExpand
        If e.Node.ImageIndex = 4 Then Exit Sub

        e.Node.ImageIndex = 6
        e.Node.SelectedImageIndex = 6

    End Sub

    ''' <summary>
    ''' Filter state for the user tab. intFilterBy records which combo changed last. customUserName
    ''' holds the text typed into the user combo, and GetCriteriaByUser prefers it over the selected
    ''' item.
    ''' </summary>
    Private intFilterBy As Integer = BY_USER
    Private customUserName As String = Nothing
    Private Sub cmbFilterByUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterByUser.TextChanged
        customUserName = Me.cmbFilterByUser.Text
    End Sub

    ''' <summary>
    ''' Type-ahead for the user combo. It opens the drop-down list, and leaves control keys such as
    ''' backspace to the default handling. The text before the caret plus the new character is
    ''' matched first exactly, then as a prefix. On a match the item is selected, and the untyped
    ''' remainder is highlighted so that the next key overwrites it. For example, with "alice" in
    ''' the list, text "al" and "i" typed, "ali" matches by prefix and "ce" is highlighted, since
    ''' SelectionStart is 3 and SelectionLength is 2. Setting Handled stops the key from being
    ''' inserted a second time.
    ''' </summary>
    Private Sub cmbFilterByUser_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFilterByUser.KeyPress
        Me.cmbFilterByUser.DroppedDown = True

        If Char.IsControl(e.KeyChar) Then
            Return
        End If

        Dim selectedIndex As Integer
        Dim searchString As String

        With Me.cmbFilterByUser
            searchString = .Text.Substring(0, .SelectionStart) & e.KeyChar

            selectedIndex = .FindStringExact(searchString)

            If selectedIndex = -1 Then
                selectedIndex = .FindString(searchString)
            End If

            If selectedIndex = -1 Then
                Return
            End If

            .SelectedIndex = selectedIndex
            .SelectionStart = searchString.Length
            .SelectionLength = .Text.Length - .SelectionStart
            e.Handled = True
        End With
    End Sub

    ''' <summary>
    ''' Load sets DataSource and SelectedItem, which raise this event. The formLoaded guard keeps
    ''' ParseRequestsLog from running before the form is ready. Picking from the list switches to
    ''' user filtering and discards the typed override.
    ''' </summary>
    Private Sub cmbFilterByUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterByUser.SelectedIndexChanged
        If Not Me.formLoaded Then
            Exit Sub
        End If

        intFilterBy = BY_USER
        customUserName = Nothing

        ParseRequestsLog()
    End Sub

    ''' <summary>
    ''' Switches to domain filtering. GetCriteriaByUser then ignores the user combo and uses the
    ''' selected domain.
    ''' </summary>
    Private Sub cmbFilterByDomain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterByDomain.SelectedIndexChanged
        If Not Me.formLoaded Then
            Exit Sub
        End If
        intFilterBy = BY_DOMAIN
        ParseRequestsLog()
    End Sub

    ''' <summary>
    ''' Load sets both user-tab dates while formLoaded is still False, so those changes do not
    ''' trigger a parse.
    ''' </summary>
    Private Sub dtpDateUser_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDateFromUser.ValueChanged, dtpDateToUser.ValueChanged
        If Not Me.formLoaded Then
            Exit Sub
        End If
        ParseRequestsLog()
    End Sub

    ''' <summary>
    ''' A click within 10 px of the left edge lands on the state image. That click acts like a
    ''' double-click, so the open/closed box toggles with one click. The members of sender are
    ''' late-bound here.
    ''' </summary>
    Private Sub lvAccessed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvImageAccessedUser.Click, lvVideoAccessedUser.Click, lvAudioAccessedUser.Click
        If sender.PointToClient(sender.MousePosition).X < 10 Then
            lvAccessed_DoubleClick(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Toggles a record row between showing and hiding its chapter rows. It first selects the item
    ''' under the mouse. The row's CVListViewTag holds the chapters as [title, count] ArrayLists,
    ''' plus an Expanded flag that is written back to the tag. Rows without a tag, such as the bold
    ''' "Title" header or the chapter rows, fail the cast and are dropped silently by the empty
    ''' Catch. State image 0 is the open box and 1 the closed box, matching the order used in
    ''' InitializeImageLists.
    ''' </summary>
    Private Sub lvAccessed_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvAudioAccessedUser.DoubleClick, lvVideoAccessedUser.DoubleClick, lvImageAccessedUser.DoubleClick
        Dim _sender As ListView = CType(sender, ListView)

        _sender.SelectedItems.Clear()

        Dim clickedItem As ListViewItem = _sender.GetItemAt( _
            _sender.PointToClient( _
            Control.MousePosition).X, _
            _sender.PointToClient( _
            Control.MousePosition).Y)
        If clickedItem IsNot Nothing Then
            clickedItem.Selected = True
        End If

        If _sender.SelectedItems.Count > 0 Then
            Try
                Dim tagArray As CVListViewTag =
                    CType(_sender.SelectedItems(0).Tag,
                    CVListViewTag)
                If tagArray.Expanded = False Then
                    tagArray.Expanded = True
                    With tagArray
                        For j As Integer = 0 To .SubObjects.Count - 1
                            Dim tmpItem As New ListViewItem
                            tmpItem.Text = CType(.SubObjects(j), ArrayList).Item(0)
                            tmpItem.SubItems.Add(CType(.SubObjects(j), ArrayList).Item(1))
                            If _sender.SelectedItems(0).Index = _sender.Items.Count Then
                                _sender.Items.Add(tmpItem)
                            Else
                                ' Inserting at index + 1 + j keeps the chapters in SubObjects
                                ' order directly below their record. For example, a record at row
                                ' 3 with two chapters gets them at rows 4 and 5.
                                _sender.Items.Insert(_sender.SelectedItems(0).Index + 1 + j, tmpItem)
                            End If
                        Next
                    End With
                    _sender.SelectedItems(0).Tag = tagArray
                    _sender.SelectedItems(0).StateImageIndex = 0
                Else
                    For j As Integer = 0 To tagArray.SubObjects.Count - 1
                        ' Each removal shifts the next chapter up into index + 1. This removes
                        ' exactly SubObjects.Count rows, which are the same contiguous rows that
                        ' expansion inserted.
                        _sender.Items.RemoveAt(_sender.SelectedItems(0).Index + 1)
                    Next
                    tagArray.Expanded = False
                    _sender.SelectedItems(0).Tag = tagArray
                    _sender.SelectedItems(0).StateImageIndex = 1
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub btnCloseUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseUser.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reloads both the library data and the request log from their sources, then rebuilds the
    ''' user-tab report and the library tree. The button is disabled and the busy cursor shown while
    ''' the parse runs on the UI thread.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        LoadLibraryContent()
        LoadRequestContent()

        btnRefresh.Enabled = False
        Me.Cursor = Cursors.AppStarting
        ParseRequestsLog()
        Me.Cursor = Cursors.Default
        btnRefresh.Enabled = True
        RefreshTreeView()
    End Sub

    Private Sub btnExportUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportUser.Click
        ExportToExcel()
    End Sub

    ''' <summary>
    ''' Adds one collapsed record row (closed box, state image 1) with its access count. It also
    ''' stores the chapter rows in a CVListViewTag, so that lvAccessed_DoubleClick can insert them
    ''' later without querying again. Chapter titles are indented by five spaces so that they read
    ''' as children of the record.
    ''' </summary>
    Private Function AddRecordToListView(ByVal targetView As ListView,
                                         ByVal recordRequestInfo As Global.UsageReport.CvRequestDataAccess.RecordRequestInfo) As System.Windows.Forms.ListViewItem
        Dim rootItem As ListViewItem
        Dim listViewItemTij As New CVListViewTag
        listViewItemTij.Expanded = False
        listViewItemTij.Title = recordRequestInfo.Record.Title
        listViewItemTij.Count = recordRequestInfo.AccessCount
        For Each chapter As CvRequestDataAccess.AttachedFileRequestInfo In recordRequestInfo.ChapterList
            Dim chapterTitle As ICvdbChapter =
                chapter.AttachedFile
            Dim tmpArray As New ArrayList
            tmpArray.Add(String.Format("     {0}", chapterTitle.Title))
            tmpArray.Add(chapter.AccessCount)
            listViewItemTij.SubObjects.Add(tmpArray)
        Next

        Dim tmpItem As New ListViewItem
        tmpItem.Text = recordRequestInfo.Record.Title
        tmpItem.Tag = listViewItemTij
        tmpItem.StateImageIndex = 1
        rootItem = tmpItem
        rootItem.SubItems.Add(CType(recordRequestInfo.AccessCount, String))
        targetView.Items.Add(rootItem)

        Return rootItem
    End Function

    ''' <summary>
    ''' Rebuilds the whole user tab. The criteria from the user filters is stored in the shared
    ''' CvRequestDataAccess.Criteria before any query, and every later Get call in this method
    ''' counts under it. The statistics list has one section per content type: a bold heading row,
    ''' its count rows, and a blank separator row. The per-type title lists and the last-access
    ''' panel follow. Any failure shows a message box, and the refresh button is re-enabled whether
    ''' or not the build succeeds.
    ''' </summary>
    Private Sub ParseRequestsLog()
        Try
            Dim criteria As CvReportCriteria =
                GetCriteriaByUser()


            CvRequestDataAccess.Criteria = criteria
            btnRefresh.Enabled = False

            ' Total number of videos accessed
            'Total number of video chapters accessed
            lvUsageStatistics.Items.Clear()
            lblUsageStatistics.Text = String.Format(" Usage Statistics for {0}", criteria.UserName)


            Dim tmp As ListViewItem = Nothing
            '=========VIDEO

            tmp = New ListViewItem("Videos")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Videos Accessed")
            ' "Accessed" rows count the records with detail requests of the type. "Downloaded"
            ' rows count binary requests. "Distinct" rows count attached files that were
            ' requested.
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetRecordRequestList(DetailRequests.Video).Count, String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Video Chapters Downloaded")
            ' Discovery binary requests are added into the video chapter download count. The sum
            ' is taken before the conversion to a string.
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetBinaryRequest(BinaryRequests.VideoChapter).Count +
                                       CvRequestDataAccess.GetDiscoveryBinaryRequest().Count, String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Distinct Video Chapters Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.VideoChapter).Count,
                                  String))
            lvUsageStatistics.Items.Add(tmp)


            ''Total number of audio items accessed
            lvUsageStatistics.Items.Add("")
            '=========AUDIO

            tmp = New ListViewItem("Audio Items")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Audio Items Accessed")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetRecordRequestList(DetailRequests.Audio).Count, String))
            lvUsageStatistics.Items.Add(tmp)
            ''Total number of audio chapters downloaded
            tmp = New ListViewItem("Audio Chapters Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetBinaryRequest(BinaryRequests.AudioChapter).Count, String))
            lvUsageStatistics.Items.Add(tmp)

            ''Total number of distinct audio chapters downloaded
            tmp = New ListViewItem("Distinct Audio Chapters Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.AudioChapter).Count,
                                   String))
            lvUsageStatistics.Items.Add(tmp)


            '''Total number of images collections accessed
            '''Total number of images downloaded
            '''Total number of distinct images downloaded
            lvUsageStatistics.Items.Add("")
            '=========IMAGES

            tmp = New ListViewItem("Images")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Image Collections Accessed")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetRecordRequestList(DetailRequests.ImageCollection).Count,
                                  String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Images Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetBinaryRequest(BinaryRequests.ImageFile).Count, String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Distinct Images Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.ImageFile).Count, String))
            lvUsageStatistics.Items.Add(tmp)

            '''Total number of learning objects accessed
            '''Total number of learning objects downloaded
            '''Total number of distinct learning object downloaded
            lvUsageStatistics.Items.Add("")
            '=========LEARNING OBJECTS

            tmp = New ListViewItem("Learning Objects")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Learning Objects Accessed")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetRecordRequestList(DetailRequests.LearningObject).Count,
                                   String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Learning Objects Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetBinaryRequest(BinaryRequests.LearningObjectFile).Count,
                                   String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Distinct Learning Objects Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetAttachedFileRequest(BinaryRequests.LearningObjectFile).Count,
                                   String))
            lvUsageStatistics.Items.Add(tmp)

            '''Total number of lessons accessed
            '''Total number of resources downloaded
            '''Total number of searches answered
            lvUsageStatistics.Items.Add("")
            '=========OTHER

            tmp = New ListViewItem("Other")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Lessons Accessed")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetLessonDetailRequestList().Count, String))
            lvUsageStatistics.Items.Add(tmp)

            tmp = New ListViewItem("Resources Downloaded")
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetBinaryRequest(BinaryRequests.ResourceFile).Count, String))
            lvUsageStatistics.Items.Add(tmp)
            tmp = New ListViewItem("Library Searches")
            ' Library searches are the sum of advanced and normal search requests.
            tmp.SubItems.Add(CType(CvRequestDataAccess.GetSearchRequest(SearchRequests.AdvanceSearch).Count +
                                       CvRequestDataAccess.GetSearchRequest(SearchRequests.Normal).Count, String))
            lvUsageStatistics.Items.Add(tmp)


            'Title of VIDEO accessed and number of times each title accessed by each user
            lblVideoAccessedUser.Text = String.Format(" Videos Accessed by {0}", criteria.UserName)
            lvVideoAccessedUser.Items.Clear()
            tmp = New ListViewItem("Title")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvVideoAccessedUser.Items.Add(tmp)
            ' Each record becomes a collapsed, expandable row, with its chapters kept in the row's
            ' tag.
            For Each objectRequest As CvRequestDataAccess.RecordRequestInfo In CvRequestDataAccess.GetRecordRequestInfoList(Global.UsageReport.DetailRequests.Video)
                AddRecordToListView(lvVideoAccessedUser, objectRequest)
            Next

            'Title of AUDIO accessed and number of times each title accessed by each user
            lblAudioAccessedUser.Text = String.Format(" Audio Accessed by {0}", criteria.UserName)
            lvAudioAccessedUser.Items.Clear()
            tmp = New ListViewItem("Title")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvAudioAccessedUser.Items.Add(tmp)
            For Each objectRequest As CvRequestDataAccess.RecordRequestInfo In CvRequestDataAccess.GetRecordRequestInfoList(Global.UsageReport.DetailRequests.Audio)
                AddRecordToListView(lvAudioAccessedUser, objectRequest)
            Next
            ''Title of IMAGE COLLECTION accessed and number of times each title accessed by each user
            lblImageAccessedUser.Text = String.Format(" Image Collections Accessed by {0}", criteria.UserName)
            lvImageAccessedUser.Items.Clear()
            tmp = New ListViewItem("Title")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvImageAccessedUser.Items.Add(tmp)
            For Each objectRequest As CvRequestDataAccess.RecordRequestInfo In CvRequestDataAccess.GetRecordRequestInfoList(Global.UsageReport.DetailRequests.ImageCollection)
                AddRecordToListView(lvImageAccessedUser, objectRequest)
            Next

            ''Title of LEARNING OBJECT accessed and number of times each title accessed by each user
            lblLearningObjectAccessedUser.Text = String.Format(" Learning Objects Accessed by {0}", criteria.UserName)
            lvLearningObjectAccessedUser.Items.Clear()
            tmp = New ListViewItem("Title")
            tmp.Font = New Font(tmp.Font, FontStyle.Bold)
            lvLearningObjectAccessedUser.Items.Add(tmp)
            ' Learning objects are added as plain rows without a tag. This list is also missing
            ' from the click and double-click handlers, so it has no chapter rows to expand.
            For Each objectRequest As CvRequestDataAccess.RecordRequestInfo In CvRequestDataAccess.GetRecordRequestInfoList(Global.UsageReport.DetailRequests.LearningObject)

                Dim tmpItem2 As New ListViewItem
                tmpItem2.Text = objectRequest.Record.Title
                tmp = tmpItem2
                tmp.SubItems.Add(CType(objectRequest.AccessCount, String))
                lvLearningObjectAccessedUser.Items.Add(tmp)
            Next

            lblLastAccessedUser.Text = " Last Accessed"
            lvLastUseUser.Items.Clear()
            ' The last binary request is preferred. The last lesson request is queried only when
            ' there is no binary request, and the list is disabled when neither exists.
            Dim lastBinaryRequest As CvRequestDataAccess.RecordBinaryRequestInfo =
                CvRequestDataAccess.GetLastRecordBinaryRequestInfo()

            Dim lastLessonRequest As CvRequestDataAccess.LessonDetailRequestInfo = Nothing
            If (lastBinaryRequest Is Nothing) Then
                lastLessonRequest = CvRequestDataAccess.GetLastLessonRequestInfo()
            End If

            If Not (lastBinaryRequest Is Nothing) Then
                tmp = New ListViewItem("Last Use Date")
                tmp.SubItems.Add(lastBinaryRequest.RequestInfo.RequestDate.ToLongDateString())
                lvLastUseUser.Items.Add(tmp)

                tmp = New ListViewItem("Last Use Time")
                tmp.SubItems.Add(lastBinaryRequest.RequestInfo.RequestTime.ToShortTimeString())
                lvLastUseUser.Items.Add(tmp)

                tmp = New ListViewItem("Last Accessed")
                tmp.SubItems.Add(lastBinaryRequest.Record.Title)
                lvLastUseUser.Items.Add(tmp)

                Me.lvLastUseUser.Enabled = True
            ElseIf Not (lastLessonRequest Is Nothing) Then
                tmp = New ListViewItem("Last Use Date")
                tmp.SubItems.Add(lastLessonRequest.RequestInfo.RequestDate.ToLongDateString())
                lvLastUseUser.Items.Add(tmp)

                tmp = New ListViewItem("Last Use Time")
                tmp.SubItems.Add(lastLessonRequest.RequestInfo.RequestTime.ToShortTimeString())
                lvLastUseUser.Items.Add(tmp)

                tmp = New ListViewItem("Last Accessed (Lesson)")
                tmp.SubItems.Add(lastLessonRequest.Lesson.Name)
                lvLastUseUser.Items.Add(tmp)
                Me.lvLastUseUser.Enabled = True

            Else
                'hide controls
                Me.lvLastUseUser.Enabled = False
            End If

        Catch ex As Exception
            MsgBox("An error has occurred whilst processing ElvaRia. Error: -1322" & ControlChars.NewLine & ControlChars.NewLine & ex.Message & ControlChars.NewLine & ControlChars.NewLine & ex.ToString, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try

        btnRefresh.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebinds both filter combos to freshly read user and domain lists. An "ALL USERS" or "ALL
    ''' DOMAINS" entry is inserted at index 0, as Load does.
    ''' </summary>
    Private Sub RefreshCriteriaDataSource()
        Dim clientNameList As List(Of CvRequestDataAccess.ClientNameInfo) =
            CvRequestDataAccess.GetClientNameList
        Dim clientName As New CvRequestDataAccess.ClientNameInfo

        clientName.FullName = "ALL USERS"
        clientNameList.Insert(0, clientName)

        cmbFilterByUser.DataSource = clientNameList

        'setting data for domain search option
        Dim clientDomainList As List(Of CvRequestDataAccess.DomainNameInfo) =
               CvRequestDataAccess.GetClientDomainList()
        Dim clientDomainName As New CvRequestDataAccess.DomainNameInfo

        clientDomainName.Name = "ALL DOMAINS"
        clientDomainList.Insert(0, clientDomainName)

        cmbFilterByDomain.DataSource = clientDomainList
    End Sub

    ''' <summary>
    ''' Writes the records nobody accessed, under the current criteria, to an XML file. The file has
    ''' one "Records" table with ID, Title and Type columns, filled in the order videos, audio,
    ''' image collections, learning objects. Records whose resources were downloaded count as
    ''' accessed for every type. The file goes into a Temp\Usage Report folder under the binary data
    ''' path, which is created when missing. Its name carries a 14-digit timestamp, so repeated runs
    ''' do not overwrite each other. The folder is then opened in the shell.
    ''' </summary>
    Private Sub PrintNotAccessedRecords()
        Using [lib] As DataSet = New DataSet()
            [lib].Tables.Add("Records")
            [lib].Tables("Records").Columns.Add("ID")
            [lib].Tables("Records").Columns.Add("Title")
            [lib].Tables("Records").Columns.Add("Type")

            Dim recordWithResourceAccessList As List(Of Integer) = GetRecordResourceAccessed()

            'Lesson notaccessed (video)
            Dim recordList As List(Of CvdbRecord) =
                GetRecordNotAccessedList(DetailRequests.Video,
                                         ClkPackage.ObjectType.Video,
                                         recordWithResourceAccessList)

            SaveToDataSet(recordList, [lib])

            'Lesson notaccessed (audio)
            Dim recordListAudio As List(Of CvdbRecord) =
                GetRecordNotAccessedList(DetailRequests.Audio,
                                         ClkPackage.ObjectType.Audio,
                                         recordWithResourceAccessList)

            SaveToDataSet(recordListAudio, [lib])

            'Lesson notaccessed (image group)
            Dim recordListImageGroup As List(Of CvdbRecord) =
                GetRecordNotAccessedList(DetailRequests.ImageCollection,
                                         ClkPackage.ObjectType.Resource,
                                         recordWithResourceAccessList)

            SaveToDataSet(recordListImageGroup, [lib])

            'Lesson notaccessed (learning object)
            Dim recordListLearningObj As List(Of CvdbRecord) =
                GetRecordNotAccessedList(DetailRequests.LearningObject,
                                         ClkPackage.ObjectType.LearningObject,
                                         recordWithResourceAccessList)

            SaveToDataSet(recordListLearningObj, [lib])

            Dim tmpPath As String = String.Format("{0}Temp\Usage Report\", CvLibraryServerInfo.BinaryDataPath)
            If (System.IO.Directory.Exists(tmpPath) = False) Then
                System.IO.Directory.CreateDirectory(tmpPath)
            End If

            Dim strXMLLocation As String = String.Format("{0}RecordsNotAccessed_{1}.xml", tmpPath, DateTime.Now.ToString("yyyyMMddHHmmss"))
            [lib].WriteXml(strXMLLocation)
            Process.Start(tmpPath)

        End Using
    End Sub

    ''' <summary>
    ''' Turns resource-file downloads into record IDs. The distinct IDs of downloaded binary files
    ''' (requests without a file are skipped) are joined with the keys of
    ''' CvLibraryData.ResourceList, and the distinct owning RecordIDs are returned. For example,
    ''' downloads of resources 7, 7 and 9, where both resources belong to record 3, return just [3].
    ''' </summary>
    Private Function GetRecordResourceAccessed() As List(Of Integer)
        'Get resource that accessed and record id
        Dim resourceBinaryRequest As List(Of CvBinaryRequest) =
            CvRequestDataAccess.GetBinaryRequest(BinaryRequests.ResourceFile)

        Dim resourceIDList As IEnumerable(Of Integer) =
            (From resourceBinaryAccess As CvBinaryRequest In resourceBinaryRequest
            Where Not resourceBinaryAccess.BinaryFile Is Nothing
            Order By resourceBinaryAccess.BinaryFile.ID
            Select resourceBinaryAccess.BinaryFile.ID
            ).Distinct

        Dim recordWithResourceAccessList As IEnumerable(Of Integer) =
            (From resourcePair As KeyValuePair(Of Integer, ClkPackage.Resource) In CvLibraryData.ResourceList
             Join resourceID As Integer In resourceIDList
             On resourcePair.Key Equals resourceID
             Order By resourcePair.Value.RecordID
             Select resourcePair.Value.RecordID).Distinct

        Return recordWithResourceAccessList.ToList()
    End Function

    ''' <summary>
    ''' Makes two anti-joins, each a Group Join followed by DefaultIfEmpty and a check for the empty
    ''' default. The first keeps the records of objectType that have no detail request of
    ''' detailRequestType. The second drops any record whose ID appears in
    ''' recordWithResourceAccessList, because DefaultIfEmpty on Integer yields 0 only when no ID
    ''' matched. The survivors are sorted by title, then ID.
    ''' </summary>
    Private Function GetRecordNotAccessedList(ByVal detailRequestType As DetailRequests,
                                              ByVal objectType As ClkPackage.ObjectType,
                                              ByVal recordWithResourceAccessList As List(Of Integer)) As List(Of CvdbRecord)

        Dim accessedRecordList As List(Of CvdbRecord) = CvRequestDataAccess.GetRecordRequestList(detailRequestType)
        Dim recordNotAccessList As IEnumerable(Of CvdbRecord) =
            (From recordPair As KeyValuePair(Of Integer, CvdbRecord) In CvLibraryData.RecordList
           Where recordPair.Value.Package_Type = objectType
           Group Join accessedRecord As CvdbRecord In accessedRecordList
           On recordPair.Key Equals accessedRecord.ID
           Into AccessedList = Group
           From recordNotAccess As CvdbRecord In AccessedList.DefaultIfEmpty()
           Where recordNotAccess Is Nothing
           Select recordPair.Value
           )


        Dim sortedRecordList As IEnumerable(Of CvdbRecord) =
            (From record As CvdbRecord In recordNotAccessList
            Group Join accessedRecordID As Integer In recordWithResourceAccessList
             On record.ID Equals accessedRecordID
            Into AccessedList = Group
            From accessedRecordID As Integer In AccessedList.DefaultIfEmpty()
            Where accessedRecordID = 0
            Order By record.Title, record.ID
            Select [record]
            )

        Return sortedRecordList.ToList()
    End Function

    ''' <summary>
    ''' Appends one row per record to the "Records" table. The values are passed positionally, so
    ''' the order must match the ID, Title, Type column order created in PrintNotAccessedRecords.
    ''' </summary>
    Private Sub SaveToDataSet(ByVal recordList As List(Of CvdbRecord),
                               ByVal destDsLib As DataSet)
        Dim destTable As DataTable = destDsLib.Tables("Records")
        For Each myRecord As CvdbRecord In recordList
            destTable.Rows.Add(myRecord.ID, myRecord.Title, myRecord.Package_Type.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Exposes this form to the export controller as its IProgressDisplayer through a service
    ''' container, then subscribes to the end events. Those events are the only place the export
    ''' button is re-enabled. UnregisterControllers detaches the same handlers before it disposes
    ''' the controller.
    ''' </summary>
    Private Sub RegisterControllers()
        Dim services As New System.ComponentModel.Design.ServiceContainer()
        services.AddService(GetType(IProgressDisplayer), Me)

        Me.exporter = New CvExportController(services)

        AddHandler Me.exporter.ProcedureAborted, AddressOf OnExportAborted
        AddHandler Me.exporter.ProcedureFinished, AddressOf OnExportFinished
    End Sub

    Private Sub UnregisterControllers()
        If Not Me.exporter Is Nothing Then

            RemoveHandler Me.exporter.ProcedureAborted, AddressOf OnExportAborted
            RemoveHandler Me.exporter.ProcedureFinished, AddressOf OnExportFinished

            Me.exporter.Dispose()
        End If
    End Sub
#End Region
#Region "Export User Report"
    ''' <summary>
    ''' Offers a generated file name. On OK it disables the export button and starts the exporter
    ''' with that destination. The result arrives later through OnExportFinished or OnExportAborted,
    ''' which re-enable the button. Failures while starting are logged and shown in a message box.
    ''' </summary>
    Private Function ExportToExcel() As Boolean
        Try

            Me.sfdSaveReport.FileName = CvExportController.GenerateExcelFileName()
            Dim dr As DialogResult = Me.sfdSaveReport.ShowDialog(Me)
            If dr = DialogResult.OK Then
                ' Initialize user interface
                CvUiUtil.UpdateControlEnableStatus(Me.btnExportUser, False)

                Dim strExportPath As String =
                    Me.sfdSaveReport.FileName

                Me.exporter.DestinationFilePath = strExportPath
                Me.exporter.Start(Nothing)
            End If

        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while export data to Excel.",
                                                         "{C390CB31-E1A1-445d-9645-46CB8D004D9F}")
            MsgBox(ex.ToString(), MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the message for an aborted export. With no exception it shows generic advice plus
    ''' any event message. A ThreadAbortException is reported as a cancellation by the user. Any
    ''' other exception shows the event message when one is present, or generic advice otherwise,
    ''' followed by the exception text. A ThreadAbortException raised inside this handler is
    ''' rethrown, while other errors here are only logged.
    ''' </summary>
    Private Sub OnExportAborted(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim message As String = String.Empty
        Dim args As CvEventArgs = Nothing
        Try
            args = DirectCast(e, CvEventArgs)
            If (args.Exception Is Nothing) Then
                message = "ElvaRia Usage Report encountered an error in the export process." &
                    ControlChars.NewLine & ControlChars.NewLine &
                    "Please restart the program and try again later." &
                    ControlChars.NewLine & ControlChars.NewLine &
                    "If the problem remains please contact ElvaRia Support."
                If (Not String.IsNullOrEmpty(args.Message)) Then
                    message &= ControlChars.NewLine & ControlChars.NewLine &
                        "Error details: " & ControlChars.NewLine & args.Message
                End If
            ElseIf (TypeOf args.Exception Is System.Threading.ThreadAbortException) Then
                message = "ElvaRia Usage Report export process was aborted by the user."
            Else
                message = "ElvaRia Usage Report encountered an error in the export process." & ControlChars.NewLine & ControlChars.NewLine
                If (String.IsNullOrEmpty(args.Message)) Then
                    message &= "Please restart the program and try again later." & ControlChars.NewLine & ControlChars.NewLine &
                        "If the problem remains, please contract ElvaRia Tech Support Team for further assisstance." & ControlChars.NewLine & ControlChars.NewLine
                Else
                    message &= args.Message & ControlChars.NewLine & ControlChars.NewLine
                End If
                message &= "Error details: " & ControlChars.NewLine & args.Exception.Message
            End If

            CvUiUtil.ShowMessage(Me, message, Me.Text, MessageBoxIcon.Error, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)

            ' Initialize user interface
            CvUiUtil.UpdateControlEnableStatus(Me.btnExportUser, True)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while handling export aborted event.",
                                                         "{1781CEC9-37F9-466d-B5E1-AC70685D9BBA}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the exported file with its shell association. If that fails, the success message with
    ''' the saved path is shown instead, and the export button is re-enabled either way.
    ''' </summary>
    Private Sub OnExportFinished(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim exporter As CvExportController = Nothing
        Try
            exporter = DirectCast(sender, CvExportController)

            Try
                Process.Start(exporter.DestinationFilePath)
            Catch ex As Exception
                ' If destination file path is a file on a network drive and user doesn't have enough privilege
                ' to read content of the network shared folder, exception can be thrown while calling Windows API to
                ' to show the file in a windows application
                ' Suppress this exception by show a message to user rather than propagating the exception to the outer error handling block
                CvUiUtil.ShowMessage(Me,
                                     "Export ElvaRia Usage Report successfully." & ControlChars.NewLine & ControlChars.NewLine &
                                     "Report has been saved to file: " & ControlChars.NewLine & exporter.DestinationFilePath,
                                     Me.Text, MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            End Try

            ' Initialize user interface
            CvUiUtil.UpdateControlEnableStatus(Me.btnExportUser, True)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while handler export finished event.",
                                                         "{BF1FB523-B1E3-4d70-A557-4C4E1849697A}")
        End Try
    End Sub
#End Region
#Region "UsageReport"
    ''' <summary>
    ''' Created in the constructor by RegisterControllers and used by ExportToExcel.
    ''' </summary>
    Private exporter As CvExportController
    ''' <summary>
    ''' False until Load finishes. It stops the filter and date handlers from parsing while Load is
    ''' still setting up the controls.
    ''' </summary>
    Private formLoaded As Boolean = False

#Region "Public Methods"
    ''' <summary>
    ''' Order matters here. InitializeComponent creates imgList2 before InitializeImageLists adds to
    ''' it. The request log file is created before any later refresh reads it. The exporter is
    ''' registered last, once the form exists to serve as its progress displayer.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitializeImageLists()
        CreateSourceFileIfNotExists()

        RegisterControllers()
    End Sub
#End Region
#Region "Handles"
    ''' <summary>
    ''' Runs its body only once. It loads both data sources and sets the captions. Both tabs get a
    ''' default range from six months ago to today. The initial criteria covers all users and all
    ''' domains, and each combo is bound with its "ALL" entry first and selected. ParseRequestsLog
    ''' then fills the user tab. The tree only gets a placeholder here, and is built when the
    ''' library tab is first shown.
    ''' </summary>
    Private Sub UsageReportForm_Load(ByVal sender As Object,
                                     ByVal e As System.EventArgs) _
        Handles MyBase.Load

        If (Me.formLoaded) Then
            Return
        End If

        LoadLibraryContent()
        LoadRequestContent()

        lblLibraryRecords.Text = " My Library:"
        lblVideoAccessedLib.Text = " Videos Accessed:"
        lblLearningObjectAccessedLib.Text = " Learning Objects Accessed:"
        lblAudioAccessedLib.Text = " Audio Accessed:"
        lblImageAccessLib.Text = " Image Collections Accessed:"

        ' These assignments raise ValueChanged. The user-tab handler exits because formLoaded is
        ' still False, and the library-tab handler acts only when tab 1 is selected.
        Me.dtpDateFromUser.Value = DateTime.Today.AddMonths(-6)
        Me.dtpDateToUser.Value = DateTime.Today
        Me.dtpDateFromLib.Value = DateTime.Today.AddMonths(-6)
        Me.dtpDateToLib.Value = DateTime.Today


        Dim criteria As New CvReportCriteria()
        criteria.DateFrom = Me.dtpDateFromUser.Value
        criteria.DateTo = Me.dtpDateToUser.Value
        criteria.Domain = "ALL DOMAINS"
        criteria.UserName = "ALL USERS"
        CvRequestDataAccess.Criteria = criteria

        'setting data for user email option
        Dim clientNameList As List(Of CvRequestDataAccess.ClientNameInfo) =
               CvRequestDataAccess.GetClientNameList()
        Dim clientName As New CvRequestDataAccess.ClientNameInfo

        clientName.FullName = "ALL USERS"

        clientNameList.Insert(0, clientName)
        Me.cmbFilterByUser.DisplayMember = "FullName"
        Me.cmbFilterByUser.ValueMember = "FullName"
        Me.cmbFilterByUser.DataSource = clientNameList
        cmbFilterByUser.SelectedItem = clientName

        'setting data for domain search option
        Dim clientDomainList As List(Of CvRequestDataAccess.DomainNameInfo) =
               CvRequestDataAccess.GetClientDomainList()
        Dim clientDomainName As New CvRequestDataAccess.DomainNameInfo

        clientDomainName.Name = "ALL DOMAINS"
        clientDomainList.Insert(0, clientDomainName)
        Me.cmbFilterByDomain.DisplayMember = "Name"
        Me.cmbFilterByDomain.ValueMember = "Name"
        Me.cmbFilterByDomain.DataSource = clientDomainList
        cmbFilterByDomain.SelectedItem = clientDomainName

        ParseRequestsLog()
        Me.tvLibraryRecords.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Loading data. Please wait  ...                                                                        ")})
        Me.tvLibraryRecords.Refresh()
        Me.formLoaded = True

    End Sub

    ''' <summary>
    ''' Both tabs share one static criteria, so each switch rebuilds it for the tab now shown. On
    ''' the library tab an empty type filter is set to "All". That raises
    ''' cmbFilterByType_SelectedIndexChanged and builds the tree.
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        If (Me.tabMain.SelectedIndex = 0) Then
            CvRequestDataAccess.Criteria = GetCriteriaByUser()
        ElseIf (Me.tabMain.SelectedIndex = 1) Then
            CvRequestDataAccess.Criteria = GetCriteriaByContent()
            If (String.IsNullOrEmpty(Me.cmbFilterByType.SelectedItem)) Then
                Me.cmbFilterByType.SelectedItem = "All"
            End If
        End If
    End Sub
#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Reloads the library data. FileNotFoundException is caught before IOException because it
    ''' derives from it, so it gets its own "file not found" message. Other failures are logged and
    ''' shown as warnings rather than thrown, while ThreadAbortException is rethrown.
    ''' </summary>
    Private Sub LoadLibraryContent()
        Try
            CvLibraryData.Refresh()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As System.IO.FileNotFoundException
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{82D3E0BF-87B0-4495-87F7-06BE466830C6}")

            Dim strError As String = Nothing
            strError = String.Format("ElvaRia database file could not be found:{0}{0}{1}{0}{0}Please contact your system administrator.", ControlChars.NewLine, CvLibraryServerInfo.DatabaseFilePath)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As System.IO.IOException
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{D3A732F0-E389-4093-8F28-0E15024E1BC3}")

            Dim strError As String = Nothing
            strError = String.Format("An error has occurred whilst accessing ElvaRia database.{0}{0}{1}{0}{0}Error: {2}", ControlChars.NewLine, CvLibraryServerInfo.DatabaseFilePath, ex.Message)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{F561313D-E178-4673-A0EB-29A28BB656A7}")

            Dim strError As String = Nothing
            strError = String.Format("An error has occurred whilst loading ElvaRia content.{0}{0}{1}", ControlChars.NewLine, ex.Message)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the request log, handling errors in the same layered way as LoadLibraryContent, with
    ''' messages that name the request log path.
    ''' </summary>
    Private Sub LoadRequestContent()
        Try
            CvRequestData.Refresh()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As System.IO.FileNotFoundException
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{9501E808-2770-4858-9E59-DED0D2613CE7}")

            Dim strError As String = Nothing
            strError = String.Format("ElvaRia Publisher Service request log could not be found:{0}{0}{1}{0}{0}Error: -1320{0}{0}Please contact your system administrator.", ControlChars.NewLine, CvLibraryServerInfo.RequestLogFilePath)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As System.IO.IOException
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{041E8B17-E3A0-4FDD-B1C4-8B3E671712CC}")

            Dim strError As String = Nothing
            strError = String.Format("An error has occurred whilst processing ElvaRia Publisher Service request log.{0}{0}{1}{0}{0}Error: {2}", ControlChars.NewLine, CvLibraryServerInfo.RequestLogFilePath, ex.Message)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{739B8B7B-AA97-48F1-A99D-B476D3B24C4D}")

            Dim strError As String = Nothing
            strError = String.Format("An error has occurred whilst processing ElvaRia Publisher Service statistics. Error: -1322{0}{0}{1}", ControlChars.NewLine, ex.Message)
            MessageBox.Show(Me, strError, "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty request log file when none exists, closing it at once. Later reads then
    ''' find an empty log rather than a missing file.
    ''' </summary>
    Private Function CreateSourceFileIfNotExists() As Boolean
        If (System.IO.File.Exists(CvLibraryServerInfo.RequestLogFilePath) = False) Then
            Using outFile As New IO.FileStream(CvLibraryServerInfo.RequestLogFilePath, IO.FileMode.OpenOrCreate)
            End Using
        End If
    End Function

    ''' <summary>
    ''' The open box must be added first and the closed box second. StateImageIndex 0 means expanded
    ''' and 1 means collapsed throughout the form.
    ''' </summary>
    Private Sub InitializeImageLists()
        Me.imgList2.Images.Add(My.Resources.VideoAccessedUserIcon.OpenBox)
        Me.imgList2.Images.Add(My.Resources.VideoAccessedUserIcon.CloseBox)
    End Sub

    ''' <summary>
    ''' Builds the user-tab criteria from the user-tab dates. In user mode, typed text wins, then
    ''' the selected item's Name, then the raw combo text, and an empty result becomes "ALL USERS";
    ''' the domain is always "ALL DOMAINS". In domain mode, the user is "ALL USERS" and the domain
    ''' comes from the selected item. A ThreadAbortException returns Nothing, and any other error is
    ''' logged and returns a blank criteria.
    ''' </summary>
    Private Function GetCriteriaByUser() As CvReportCriteria
        Try
            Dim criteria As CvReportCriteria
            criteria = New CvReportCriteria()
            criteria.DateFrom = Me.dtpDateFromUser.Value
            criteria.DateTo = Me.dtpDateToUser.Value

            Dim userInfo As CvRequestDataAccess.ClientNameInfo
            If (intFilterBy = BY_USER) Then
                userInfo = CType(Me.cmbFilterByUser.SelectedItem, CvRequestDataAccess.ClientNameInfo)
                If Not String.IsNullOrEmpty(customUserName) Then
                    criteria.UserName = customUserName
                Else
                    If Not userInfo Is Nothing Then
                        criteria.UserName = userInfo.Name
                    Else
                        criteria.UserName = Me.cmbFilterByUser.Text
                    End If
                End If

                If String.IsNullOrEmpty(criteria.UserName) Then
                    criteria.UserName = "ALL USERS"
                End If

                criteria.Domain = "ALL DOMAINS"
            Else
                criteria.UserName = "ALL USERS"

                Dim domainInfo As CvRequestDataAccess.DomainNameInfo =
                    CType(Me.cmbFilterByDomain.SelectedItem, CvRequestDataAccess.DomainNameInfo)

                criteria.Domain = domainInfo.Name
            End If

            Return criteria
        Catch ex As Threading.ThreadAbortException
            Return Nothing
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{B7C0B460-6485-4f83-921F-4EE753F13DBB}")

            Return New CvReportCriteria()
        End Try
    End Function

    ''' <summary>
    ''' Library-tab criteria: only the library date range applies, and users and domains are always
    ''' "ALL USERS" and "ALL DOMAINS".
    ''' </summary>
    Private Function GetCriteriaByContent() As CvReportCriteria
        Try
            Dim criteria As CvReportCriteria
            criteria = New CvReportCriteria()

            criteria.DateFrom = Me.dtpDateFromLib.Value
            criteria.DateTo = Me.dtpDateToLib.Value
            criteria.Domain = "ALL DOMAINS"
            criteria.UserName = "ALL USERS"

            Return criteria
        Catch ex As Threading.ThreadAbortException
            Return Nothing
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
                                                         "{6E46C8C1-9CD5-4688-A00B-900DDE0FE9D9}")
            Return New CvReportCriteria()
        End Try
    End Function
#End Region
#End Region
End Class
