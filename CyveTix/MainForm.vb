' Drives the main window of the Exchange client: it finds the local library database, fills a tree
' with its categories, lists qualifying videos for a chosen category, and opens an upload dialog
' for one video after checks against the online service. On load, ReadLocalLibraryLocation sets
' the shared database path, the tree is built from that database, and proxy validation runs on a
' thread pool thread. Only the validator's ProcessCompleted event leads on to authorization and
' then to four background loaders that fill the category, channel, rating and series lists. Those
' lists are exposed through read-only properties, each guarded by its own lock object.
' InitialiseLibraryServer, the tree's AfterSelect handler and GetLibraryVideoWithSizeAndDuration
' each open their own connection from the shared path and close it before leaving. Sign-out
' navigates a separate WebBrowser and closes the form once that navigation finishes.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports ElvaRia
Imports ElvaRia.Library.Api.Client.Models
Imports ElvaRia.Exchange.Client.Component
Imports ElvaRia.Exchange.Client.Component.Models
Imports System.Threading.Tasks

<System.CLSCompliant(False)> _
Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Class Fields & Properties"
    ''' <summary>
    ''' Set by ReadLocalLibraryLocation and read by every method that builds a Database; being
    ''' Shared, it holds one value for all MainForm instances.
    ''' </summary>
    Private Shared _dbPath As String = Nothing

    ''' <summary>
    ''' One lock per list. The lock objects are Shared while the lists they guard belong to each
    ''' form instance, so loaders on different forms also wait on each other.
    ''' </summary>
    Private Shared _categoryLock As New Object()
    Private Shared _channelLock As New Object()
    Private Shared _ratingLock As New Object()
    Private Shared _seriesLock As New Object()

    ''' <summary>
    ''' Filled by the background loaders, and by AddSeriesToCache for series. Nothing here clears
    ''' them, so each loader call appends to what is already there.
    ''' </summary>
    Private _categories As New List(Of NewHomeCategory)()
    Private _channels As New List(Of MediaChannel)()
    Private _ratings As New List(Of MasterRatingItem)()
    Private _series As New List(Of VideoSeries)()

    ''' <summary>
    ''' Declared WithEvents so SignOutBrowser_Navigated can handle its Navigated event. It is
    ''' assigned in MainForm_Load, before any sign-out click can navigate it.
    ''' </summary>
    Private WithEvents signOutBrowser As System.Windows.Forms.WebBrowser = Nothing

    ''' <summary>
    ''' The lock covers only the read of the field. The caller receives the same list the loader
    ''' appends to, not a snapshot, so its contents can still grow after the property returns, and
    ''' it stays empty if online loading never ran. The three properties below work the same way.
    ''' </summary>
    Public ReadOnly Property MasterExchangeCategories() As IEnumerable(Of NewHomeCategory)
        Get
            SyncLock (_categoryLock)
                Return _categories
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property MasterBroadcastChannels() As IEnumerable(Of MediaChannel)
        Get
            SyncLock (_channelLock)
                Return _channels
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property MasterVideoRatings() As IEnumerable(Of MasterRatingItem)
        Get
            SyncLock (_ratingLock)
                Return _ratings
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property MasterExchangeSeries() As IEnumerable(Of VideoSeries)
        Get
            SyncLock (_seriesLock)
                Return _series
            End SyncLock
        End Get
    End Property

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Get all video broadcast Channels contains in the ElvaRia Exchange.
    ''' </summary>
    ''' <remarks>This method should be run in a background thread.</remarks>
    Private Sub LoadExchangeChannelsAsync()
        ' The service call runs on a task, so the caller returns at once. The lock is held only
        ' around AddRange, so readers never wait on the network call itself.
        Task.Factory.StartNew(Sub()

                                  Dim channelArray = ExchangeServiceProvider.Instance.ExchangeVideoManager.GetBroadcastChannels()

                                  SyncLock (_channelLock)

                                      _channels.AddRange(channelArray)

                                  End SyncLock
                              End Sub)
    End Sub

    ''' <summary>
    ''' Get all exchange categories and subcategories contains in the ElvaRia Exchange.
    ''' </summary>
    ''' <remarks>This method should be run in a background thread.</remarks>
    Private Sub LoadMasterExchangeCategoriesAsync()
        Task.Factory.StartNew(Sub()

                                  ' Categories come back already formatted by
                                  ' GetAllFormattedCategories and are appended unchanged.
                                  Dim categoryArray = ExchangeServiceProvider.Instance.ExchangeVideoManager.GetAllFormattedCategories()

                                  SyncLock (_categoryLock)

                                      _categories.AddRange(categoryArray)

                                  End SyncLock
                              End Sub)
    End Sub

    ''' <summary>
    ''' Get all exchange ratings contains in the ElvaRia Exchange.
    ''' </summary>
    Private Sub LoadMasterRatingsAsync()
        Task.Factory.StartNew(Sub()

                                  Dim arrayRatings = ExchangeServiceProvider.Instance.ExchangeVideoManager.GetVideoRatings()

                                  ' A null or empty result leaves the ratings list untouched. Each
                                  ' rating becomes a MasterRatingItem whose DisplayName joins name
                                  ' and code; for example, Name "General" and Code "G" give
                                  ' "General (G)". The lock is taken per item, so a reader can see
                                  ' a partly filled list.
                                  If (Not arrayRatings Is Nothing AndAlso arrayRatings.Count > 0) Then
                                      For Each rating In arrayRatings
                                          Dim masterRating = New MasterRatingItem()
                                          masterRating.Id = rating.Id
                                          masterRating.DisplayName = String.Format("{0} ({1})", rating.Name, rating.Code)
                                          SyncLock (_ratingLock)

                                              _ratings.Add(masterRating)

                                          End SyncLock
                                      Next

                                  End If

                              End Sub)
    End Sub

    ''' <summary>
    ''' Get all exchange series contains in the ElvaRia Exchange.
    ''' </summary>
    Private Sub LoadMasterSeriesAsync()
        Task.Factory.StartNew(Sub()
                                  ' Series are appended exactly as returned. AddSeriesToCache
                                  ' appends to the same list later.
                                  Dim series = ExchangeServiceProvider.Instance.ExchangeVideoManager.GetVideoSeries()

                                  SyncLock (_seriesLock)

                                      _series.AddRange(series)

                                  End SyncLock

                              End Sub)
    End Sub

    ''' <summary>
    ''' Builds the category tree from the library database synchronously on the calling thread. If
    ''' the database file is missing, it tells the user and exits the application instead.
    ''' </summary>
    Private Sub InitialiseLibraryServer()
        Dim strMessage As String

        'Read access is limited to the DB path, may fail from non-admin accounts.

        If Not File.Exists(_dbPath) Then
            strMessage = "ElvaRia Exchange client could not detect the ElvaRia Library Manager application." & vbNewLine & vbNewLine & _
                         "Please ensure that you are able to manage the ElvaRia Library Server from this computer." & vbNewLine & vbNewLine & _
                         "If the problem persists, please contact your system administrator."

            MsgBox(strMessage, MsgBoxStyle.Exclamation, "ElvaRia Exchange")

            ' Application.Exit does not end this method, so the Return is needed to skip the
            ' database work below.
            Me.Hide()
            Application.Exit()
            Return
        End If

        ' GetConnection may return Nothing. The whole build is then skipped and the tree keeps
        ' whatever state it already had.
        Dim objDatabase As New Database(_dbPath)
        Dim connection As OleDbConnection = objDatabase.GetConnection()


        If connection IsNot Nothing Then
            connection.Open()

            ' Clearing first lets a repeated call rebuild from scratch. BeginUpdate holds off
            ' repainting while the recursion adds every node.
            localServerTreeView.Nodes.Clear()
            localServerTreeView.BeginUpdate()

            ' Title from CVlicense.CVPublisherTitle.
            Dim cvLicense As New FenviNor.CvLicense

            ' Create Node for CVPublisherTitle.
            Dim titleTreeNode As New TreeNode

            ' Tag 0 marks the root: AfterSelect exits on it without querying videos. The same 0 is
            ' passed below as the ParentID whose rows form the top level.
            titleTreeNode.Tag = 0
            titleTreeNode.Text = cvLicense.Name
            ' Image 0 identifies the root to the BeforeCollapse and BeforeExpand handlers, which
            ' leave its icon unchanged.
            titleTreeNode.ImageIndex = 0
            titleTreeNode.SelectedImageIndex = 0
            localServerTreeView.Nodes.Add(titleTreeNode)

            ' Walks the whole category hierarchy over this one open connection, so the connection
            ' must stay open until the call returns.
            AddSubCategories(titleTreeNode, 0, connection)

            localServerTreeView.EndUpdate()

            ' Expand Nodes
            localServerTreeView.TopNode.Expand()

            ' Close DB Connection
            connection.Close()
            connection.Dispose()


            'Now that treeview be filled with root nodes.
            localServerTreeView.Enabled = True
            localServerTreeView.Visible = True
            localServerTreeView.Show()
        End If
    End Sub

    ''' <summary>
    ''' Startup entry point. Without a database path it shows a message and exits; otherwise it
    ''' starts proxy validation in the background and then builds the tree, so the tree fills while
    ''' validation may still be running.
    ''' </summary>
    Private Sub InitialiseExchangeClient()
        If (Not ReadLocalLibraryLocation()) Then
            Dim strMessage = "ElvaRia Exchange could not detect the ElvaRia Publisher Server's remote administration details." & vbNewLine & vbNewLine & _
                             "Please ensure that you are able to manage the ElvaRia Publisher Server from this computer." & vbNewLine & vbNewLine & _
                             "If the problem persists, please contact your system administrator."

            MsgBox(strMessage, MsgBoxStyle.Exclamation, "ElvaRia Exchange")

            Application.Exit()
            Return
        End If

        ' Returns as soon as the validator is queued. Online loading happens later, from
        ' ProxyValidator_ProcessCompleted.
        ValidateProxySettingsAsync()
        InitialiseLibraryServer()
    End Sub

    Private Sub InitialiseOnlineResources()
        ' Runs entirely on a task. When an authorization code is present, it is exchanged for a
        ' token first, and any failure stops here before the loaders start, leaving the four
        ' Master lists empty. With no code, the exchange is skipped and loading starts directly.
        Task.Factory.StartNew(Sub()
                                  If (Not String.IsNullOrEmpty(ExchangeServiceProvider.Instance.AuthorizationManager.AuthorizationCode)) Then
                                      Dim tokenResponse = ExchangeServiceProvider.Instance.AuthorizationManager.ObtainAuthorizationTokenByCode()

                                      If (tokenResponse Is Nothing) Then
                                          MessageBox.Show(Me, String.Format("Contributing to ElvaRia Exchange is restricted due to unsuccessful user authentication.{0}{0}Please ensure that network connectivity is available and proxy settings is valid and then try again.", Environment.NewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                          Return
                                      ElseIf ((Not String.IsNullOrEmpty(tokenResponse.error)) AndAlso (String.IsNullOrEmpty(tokenResponse.access_token))) Then
                                          Dim errorMessage = String.Format("User authentication is unsuccessful.{0}{0}Reason: {1}.", Environment.NewLine, tokenResponse.error)
                                          MessageBox.Show(Me, errorMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                          Return
                                      End If
                                  End If

                                  ' Each loader starts its own task, so the four lists fill
                                  ' independently and in no set order.
                                  LoadMasterExchangeCategoriesAsync() 'Get ElvaRia Divisions And Categories
                                  LoadExchangeChannelsAsync() 'Get Exchange Channels
                                  LoadMasterRatingsAsync()
                                  LoadMasterSeriesAsync()
                              End Sub)
    End Sub
#End Region

#Region "MainForm control events"
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The sign-out browser is created before startup so it exists whenever the sign-out label
        ' is clicked. The landing page URL is set only after InitialiseExchangeClient returns.
        signOutBrowser = New WebBrowser()
        InitialiseExchangeClient()
        wbrLandingPage.Url = New Uri(ElvaRia.Resources.ExchangeLandingPage)
    End Sub

#End Region

#Region "Live, local library database values collection"

    ''' <summary>
    ''' Returns True only when a non-empty path was found. A null or empty path, or any exception
    ''' (which is logged), gives False, and InitialiseExchangeClient then exits.
    ''' </summary>
    Private Function ReadLocalLibraryLocation() As Boolean

        Try
            ' The Using block disposes the CvNetEx object right after the lookup, even if the
            ' lookup throws.
            Using cvNet As New FenviNor.CvNetEx()
                _dbPath = cvNet.GetLibraryServerDatabasePath()
            End Using

            If String.IsNullOrEmpty(_dbPath) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while retrieving the ElvaRia Publisher's database information.", "{910244E1-F132-4D63-B86A-774D9E4953DA}")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Adds one node per child of parentID, ordered by CategoryTitle, and recurses into each child
    ''' right after adding it. The tree is therefore built depth-first, with one query per category.
    ''' Each node's Tag holds the row's ID, which AfterSelect later uses as CategoryID. Recursion
    ''' stops at categories with no children. The caller owns the connection and must have opened
    ''' it.
    ''' </summary>
    Public Sub AddSubCategories(ByVal catParentNode As TreeNode, ByVal parentID As Integer, ByRef cn As OleDbConnection)
        Dim catSql As String = "SELECT * FROM CV_Categories WHERE ParentID=? ORDER BY CategoryTitle;"
        Dim catCmd As New OleDbCommand(catSql, cn)
        ' OleDb binds parameters by position to the ? marker, so the name given here is only a
        ' label.
        catCmd.Parameters.AddWithValue("@ParentID", parentID)
        catCmd.CommandTimeout = 30
        Dim catDatA As New OleDbDataAdapter
        catDatA.SelectCommand = catCmd
        Dim catSet As New DataSet
        catDatA.Fill(catSet, "SubCategories")
        Dim catTable As DataTable = catSet.Tables("SubCategories")
        For Each catRow As DataRow In catTable.Rows
            Dim newSubCategoryNode As New TreeNode
            ' Image 1 is the closed-folder image; BeforeExpand swaps it to 2 and BeforeCollapse
            ' swaps it back.
            newSubCategoryNode.ImageIndex = 1
            newSubCategoryNode.SelectedImageIndex = 1
            newSubCategoryNode.Text = CType(catRow("CategoryTitle"), String)
            newSubCategoryNode.Tag = catRow("ID")
            catParentNode.Nodes.Add(newSubCategoryNode)
            AddSubCategories(newSubCategoryNode, CType(catRow("ID"), Integer), cn)
        Next

    End Sub

    ''' <summary>
    ''' Walks the subtree below topNode depth-first and resets any node painted with the highlight
    ''' colour that AfterSelect sets. Assigning Nothing gives Color.Empty, so the node falls back to
    ''' the tree's own colours. Only that exact colour is reset; any other custom colour is left
    ''' alone.
    ''' </summary>
    Private Sub TreeClearBackColors(ByVal topNode As TreeNode)
        Dim childNode As TreeNode
        For Each childNode In topNode.Nodes
            ' Leaf nodes need no recursion. GetNodeCount(True) counts all descendants, so any
            ' non-zero value means there is another level to walk.
            If childNode.GetNodeCount(True) > 0 Then
                TreeClearBackColors(childNode)
            End If
            If childNode.BackColor.Equals(Color.FromArgb(CType(255, Byte), CType(155, Byte), CType(155, Byte), CType(205, Byte))) Then
                childNode.BackColor = Nothing
                childNode.ForeColor = Nothing
            End If
        Next
        ' The starting node is checked separately because the loop visits only its children.
        If topNode.BackColor.Equals(Color.FromArgb(CType(255, Byte), CType(155, Byte), CType(155, Byte), CType(205, Byte))) Then
            topNode.BackColor = Nothing
            topNode.ForeColor = Nothing
        End If
    End Sub


#End Region

#Region "LocalNavList Controls Events"

    Private Sub lblContributeTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblContributeTo.Click
        ' Returns to the landing page by emptying and hiding the video list and showing the
        ' browser.
        localVideoListView.Items.Clear()
        localVideoListView.Hide()
        wbrLandingPage.Visible = True
    End Sub

    Private Sub lblContributeTo_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblContributeTo.MouseEnter
        Cursor = Cursors.Hand
    End Sub

    Private Sub lblContributeTo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblContributeTo.MouseLeave
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Highlights the chosen category, then lists those of its videos whose LocationRef passes the
    ''' divisibility test below. The list is cleared first, so item indexes restart at zero and
    ''' match undownloadedCount.
    ''' </summary>
    Private Sub localServerTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles localServerTreeView.AfterSelect

        rightPanel.Show()
        localVideoListView.Items.Clear()
        localVideoListView.Hide()

        If localServerTreeView.SelectedNode IsNot Nothing Then
            localServerTreeView.BeginUpdate()

            ' Clears the old highlight from the whole tree before painting the new one, so only
            ' one node is highlighted at a time. BeginUpdate and EndUpdate avoid a repaint for
            ' each node.
            TreeClearBackColors(localServerTreeView.Nodes(0))
            localServerTreeView.SelectedNode.BackColor = Color.FromArgb(CType(255, Byte), CType(155, Byte), CType(155, Byte), CType(205, Byte))
            localServerTreeView.SelectedNode.ForeColor = Color.White
            localServerTreeView.EndUpdate()

        End If

        ' Stops for the root node, whose Tag is 0. The list has already been emptied and hidden,
        ' so selecting the root shows nothing.
        If localServerTreeView.SelectedNode.Tag = "0" Then Exit Sub

        Dim dbConnection As OleDbConnection
        Dim objDatabase As New Database(_dbPath)
        dbConnection = objDatabase.GetConnection()

        If dbConnection IsNot Nothing Then
            Try
                dbConnection.Open()

                ' Only rows with ObjectTypeID 1 are read, ordered by VideoTitle, so the list
                ' appears in title order.
                Dim strSQL As String = "SELECT * FROM CV_Videos WHERE CategoryID=? AND ObjectTypeID=1 ORDER BY VideoTitle;"
                Dim strCommand As New OleDbCommand(strSQL, dbConnection)
                strCommand.Parameters.AddWithValue("@CategoryID", localServerTreeView.SelectedNode.Tag)
                strCommand.CommandTimeout = 30

                Dim strDAdapter As OleDbDataAdapter
                strDAdapter = New OleDbDataAdapter
                strDAdapter.SelectCommand = strCommand

                Dim dtSet As New DataSet
                strDAdapter.Fill(dtSet, "Videos")

                Dim dtTable As DataTable = dtSet.Tables("Videos")
                Dim video As LibraryVideo
                Dim undownloadedCount As Integer = 0
                For Each dtRow As DataRow In dtTable.Rows
                    If dtRow("ID") IsNot Nothing And dtRow("LocationRef") IsNot Nothing Then
                        If Not (dtRow("LocationRef") Is DBNull.Value) Then
                            'LocationRef stores multiplication of PipelineID * VideoID. We can determine from it, if the video is local or not.
                            Dim testUndownloaded As Long = 8379 * CLng(dtRow("ID")) 'is arbitrary high prime. Must be same as in VideoEntry.asp.
                            ' Worked example: for ID 12 the divisor is 100548. LocationRef 301644
                            ' (100548 × 3) leaves 0 and is listed, while 301645 leaves 1 and is
                            ' skipped. A null LocationRef has already been skipped just above.
                            Dim testResult As Long = CLng(dtRow("LocationRef")) Mod testUndownloaded
                            If testResult = 0 Then
                                video = New LibraryVideo
                                With video
                                    .VideoId = If(IsDBNull(dtRow("ID")), 0, Convert.ToInt32(dtRow("ID")))
                                    .Title = If(IsDBNull(dtRow("VideoTitle")), String.Empty, Convert.ToString(dtRow("VideoTitle")))
                                    .Description = If(IsDBNull(dtRow("Description")), String.Empty, Convert.ToString(dtRow("Description")))
                                    .RatingId = If(IsDBNull(dtRow("AudienceRatingID")), 0, Convert.ToInt32(dtRow("AudienceRatingID")))
                                    .SeriesId = If(IsDBNull(dtRow("SeriesID")), 0, Convert.ToInt32(dtRow("SeriesID")))
                                    ' A null HomeURL passes Nothing to GetTrackingCode. An empty
                                    ' tracking code later blocks contribution in the double-click
                                    ' handler.
                                    .TrackingCode = OnlineLinkUtil.GetTrackingCode(If(IsDBNull(dtRow("HomeURL")), Nothing, Convert.ToString(dtRow("HomeURL"))))
                                    ' Size and duration stay at zero here; they are filled in only
                                    ' on double-click, by GetLibraryVideoWithSizeAndDuration.
                                    .TotalFileSize = 0
                                    .Duration = 0UL
                                    .DateBroadcast = If(IsDBNull(dtRow("BroadcastDateTime")), DateTime.MinValue, Convert.ToDateTime(dtRow("BroadcastDateTime")))
                                End With

                                ' The first column stays blank and shows only image 0. The title
                                ' goes into the second column as a sub-item, and the LibraryVideo
                                ' is kept in Tag for the double-click handler.
                                localVideoListView.Items.Add("")
                                localVideoListView.Items(undownloadedCount).Tag = video
                                localVideoListView.Items(undownloadedCount).ImageIndex = 0
                                localVideoListView.Items(undownloadedCount).SubItems.Add(video.Title)

                                ' Shades every other row, starting with the first: items 0, 2 and
                                ' 4 get Lavender.
                                If undownloadedCount Mod 2 = 0 Then
                                    localVideoListView.Items(undownloadedCount).BackColor = Color.Lavender
                                End If
                                undownloadedCount += 1
                            End If
                        End If
                    End If
                Next

            Catch excp As Exception
                ' On failure, the rows added before the error stay in the list, and the list is
                ' still shown after Finally closes the connection.
                FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(excp, String.Format("Failed to load the video for a category with Id {0}", localServerTreeView.SelectedNode.Tag), "{20827A6C-FDB6-4A51-B412-7178FFFFD26E}")
            Finally
                dbConnection.Close()
                dbConnection.Dispose()
            End Try
            localVideoListView.BringToFront()
            localVideoListView.Show()
        End If
    End Sub

    Private Sub localServerTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles localServerTreeView.BeforeCollapse
        ' Keeps the root's image 0 fixed while every other node switches to the closed-folder
        ' image as it collapses. Because ImageIndex 0 is what identifies the root, any other node
        ' given image 0 would keep its icon fixed too.
        If e.Node.ImageIndex = 0 Then  'Title root node
            Exit Sub
        End If
        e.Node.ImageIndex = 1 'closed folder
        e.Node.SelectedImageIndex = 1
    End Sub

    Private Sub localServerTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles localServerTreeView.BeforeExpand
        ' Mirrors BeforeCollapse, switching non-root nodes to the open-folder image.
        If e.Node.ImageIndex = 0 Then  'Title root node
            Exit Sub
        End If
        e.Node.ImageIndex = 2  'open folder
        e.Node.SelectedImageIndex = 2
    End Sub

    Private Sub localServerTreeView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles localServerTreeView.Click
        rightPanel.Show()
    End Sub

#End Region

#Region "localVideoListView control events"
    ''' <summary>
    ''' Runs its checks in order: item tag, tracking code, access token, upload status, then size
    ''' and duration. The upload dialog opens only when all of them pass; each failure shows its own
    ''' message and returns.
    ''' </summary>
    Private Sub localVideoListView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles localVideoListView.DoubleClick
        Dim frmLocalVideoInfo As UploadVideoDetails

        Try
            ' With no item selected, SelectedItems(0) throws, and the Catch below logs it without
            ' showing the user a message.
            Dim selectedVideo = DirectCast(localVideoListView.SelectedItems(0).Tag, LibraryVideo)

            If selectedVideo Is Nothing Then
                Dim validationMessage = "No video is seleceted for ElvaRia Exchange contribution."
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf (String.IsNullOrEmpty(selectedVideo.TrackingCode)) Then
                Dim validationMessage = String.Format("The selected video does not appear to be synchronised to Online.{0}{0}Please synchronise it to Online in ElvaRia Publisher before attempting to contribute it to ElvaRia Exchange.", Environment.NewLine)
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf (String.IsNullOrEmpty(ExchangeServiceProvider.Instance.AuthorizationManager.GetAccessToken())) Then
                Dim validationMessage = String.Format("The user authentication might not be successful.{0}{0}Please ensure that network connectivity is available and proxy settings is vaild and then restart the application to try again.", Environment.NewLine)
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' VideoUploaded returns a nullable Boolean. Nothing means the status could not be
            ' determined, True means the video is already contributed, and only False lets the
            ' flow continue.
            Dim isUploaded = ExchangeServiceProvider.Instance.ExchangeVideoManager.VideoUploaded(selectedVideo.TrackingCode)
            If (Not isUploaded.HasValue) Then
                Dim validationMessage = "Unable to determine the video upload status. Please try again later."
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf (isUploaded.GetValueOrDefault()) Then
                Dim validationMessage = "The selected video is already contributed to ElvaRia Exchange."
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Fetches size and duration from DB
            Dim videoWithSizeAndDuration = GetLibraryVideoWithSizeAndDuration(selectedVideo)
            ' GetLibraryVideoWithSizeAndDuration returns the original video, with both values
            ' still zero, when the chapters give no usable totals. This check therefore also
            ' covers a missing connection or a database error.
            If (videoWithSizeAndDuration.TotalFileSize <= 0) OrElse (videoWithSizeAndDuration.Duration <= 0) Then
                Dim validationMessage = "The selected video might be corrupted as it contains zero video duration and zero video file size."
                MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' The form passes itself to the dialog, and ShowDialog blocks until the dialog closes.
            frmLocalVideoInfo = New UploadVideoDetails(videoWithSizeAndDuration, Me)
            frmLocalVideoInfo.ShowDialog()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "Failed to load the video for ElvaRia Exchange contribution", "{770C317F-6FE2-4E63-BD20-7D9ECE5C48BF}")
        Finally
            ' Resets the cursor however the handler leaves, including after a logged exception.
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new LibraryVideo with totals summed from the video's chapters, or the input
    ''' unchanged when the connection is missing, the query fails, or either total is zero.
    ''' </summary>
    Private Function GetLibraryVideoWithSizeAndDuration(basicLibraryVideo As LibraryVideo) As LibraryVideo
        'Get duration and videoSize for this video from the server database.

        Dim dbConnection As OleDbConnection = Nothing
        Dim videoSize As ULong = 0
        Dim videoDuration As ULong = 0

        Try
            Dim objDatabase As New Database(_dbPath)
            dbConnection = objDatabase.GetConnection()

            If dbConnection Is Nothing Then
                Return basicLibraryVideo
            End If

            dbConnection.Open()

            Dim strSQL As String = "SELECT ID, ChapterTime, FileSize FROM CV_VideoChapters WHERE VideoID=?;"
            Dim strCommand As New OleDbCommand(strSQL, dbConnection)
            strCommand.Parameters.AddWithValue("@VideoID", basicLibraryVideo.VideoId)
            strCommand.CommandTimeout = 30

            Dim strDAdapter = New OleDbDataAdapter()
            strDAdapter.SelectCommand = strCommand

            Dim dtSet = New DataSet()
            strDAdapter.Fill(dtSet, "CV_VideoChapters")

            Dim dtTable = dtSet.Tables("CV_VideoChapters")

            For Each dtRow As DataRow In dtTable.Rows
                ' Rows with a null ID, a null or zero ChapterTime, or a null or zero FileSize add
                ' nothing to either total, so both sums count the same chapters.
                If (Not IsDBNull(dtRow("ID"))) _
                    AndAlso (Not IsDBNull(dtRow("ChapterTime"))) _
                    AndAlso (Not IsDBNull(dtRow("FileSize"))) _
                    AndAlso (CLng(dtRow("ChapterTime")) <> 0) _
                    AndAlso (CLng(dtRow("FileSize")) <> 0) Then
                    videoDuration += CLng(dtRow("ChapterTime"))
                    videoSize += CLng(dtRow("FileSize"))
                End If
            Next

            ' Worked example: chapters (ChapterTime 60, FileSize 500) and (30, 250) give a
            ' duration of 90 and a size of 750. After the ×1000 and ×1024 scaling, these are
            ' returned as Duration 90000 and TotalFileSize 768000.
            If (videoDuration > 0) AndAlso (videoSize > 0) Then
                Return New LibraryVideo With {
                                .VideoId = basicLibraryVideo.VideoId,
                                .Title = basicLibraryVideo.Title,
                                .Description = basicLibraryVideo.Description,
                                .RatingId = basicLibraryVideo.RatingId,
                                .SeriesId = basicLibraryVideo.SeriesId,
                                .TrackingCode = basicLibraryVideo.TrackingCode,
                                .TotalFileSize = videoSize * 1024,
                                .Duration = videoDuration * 1000,
                                .DateBroadcast = basicLibraryVideo.DateBroadcast
                            }
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "Failed to load the video file size and duration from database.", "{92703C93-AA77-4E44-9944-51AB96730A37}")
        Finally
            ' dbConnection stays Nothing if the Database constructor or GetConnection throws, so
            ' it is checked before closing.
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
            End If
        End Try

        Return basicLibraryVideo

    End Function

    Public Sub AddSeriesToCache(ByVal series As VideoSeries)
        ' Appends to the list that MasterExchangeSeries returns, without reloading from the
        ' service.
        _series.Add(series)
    End Sub

#End Region

#Region "Proxy Validator events"

    ''' <summary>
    ''' Validate the proxy settings if the Proxy Server is configured in IE and works in unauthenticated mode.
    ''' </summary>
    Private Sub ValidateProxySettingsAsync()
        Try

            ' DefaultTestSite is Shared on ProxyValidator, so it is set before Run and read again
            ' by ProxyValidator_ProcessStarted for its log line.
            Dim proxyValidator As New ZalroNex.ProxyValidator()
            ' Typically, the default proxy settings configured in the client machine will be used to verify the connectivity.
            ' This ensures here to set the proxy test site to the IP address, eliminating the possibility of DNS error.
            ZalroNex.ProxyValidator.DefaultTestSite = String.Format("http://{0}", ElvaRia.Resources.LocalWebSite)

            ' Handlers are attached before the validator is queued, so no event raised by Run can
            ' be missed. ProcessCompleted is what starts online loading.
            AddHandler proxyValidator.ProcessStarted, AddressOf ProxyValidator_ProcessStarted
            AddHandler proxyValidator.ProcessCompleted, AddressOf ProxyValidator_ProcessCompleted
            AddHandler proxyValidator.ProcessAborted, AddressOf ProxyValidator_ProcessAborted

            ' Run executes on a thread pool thread, so this method returns at once and its Catch
            ' covers only the setup, not errors raised inside Run.
            ThreadPool.QueueUserWorkItem(Sub() proxyValidator.Run())
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while initializing the proxy settings validation.", "{25A2DE57-62C2-44D0-861C-F088A1EC9995}")
        End Try
    End Sub

    ''' <summary>
    ''' Handle the ProcessStarted event.
    ''' </summary>
    Private Sub ProxyValidator_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)
        FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, String.Format("Validating the proxy settings with URL - {0}", ZalroNex.ProxyValidator.DefaultTestSite), "{89D439C7-00D7-442B-82F7-117574C6C7C0}")
    End Sub

    ''' <summary>
    ''' Handle the ProcessCompleted event.
    ''' </summary>
    Private Sub ProxyValidator_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "Proxy settings validation is completed successfully.", "{D673AC45-A8C6-4FE0-8926-BCA60672E650}")
        ' This is the only path to authorization and the background loaders; if validation aborts
        ' instead, the Master lists stay empty.
        InitialiseOnlineResources()
    End Sub

    ''' <summary>
    ''' Handle the ProcessAborted event and display the cause.
    ''' </summary>
    Private Sub ProxyValidator_ProcessAborted(ByVal sender As Object, ByVal e As ZalroNex.ProxyEventArgs)
        Dim validationMessage As String = Nothing

        ' e.ConnectionStatus is logged as the HTTP status even when the failure was not a web
        ' exception.
        FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(e.Exception, String.Format("Proxy validation failed. HTTP Status Code: {0}", e.ConnectionStatus), "{92B9D1F1-5E39-40B8-8C75-3561DD3DBD06}")

        ' A WebException with status 407 means the proxy wants credentials, and any other
        ' WebException points at the proxy settings. Any other exception type, or none at all,
        ' gets the generic message.
        If TypeOf e.Exception Is Net.WebException Then
            If e.ConnectionStatus = Net.HttpStatusCode.ProxyAuthenticationRequired Then
                validationMessage = "Invalid Proxy Authentication"
            Else
                validationMessage = "Invalid Proxy Server Settings"
            End If
        Else
            validationMessage = "Proxy Validation Error"
        End If

        If Not String.IsNullOrEmpty(validationMessage) Then
            MessageBox.Show(Me, validationMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

#End Region

#Region "SignOut event methods"

    ''' <summary>
    ''' Signs out of the online service by loading its sign-out address in signOutBrowser. The form
    ''' closes later, in SignOutBrowser_Navigated, not here.
    ''' </summary>
    Private Sub lblSignOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblSignOut.Click
        Dim result = MsgBox("Are you sure you want to sign out?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Sign Out?")

        If (result = MsgBoxResult.Yes) Then
            'Sign out of ElvaRia Online
            Dim signOutUrl = String.Format("{0}/SignOut?noRedirect=true", OnlineLoginForm.GetOnlineOAuthBaseEndpoint)
            signOutBrowser.Navigate(signOutUrl)
        End If

    End Sub

    Private Sub SignOutBrowser_Navigated(ByVal sender As Object, ByVal e As WebBrowserNavigatedEventArgs) Handles signOutBrowser.Navigated
        ' Closes the form once the sign-out navigation has finished, whatever page came back.
        Me.Close()
    End Sub

#End Region

End Class
