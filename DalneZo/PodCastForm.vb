' Manages podcast subscriptions in a Windows Forms window. Feeds typed by the user are fetched and
' stored in Channels.xml, and the MP3 episodes of a selected channel are listed. Queued episodes
' are downloaded one at a time by a background thread into a cache folder, and downloaded episodes
' can be imported into a category of the library database, which copies and encrypts the audio.
' Each list is rebuilt from Channels.xml and Downloadedepisodes.xml in cacheDirectory; every
' cached file is named MD5Encrypt of the episode link plus ".mp3", so the link text ties rows,
' files and imports together. episodeQueue and queueView are filled together in the same order,
' and the continueDownload flag is shared between the UI handlers and the download loop.
Imports System.Threading
Imports System.Data.OleDb
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports FenviNor
Public Class PodCastForm

    ''' <summary>
    ''' Link of the channel whose episodes are being refreshed. It is assigned when a channel is
    ''' clicked or reached with the arrow keys, just before a new refresh thread is started.
    ''' </summary>
    Private selectedChannelURL As String = ""
    ''' <summary>
    ''' Delegate that lets the download thread run refreshChannelTree on the UI thread through
    ''' Me.Invoke after each download attempt.
    ''' </summary>
    Delegate Sub refreshChannelTreeMarshall()
    ''' <summary>
    ''' Thread started for an episode refresh. The click and key handlers interrupt and join any
    ''' earlier one before creating the next, and timeOutTimerFired interrupts it too.
    ''' </summary>
    Private refreshEpisodeThread As System.Threading.Thread
    ''' <summary>
    ''' Background thread running downloadQueue for the form's lifetime. It is started at the end of
    ''' Load and interrupted from FormClose when the user leaves with downloads pending.
    ''' </summary>
    Private downloadQueueThread As System.Threading.Thread
    ''' <summary>
    ''' Holds the original episodeView items in download order, and index 0 is the episode being
    ''' downloaded. queueView holds clones added in the same calls, so position i in one list is
    ''' position i in the other, and the cancellation code in downloadPodCast depends on that.
    ''' </summary>
    Private episodeQueue As ArrayList = New ArrayList
    ''' <summary>
    ''' Value of totalBytesRead at the previous timer tick. TimerFired subtracts it from the current
    ''' total to get the bytes read in the last second, and downloadPodCast resets it to 0 at each
    ''' start.
    ''' </summary>
    Private lastBytesRead As Integer
    ''' <summary>
    ''' Running byte count of the current download. The read loop increases it, and TimerFired reads
    ''' it from the UI thread.
    ''' </summary>
    Private totalBytesRead As Integer
    ''' <summary>
    ''' Jet database file used for categories and imports. InitializePaths sets it from CvNetEx, and
    ''' the three-argument constructor always replaces it with its argument.
    ''' </summary>
    Private databaseFilePath As String
    Private binaryDirPath As String         ' ElvaRia library's binary data directory
    ''' <summary>
    ''' InsertIntoDatabase copies each imported episode here as the inserted ID plus ".mp3".
    ''' </summary>
    Private audioFileDirPath As String      ' ElvaRia library's binary data directory for audio files
    ''' <summary>
    ''' Holds Channels.xml, Downloadedepisodes.xml and the downloaded MP3 files. Each MP3 is named
    ''' from the episode link, so the same link always maps to the same cache path.
    ''' </summary>
    Private cacheDirectory As String
    ''' <summary>
    ''' Cancel signal for the download loop. It is cleared by the cancel menu, channel removal, form
    ''' closing and request failures. downloadPodCast checks it after every block, removes the
    ''' selected queue items, and then sets it back to True.
    ''' </summary>
    Private continueDownload As Boolean = True
    ''' <summary>
    ''' Seconds since the current download started. TimerFired divides the accumulated kilobytes by
    ''' it to show an average rate.
    ''' </summary>
    Private secondsPassed As Integer
    ''' <summary>
    ''' Sum of the per-second kilobyte counts for the current download. For example, 60.0 KB in the
    ''' first second and 80.0 KB in the second give 140.0, shown as 70.0 KB/s.
    ''' </summary>
    Private lastTransferRate As Double
    Private loadingChannelXML As Boolean
    'this variable represents it the refreshEpisodeView should stop loading podcasts
    Private stopRefreshingEpisodes As Boolean
    ''' <summary>
    ''' Consecutive failed attempts on the head of the queue. downloadQueue calls downloadPodCast
    ''' only while it is below 3, and it is reset after a success, after the three-failures message,
    ''' and on cancellation.
    ''' </summary>
    Private retryCount As Integer

    ''' <summary>
    ''' Default construction, taking the database and data paths from CvNetEx and the folders beside
    ''' the application.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Paths are set before InitializeComponent so they exist before any designer-raised event
        ' or Load handler reads them.
        InitializePaths()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent, because the header labels it writes are only created
        ' there.
        InitializeUI()
    End Sub

    ''' <summary>
    ''' Construction with caller-supplied locations. The defaults are set first, then overridden:
    ''' the database path always, and the audio and cache folders only when the given folder exists.
    ''' </summary>
    Public Sub New(ByVal audioDataDirPath As String, ByVal libraryDatabaseFilePath As String, ByVal existingCacheDirectory As String)
        MyBase.New()
        InitializePaths()

        ' Replaces the CvNetEx database path even when the argument names no existing file; the
        ' open in refreshCategoryTree then reports the failure.
        databaseFilePath = libraryDatabaseFilePath

        ' A missing audio folder keeps the Data folder created by InitializePaths, so imports
        ' always have an existing target directory.
        If Directory.Exists(audioDataDirPath) Then
            audioFileDirPath = audioDataDirPath
        End If

        ' A missing cache folder keeps the PodcastCache folder beside the application, which
        ' InitializePaths has already created.
        If Directory.Exists(existingCacheDirectory) Then
            cacheDirectory = existingCacheDirectory
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitializeUI()
    End Sub

    ''' <summary>
    ''' Fills the four path fields and makes sure both default folders exist. Later ReadXml,
    ''' WriteXml, FileStream and File.Copy calls assume the directories are present.
    ''' </summary>
    Private Sub InitializePaths()
        ' CvNetEx is disposed at End Using, once the two server paths have been read.
        Using netEx As CvNetEx = New CvNetEx()
            ' Reads the library database and data paths
            databaseFilePath = netEx.GetLibraryServerDatabasePath()
            binaryDirPath = netEx.GetLibraryServerDataPath()
        End Using

        'The cache directory lives beside the application
        cacheDirectory = String.Format("{0}\PodcastCache", Application.StartupPath)
        ' Creating the folder up front means the first WriteXml of Channels.xml and the first
        ' download's FileStream do not fail on a missing directory.
        If Not Directory.Exists(cacheDirectory) Then Directory.CreateDirectory(cacheDirectory)

        ' Default destination for imported audio, used unless the constructor supplies an existing
        ' folder.
        audioFileDirPath = String.Format("{0}\Data", Application.StartupPath)
        If Not Directory.Exists(audioFileDirPath) Then Directory.CreateDirectory(audioFileDirPath)

    End Sub

    ''' <summary>
    ''' Sets the header texts of the six labels; none of it depends on data.
    ''' </summary>
    Private Sub InitializeUI()
        ' Initalize gradient label text. This label is painted automatically
        lblChannelList.Text = "Channel List"
        lblAvailableEpisodes.Text = "Available Episodes"
        lblTransferQueue.Text = "Transfer Queue"
        lblDownloadedEpisodes.Text = "Downloaded Episodes"
        lblDownloadedEpisodesTree.Text = "Downloaded Episodes"
        lblLibraryCategoryTree.Text = "My Library"
    End Sub

    ''' <summary>
    ''' Startup order matters. The list views get their columns first, because later code addresses
    ''' items by sub-item index. Both XML files are created if absent before the refresh methods
    ''' read them, the four views are filled, and only then does the download thread start. Any
    ''' failure before the thread start is only logged, so the form still opens.
    ''' </summary>
    Private Sub PodCast_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim podCastXML As XmlDocument = New XmlDocument
            Dim currentItem As ListViewItem = New ListViewItem()

            'Initialize the episodelistview with it's members
            Me.episodeView.Activation = System.Windows.Forms.ItemActivation.Standard
            Me.episodeView.Items.Clear()
            ' The column order fixes the SubItems indexes used everywhere: 0 is the episode title,
            ' 1 the size text, 2 the enclosure link (the download and cache key), 3 the channel
            ' feed URL, and 4 the status text.
            Me.episodeView.Columns.Add("Episode", 200, HorizontalAlignment.Left)
            Me.episodeView.Columns.Add("Size", 60, HorizontalAlignment.Left)
            Me.episodeView.Columns.Add("Location", 240, HorizontalAlignment.Left)
            Me.episodeView.Columns.Add("Channel URL", 240, HorizontalAlignment.Left)
            Me.episodeView.Columns.Add("Status", 200, HorizontalAlignment.Left)

            ' initialise channel view 
            Me.channelView.Items.Clear()
            ' Index 1 of each channel item holds the feed URL. refreshEpisodeView2 requests it,
            ' and removal matches it against the Link column and episodes' ChannelURL.
            Me.channelView.Columns.Add("Channel", 300, HorizontalAlignment.Left)
            Me.channelView.Columns.Add("Location", 640, HorizontalAlignment.Left)

            ' initialise queue view 
            Me.queueView.Items.Clear()
            ' Same five-column layout as episodeView, because queueView receives clones of episode
            ' items and downloadPodCast reads SubItems(2) and writes SubItems(4) on them.
            Me.queueView.Columns.Add("Episode", 200, HorizontalAlignment.Left)
            Me.queueView.Columns.Add("Size", 60, HorizontalAlignment.Left)
            Me.queueView.Columns.Add("Location", 240, HorizontalAlignment.Left)
            Me.queueView.Columns.Add("Channel URL", 240, HorizontalAlignment.Left)
            Me.queueView.Columns.Add("Status", 200, HorizontalAlignment.Left)

            ' initialise downloaded episode view 
            Me.downloadedEpisodeView.Columns.Add("Episode", 200, HorizontalAlignment.Left)
            Me.downloadedEpisodeView.Columns.Add("Size", 60, HorizontalAlignment.Left)
            Me.downloadedEpisodeView.Columns.Add("Location", 240, HorizontalAlignment.Left)
            Me.downloadedEpisodeView.Columns.Add("Channel URL", 240, HorizontalAlignment.Left)
            Me.downloadedEpisodeView.Columns.Add("Status", 200, HorizontalAlignment.Left)

            ' initialise channel listview
            Dim channelDataSet As DataSet = New DataSet("Channels")
            Dim channelDataTable As DataTable = New DataTable
            ' Writes a new Channels.xml with a Channels table of Title and Link columns only when
            ' the file is missing. An existing but unreadable file is left alone, and the refresh
            ' methods deal with it.
            Try
                'Locating Channels.xml
                If Not System.IO.File.Exists(cacheDirectory & "\Channels.xml") Then
                    'Create repository
                    Log.al("Writing empty channels xml")
                    channelDataSet.Tables.Add("Channels")
                    channelDataTable = channelDataSet.Tables("Channels")
                    channelDataTable.Columns.Add("Title")
                    channelDataTable.Columns.Add("Link")
                    ' WriteXml without a write mode stores data only, so a table with no rows
                    ' leaves no table behind. The readers therefore check Tables.Contains and
                    ' rebuild the table when it is absent.
                    channelDataSet.WriteXml(cacheDirectory & "\Channels.xml")
                End If
            Catch ex As Exception
                MsgBox("Podcast Manager could not write channel list to file" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            End Try

            'Initialising downloaded episode list
            Dim downloadEpisodeDataTable As DataTable = New DataTable
            Dim downloadEpisodeDataset As DataSet = New DataSet("downloadedEpisodesList")
            ' Downloaded-episode records use four text columns. Link is the enclosure URL whose
            ' MD5Encrypt name locates the cached file, and ChannelURL groups the episode under its
            ' channel in the tree.
            Try
                If Not System.IO.File.Exists(cacheDirectory & "\Downloadedepisodes.xml") Then
                    downloadEpisodeDataset.Tables.Add("downloadedEpisodes")
                    downloadEpisodeDataTable = downloadEpisodeDataset.Tables("downloadedEpisodes")
                    downloadEpisodeDataTable.Columns.Add("Title")
                    downloadEpisodeDataTable.Columns.Add("FileSize")
                    downloadEpisodeDataTable.Columns.Add("Link")
                    downloadEpisodeDataTable.Columns.Add("ChannelURL")
                    downloadEpisodeDataset.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
                End If
            Catch ex As Exception
                MsgBox("Podcast Manager could not write downloaded episode list to file. Error Code : -5789" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
                Log.al("Form_load Error Code : -5789" & ex.Message & vbCrLf & ex.StackTrace)
            End Try

            ' Populate channel list 
            refreshChannelList()
            ' Populating channel tree 
            refreshChannelTree()

            ' Populate category tree 
            refreshCategoryTree()

            ' hack to refresh downloded episode list
            refreshDownloadedEpisodeList()

            ' Write manifest - hack 
            ManifestFileWriter.WriteManifest()

        Catch ex As Exception
            Log.al("Podcast Load : " + ex.ToString())
        End Try

        ' Attempted even when the setup above failed, so queued downloads can still run.
        Try
            downloadQueueThread = New Thread(AddressOf downloadQueue)
            ' As a background thread it does not keep the process alive once the form's message
            ' loop ends. The lowest priority leaves the UI thread favoured.
            downloadQueueThread.IsBackground = True
            downloadQueueThread.Priority = Threading.ThreadPriority.Lowest
            downloadQueueThread.Start()
        Catch ex As Exception
            Log.al("Could not start download queue " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation only while episodes are queued. Answering No cancels the close through
    ''' e.Cancel, and an empty queue closes without a prompt.
    ''' </summary>
    Private Sub FormClose(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' episodeQueue and queueView are filled together, so a non-empty queue means
            ' queueView.Items(0) exists for the selection below.
            If episodeQueue.Count > 0 Then
                If MsgBox("There are downloads still in progress, do you still want to exit the Podcast Manager?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    Cursor.Current = Cursors.WaitCursor
                    ' set flag to cancel
                    queueView.Items(0).Selected = True
                    ' Selecting the head of the queue and clearing the flag makes the running
                    ' download, at its next block, treat that item as cancelled. It then closes
                    ' the file, aborts the request and deletes the partial cache file.
                    continueDownload = False
                    ' Interrupt takes effect only when the thread blocks, such as in its
                    ' one-second Sleep. The ThreadInterruptedException is then caught by
                    ' downloadQueue's outer Catch, which logs it and leaves the loop.
                    downloadQueueThread.Interrupt()
                Else
                    ' Keeps the form open and the queue running.
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Closing form : " + ex.ToString())
        End Try
    End Sub

#Region "Category Tree View"

    ''' <summary>
    ''' This function updates the elvariaCategories treeview according to the 
    ''' datasets scanned from the medialibrary.
    ''' </summary>
    Private Sub refreshCategoryTree()
        ' Rebuilds the library tree from two queries: all rows of CV_Categories and the CV_Videos
        ' rows of ObjectTypeID 3. Both go into one DataSet, and addCategoryNodes assembles the
        ' hierarchy from it. The tree is cleared first, so any failure leaves it empty, after a
        ' specific message and then the general -5775 message.
        Try

            ' Get categories and audio information from database
            Dim cvCategoryDataset As DataSet
            Dim rootNode As CvCategoryNode
            Dim dbConnection As OleDbConnection
            Dim ds1 As DataSet

            ' Get categories and audio information from database
            elvariaCategoriesView.Nodes.Clear()
            ' Sorted makes the TreeView order sibling nodes by their text, whatever order the rows
            ' come in.
            elvariaCategoriesView.Sorted = True
            ' The root carries ID 0, which matches the ParentID of top-level categories. DragOver
            ' and AssignButton_Click both refuse ID 0, so nothing is ever imported into the root
            ' itself.
            rootNode = New CvCategoryNode(0, "My Library")
            rootNode.ImageIndex = 0
            rootNode.SelectedImageIndex = 0

            ds1 = New DataSet
            ' Jet OLE DB connection to the library database file; each database method in this
            ' class opens its own connection like this.
            dbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databaseFilePath & ";Persist Security Info=False")
            Try
                dbConnection.Open()
            Catch ex As Exception
                MsgBox("Podcast Manager could not connect to the ElvaRia database. Please restart the Podcast Download Manager and try again.  Error : -5701" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
                ' Rethrowing sends control to the outer Catch, so after this message the user also
                ' sees -5775 and the tree stays empty.
                Throw ex
            End Try
            Try
                Dim cmd1 As OleDbCommand = New OleDbCommand("SELECT * From CV_Categories", dbConnection)
                Dim da1 As OleDbDataAdapter = New OleDbDataAdapter

                da1.SelectCommand = cmd1
                ' The table names "Categories" and "Videos" are the names getChildrenNodeList and
                ' getAudioChaptersList look up.
                da1.Fill(ds1, "Categories")

                ' ObjectTypeID 3 is the value InsertIntoDatabase writes, so podcasts imported
                ' earlier appear as leaves under their categories.
                cmd1 = New OleDbCommand("SELECT * From CV_Videos WHERE ObjectTypeID = 3", dbConnection)
                da1.SelectCommand = cmd1
                da1.Fill(ds1, "Videos")
                dbConnection.Close()
            Catch ex1 As Exception
                MsgBox("Podcast Manager encountered an error while reading from the database, Error Code : -5710." + vbCrLf + vbCrLf + ex1.Message, MsgBoxStyle.Exclamation, Me.Text)
                Throw ex1
            End Try

            ' Add categories to tree
            cvCategoryDataset = ds1

            ' Recursion starts at ID 0, so only categories reachable from a ParentID of 0 appear;
            ' rows with any other unmatched ParentID are left out.
            rootNode = addCategoryNodes(0, rootNode, cvCategoryDataset)

            ' Add root node to treeview
            elvariaCategoriesView.Nodes.Add(rootNode)
            rootNode.Expand()
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a the database. The database may have been corrupted. Error Code : -5775." + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager encountered a problem whilst retrieving categories from ElvaRia database. Error Code : -5775 " + vbCrLf + ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first build. For each category whose ParentID equals NodeID, a node is created, its
    ''' subcategories are filled recursively, its audio rows are appended as leaves after them, and
    ''' the node is added to RootNode. The node passed in is returned. For example, rows {ID 1,
    ''' Parent 0, "News"} and {ID 2, Parent 1, "Daily"} with a video of CategoryID 2 give My Library
    ''' &gt; News &gt; Daily &gt; video title. ParentID values must form a tree, since a category
    ''' that is its own ancestor would recurse without end.
    ''' </summary>
    Private Function addCategoryNodes(ByVal NodeID As Integer, _
     ByVal RootNode As TreeNode, ByVal refreshCategoriesDataset As DataSet) As CvCategoryNode
        Try
            Dim currNodes As ArrayList = getChildrenNodeList(NodeID, refreshCategoriesDataset)
            If (currNodes.Count <> 0) Then
                For i As Integer = 0 To currNodes.Count - 1
                    Dim currNode As DataRow = currNodes(i)

                    Dim audioChapters As ArrayList
                    Dim categoryNode As New CvCategoryNode(CType(currNode.Item("ID"), Integer), CType(currNode.Item("CategoryTitle"), String))
                    ' Receives the same object as categoryNode, because addCategoryNodes returns
                    ' the node it was given after adding children to it.
                    Dim tempNode As CvCategoryNode

                    categoryNode.ImageIndex = 1
                    categoryNode.SelectedImageIndex = 1

                    ' Add category node to list for processing later
                    tempNode = addCategoryNodes(CType(currNode.Item("ID"), Integer), categoryNode, refreshCategoriesDataset)

                    ' Get any audio chapters
                    audioChapters = getAudioChaptersList(CType(currNode.Item("ID"), Integer), refreshCategoriesDataset)

                    ' Audio leaves are added after the recursive call, so under a category the
                    ' subcategory folders come first in insertion order; Sorted on the view then
                    ' reorders by text.
                    For k As Integer = 0 To audioChapters.Count - 1
                        Dim dr As DataRow = CType(audioChapters(k), DataRow)
                        ' Leaves are plain TreeNodes, not CvCategoryNodes, so DragOver,
                        ' AssignButton_Click and the AfterSelect handlers never treat an audio
                        ' entry as a drop or assign target.
                        Dim leaveNode As TreeNode = New TreeNode(CType(dr.Item("VideoTitle"), String))

                        leaveNode.ImageIndex = 2
                        leaveNode.SelectedImageIndex = 2

                        tempNode.Nodes.Add(leaveNode)
                    Next k

                    ' Add category node to tree
                    RootNode.Nodes.Add(tempNode)
                Next i
            End If

            ' Return result
            Return RootNode

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Scans every category row on each call, so building the whole tree costs categories times
    ''' rows. Matching rows are returned in table order, and no match gives an empty list.
    ''' </summary>
    Private Function getChildrenNodeList(ByVal ParentID As Integer, ByVal refreshCategoriesDataset As DataSet) As ArrayList
        Dim childList As New ArrayList
        Try
            For i As Integer = 0 To refreshCategoriesDataset.Tables("Categories").Rows.Count - 1
                If (refreshCategoriesDataset.Tables("Categories").Rows(i).Item("ParentID") = ParentID) Then
                    childList.Add(refreshCategoriesDataset.Tables("Categories").Rows(i))
                End If
            Next i
            ' Set return value
            getChildrenNodeList = childList
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted. Error Code : -5731. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted. Error Code : -5731. " & ex.ToString)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same linear scan over the Videos table, matching CategoryID. The rows returned become the
    ''' leaves of that category.
    ''' </summary>
    Private Function getAudioChaptersList(ByVal ID As Integer, ByVal refreshCategoriesDataset As DataSet) As ArrayList
        Dim AssociatedList As New ArrayList
        Try
            For i As Integer = 0 To refreshCategoriesDataset.Tables("Videos").Rows.Count - 1
                If (refreshCategoriesDataset.Tables("Videos").Rows(i).Item("CategoryID") = ID) Then
                    AssociatedList.Add(refreshCategoriesDataset.Tables("Videos").Rows(i))
                End If
            Next i
            ' Set return value
            getAudioChaptersList = AssociatedList
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted. Error Code: -5732. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted. Error Code: -5732 " & ex.ToString)
            Throw ex
        End Try
    End Function

#End Region

#Region "Channel Tree View"

    ''' <summary>
    ''' Refreshes the channel tree view.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshChannelTree()
        ' Rebuilds the channel tree with one ChannelNode per row of Channels.xml. Under each node
        ' it places a PodcastNode for every row of Downloadedepisodes.xml whose ChannelURL equals
        ' that channel's Link. A missing or unreadable channel file ends with a freshly written
        ' empty one and an empty tree.
        Log.al("Refreshing channel tree")
        channelTreeView.Nodes.Clear()
        ' Initialise channel listview
        Dim channelDataSet As DataSet = New DataSet("Channels")
        Dim channelDataTable As DataTable = New DataTable

        ' Only warns. ReadXml below then fails and is caught, and the Contains check writes an
        ' empty channel list.
        If Not System.IO.File.Exists(cacheDirectory & "\Channels.xml") Then
            Log.al("refreshChannelTree : Could not find the channel list")
            MsgBox("Podcast Manager could not locate the channel list. Please restart the Podcast Download Manager", MsgBoxStyle.Critical, "Podcast Download Manager")
        End If

        Try
            channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")
        Catch ex As Exception
            Log.al("refreshChannelTree : " & ex.ToString)
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        Try
            ' An empty list written earlier reads back with no table, so this branch also runs for
            ' a valid file that has no channels.
            If Not channelDataSet.Tables.Contains("Channels") Then
                'Create repository
                Log.al("Writing empty channels xml")
                channelDataSet.Tables.Add("Channels")
                channelDataTable = channelDataSet.Tables("Channels")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("Link")
                channelDataSet.WriteXml(cacheDirectory & "\Channels.xml")
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager could not write channel list to file" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager could not write channel list to file. Error Code : -5791" & ex.ToString)
        End Try

        Try
            If channelDataSet.Tables.Contains("Channels") Then
                channelDataTable = channelDataSet.Tables("Channels")
                For Each dr As DataRow In channelDataTable.Rows
                    Dim channelTitle As String
                    channelTitle = CType(dr.Item("Title"), String)
                    Dim channelNode As New ChannelNode(channelTitle, CType(dr.Item("Link"), String))
                    channelNode.ImageIndex = 1
                    channelNode.SelectedImageIndex = 1

                    ' The downloaded list is re-read for every channel, so the cost grows with
                    ' channels times episodes, and a damaged file produces one message per
                    ' channel.
                    Dim downloadEpisodeDataTable As DataTable = New DataTable
                    Dim downloadEpisodeDataset As DataSet = New DataSet("downloadedEpisodesList")
                    Try
                        downloadEpisodeDataset.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
                    Catch ex1 As Exception
                        MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list" + vbCrLf + vbCrLf + ex1.Message, MsgBoxStyle.Exclamation, Me.Text)
                        Log.al("refreshChannelTree : " & ex1.ToString)
                    End Try

                    Try
                        If Not downloadEpisodeDataset.Tables.Contains("downloadedEpisodes") Then
                            downloadEpisodeDataset.Tables.Add("downloadedEpisodes")
                            downloadEpisodeDataTable = downloadEpisodeDataset.Tables("downloadedEpisodes")
                            downloadEpisodeDataTable.Columns.Add("Title")
                            downloadEpisodeDataTable.Columns.Add("FileSize")
                            downloadEpisodeDataTable.Columns.Add("Link")
                            downloadEpisodeDataTable.Columns.Add("ChannelURL")
                            downloadEpisodeDataset.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
                        End If
                    Catch ex1 As Exception
                        MsgBox("Podcast Manager could not write downloaded episode list to file" + vbCrLf + vbCrLf + ex1.Message, MsgBoxStyle.Critical, Me.Text)
                        Log.al("refreshChannelTree" + ex1.ToString)
                    End Try

                    Try
                        downloadEpisodeDataTable = downloadEpisodeDataset.Tables("downloadedEpisodes")
                        If downloadEpisodeDataTable IsNot Nothing Then
                            For Each downloadedEpisodeDR As DataRow In downloadEpisodeDataTable.Rows
                                ' Exact text comparison. The ChannelURL stored for an episode
                                ' comes from the channel item's sub-item 1, which holds the same
                                ' Link text saved in Channels.xml, so the two match as long as
                                ' neither is edited.
                                If downloadedEpisodeDR.Item("ChannelURL") = dr.Item("Link") Then
                                    ' The size argument is 0 here. InsertIntoDatabase takes the
                                    ' stored file size from the cached file's length, so the tree
                                    ' value does not reach the database.
                                    Dim downloadNode As New PodcastNode(CType(downloadedEpisodeDR.Item("Title"), String), 0, CType(downloadedEpisodeDR.Item("Link"), String), CType(downloadedEpisodeDR.Item("ChannelURL"), String))
                                    downloadNode.ImageIndex = 2
                                    downloadNode.SelectedImageIndex = 2
                                    channelNode.Nodes.Add(downloadNode)
                                End If
                            Next
                        End If
                    Catch ex1 As Exception
                        MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted" + vbCrLf + vbCrLf + ex1.Message, MsgBoxStyle.Exclamation, Me.Text)
                        Log.al("refreshChannelTree : " & ex1.ToString)
                    End Try
                    ' The channel node is added even when reading its episodes failed; it then
                    ' simply has no children.
                    channelTreeView.Nodes.Add(channelNode)
                Next
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a dataset/datatable. Error Code : -5733. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Download Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted. Error Code : -5733. " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changes channel node icon to closed folder on channel node collapse
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles channelTreeView.BeforeCollapse
        ' ImageIndex 0 marks the root and keeps its icon; other collapsing nodes get image 1.
        If e.Node.ImageIndex = 0 Then
            Exit Sub
        End If
        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub

    ''' <summary>
    ''' Changes channel node icon to open folder on channel node expand
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelTreeView_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles channelTreeView.BeforeExpand
        ' Same root exception as on collapse; other expanding nodes get image 3.
        If e.Node.ImageIndex = 0 Then
            Exit Sub
        End If

        e.Node.ImageIndex = 3
        e.Node.SelectedImageIndex = 3
    End Sub

    ''' <summary>
    ''' Event handler which is called when the user drags a Podcast Node from a channel node
    ''' </summary>
    ''' <param name="sender">Instance calling the function</param>
    ''' <param name="e">Information for the function to act on</param>
    ''' <remarks>Begins the drag drop process</remarks>
    Public Sub channelTreeView_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles channelTreeView.ItemDrag
        ' The dragged TreeNode itself becomes the drag data. The library tree recognises it by the
        ' format "DalneZo.PodcastNode", the full type name, so renaming that class or its
        ' namespace stops drops from being accepted. The source node stays in place, because the
        ' drop only imports and adds a new node.
        Try
            ' Perform a normal drag/drop operation.
            DoDragDrop(e.Item, DragDropEffects.Move)
        Catch ex As Exception
            Log.al("Podcast Manager could not perform a drag drop action " & ex.ToString())
        End Try
    End Sub

#End Region

#Region " Elvaria Tree View"
    ''' <summary>
    ''' Changes ElvaRia category node icon to a closed folder on collapsing the node
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub elvariaCategoriesView_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeCollapse
        ' The root (image 0) keeps its icon; category folders switch back to image 1.
        If e.Node.ImageIndex = 0 Then
            Exit Sub
        End If

        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub

    ''' <summary>
    ''' Changes ElvaRia category node icon to a opened folder on expanding the node
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub elvariaCategoriesView_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeExpand
        ' As on collapse, only non-root folders change to image 3.
        If e.Node.ImageIndex = 0 Then
            Exit Sub
        End If

        e.Node.ImageIndex = 3
        e.Node.SelectedImageIndex = 3
    End Sub

    ''' <summary>
    ''' Event handler called when a Podcast node is dragged over the Elvaria tree
    ''' </summary>
    ''' <param name="sender">Instance calling this function</param>
    ''' <param name="e">Information for the function to act on</param>
    ''' <remarks>Specifies the kind of drop that should occur when the 'My Library Tree" is the target</remarks>
    Public Sub elvariaCategoriesView_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) _
    Handles elvariaCategoriesView.DragEnter
        ' Accepts the drag only when the data carries the PodcastNode format; channel nodes or
        ' anything else get DragDropEffects.None.
        Try
            If (e.Data.GetDataPresent _
             ("DalneZo.PodcastNode", True) = True) Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            Log.al("Podcast Download Manager could not perform a drag drop action " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Event handler called when a Podcast node is dragged over the node in the elvaria Tree
    ''' </summary>
    ''' <param name="sender">Instance calling this function</param>
    ''' <param name="e">Information for the function to act on</param>
    ''' <remarks>Sets the proper drop effect and selects the node under the data</remarks>
    Public Sub elvariaCategoriesView_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) _
        Handles elvariaCategoriesView.DragOver
        ' Decides the drop effect while the pointer moves. Screen coordinates are converted to
        ' tree coordinates, and the node under the pointer must be a non-root category. It becomes
        ' the tree's selection, which DragDrop later reads as its target.
        Dim targetPoint As Point
        Dim myTreeView As TreeView
        Dim targetNode As TreeNode
        Try
            If (Not e.Data.GetDataPresent _
                ("DalneZo.PodcastNode", True)) Then Return

            ' Retrieve the client coordinates of the drop location.
            myTreeView = CType(sender, TreeView)
            targetPoint = myTreeView.PointToClient _
                                (New Point(e.X, e.Y))

            ' Select the node at the mouse position.
            targetNode = myTreeView.GetNodeAt(targetPoint)

            ' Empty space (Nothing) and audio leaves fail this type test, so both refuse the drop.
            If Not TypeOf targetNode Is CvCategoryNode Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            Dim tNode As CvCategoryNode = CType(targetNode, CvCategoryNode)

            ' True exactly when ID is 0, meaning the pointer is over the root.
            If Not tNode.ID <> 0 Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            ' Reselecting only when the hovered node changes avoids repeated selection events.
            ' Each change still raises elvariaCategoriesView_AfterSelect, which updates
            ' AssignButton.
            If Not (myTreeView.SelectedNode Is targetNode) Then
                myTreeView.SelectedNode = targetNode

                ' Make sure that the target node isn't a child of the dragged node.
                Dim dragNode As TreeNode = CType(e.Data.GetData _
                    ("DalneZo.PodcastNode"), TreeNode)
                ' Walks from the target up through its parents and refuses the drop if the dragged
                ' node is the target or one of its ancestors.
                While Not (targetNode Is Nothing)
                    If (targetNode Is dragNode) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                    targetNode = targetNode.Parent
                End While

            End If

            ' Specify that the target node should be dropped.
            e.Effect = DragDropEffects.Move

        Catch ex As Exception
            Log.al("Podcast Download Manager could not perform a drag drop action " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the node selected by the user into ElvaRia Tree 
    ''' </summary>
    ''' <param name="sender">Instance calling the function</param>
    ''' <param name="e">Information for the action being performed</param>
    ''' <remarks> The target/parent node is a "category node" while the node the user 
    ''' is dragging is a podcast node.
    '''  </remarks>
    Public Sub elvariaCategoriesView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) _
        Handles elvariaCategoriesView.DragDrop
        Try
            ' The drop imports every PodcastNode currently selected in channelTreeView, not only
            ' the one dragged. The target is the category node that DragOver left selected.
            If (Not e.Data.GetDataPresent("DalneZo.PodcastNode", True)) Then Return

            ' Get the PodcastNode being dragged 
            Dim tvMy As TreeView = CType(sender, TreeView)
            Dim draggedNode As PodcastNode = CType(e.Data.GetData _
                    ("DalneZo.PodcastNode"), TreeNode)

            ' Gets the target/parent node.
            Dim categoryNode As CvCategoryNode = CType(tvMy.SelectedNode, CvCategoryNode)

            ' Ends the drop when the tree has no selection.
            If categoryNode Is Nothing Then Exit Sub

            ' SelectedNodes on channelTreeView returns the multi-selection as an ArrayList, which
            ' may also contain ChannelNodes; the type test below skips them.
            Dim selectedPodCastNodes As ArrayList = channelTreeView.SelectedNodes

            For i As Integer = 0 To selectedPodCastNodes.Count - 1
                If TypeOf selectedPodCastNodes(i) Is PodcastNode Then

                    Dim castNode As PodcastNode = CType(selectedPodCastNodes(i), PodcastNode)
                    ' The category is checked in the database before each insert. If it has been
                    ' deleted since the tree was built, the tree is reloaded instead of writing
                    ' anything.
                    If ifCategoryExists(categoryNode.ID) = True Then
                        ' On success a fresh PodcastNode is added under the category, so the tree
                        ' shows the import without a full reload. On failure the episode is only
                        ' logged.
                        If InsertIntoDatabase(categoryNode.ID, castNode.podcastTitle, castNode.podcastLink, castNode.podcastChannelURL, castNode.podcastFileSize) = True Then
                            Dim AudioNode As New PodcastNode(castNode.podcastTitle, castNode.podcastFileSize, castNode.podcastLink, castNode.podcastChannelURL)
                            AudioNode.SelectedImageIndex = 2
                            AudioNode.ImageIndex = 2
                            categoryNode.Nodes.Add(AudioNode)
                            castNode.ImageIndex = 2
                            castNode.SelectedImageIndex = 2
                            castNode.EnsureVisible()
                            ' Moving the selection to the new leaf does not change the target of
                            ' later iterations, because categoryNode was read once before the
                            ' loop.
                            tvMy.SelectedNode = AudioNode
                        Else
                            Log.al("Unable to insert " & castNode.podcastTitle & " into database")
                        End If
                    Else
                        ' Reloading replaces every node, so categoryNode still refers to a node
                        ' that is no longer in the tree for the rest of the loop.
                        refreshCategoryTree()
                    End If
                End If
            Next


        Catch ex As Exception
            Log.al("Podcast Download Manager could not perform a drag drop action " & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Import Function"

    ''' <summary>
    ''' Imports one cached episode into a category. It finds the cache file from the link in Source
    ''' and reads its duration, checks the category, and inserts a CV_Videos row and a
    ''' CV_AudioChapters row in one transaction. It then copies the file to audioFileDirPath under
    ''' the new ID, encrypts that copy, and commits. It returns True only when the commit succeeds;
    ''' every failure path returns False after closing the connection.
    ''' </summary>
    Private Function InsertIntoDatabase(ByVal categoryID As Integer, ByVal title As String, _
            ByVal Source As String, ByVal publisher As String, ByVal FileSize As Double) As Boolean
        Dim Connections As OleDbConnection = Nothing
        Dim Command As OleDbCommand
        Dim TranThree As OleDbTransaction
        Dim objCVCategoryBasicData As CvCategoryBasicInfo
        Dim sSQL As String
        Dim sProducer As String = ""
        Dim sDescription As String = ""
        ' The same naming rule downloadPodCast uses, so the file is found only when the link text
        ' matches the one it was downloaded from.
        Dim audioFileName As String = Encryption.MD5Encrypt(Source) & ".mp3"
        ' Called before the existence check is safe, because GetAudioFileDuration returns
        ' TimeSpan.Zero on any failure instead of throwing.
        Dim audioDuration As System.TimeSpan = GetAudioFileDuration(cacheDirectory & "\" + audioFileName)
        Dim insertedAudioID As Integer
        Dim inserted As Boolean

        ' Check if the audio file exists
        Try
            ' When the cached file is gone, the downloaded list and channel tree are refreshed.
            ' refreshDownloadedEpisodeList drops rows without a file, so the episode disappears
            ' from the tree.
            If Not File.Exists(cacheDirectory & "\" & audioFileName) Then
                MsgBox(audioFileName & " was missing from the cache directory, please re-download this file.", MsgBoxStyle.Exclamation, Me.Text)
                Log.al("insertIntoDatabase : File was missing : " & audioFileName)
                refreshDownloadedEpisodeList()
                refreshChannelTree()
                inserted = False
                ' Jumps to the shared exit, which closes the connection if it was opened and
                ' returns False.
                GoTo reurn
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("insertIntoDatabase : " + ex.ToString())
            inserted = False
            GoTo reurn
        End Try

        Log.al("Connecting to database")
        Try
            ' This connection carries the transaction; ifCategoryExists and GetCategoryBasicInfo
            ' open connections of their own.
            Connections = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databaseFilePath & ";Persist Security Info=False")
            Connections.Open()
        Catch ex As Exception
            Log.al("insertIntoDatabase : " + ex.ToString())
            MsgBox("Podcast Manager could not connect to ElvaRia database. Error: -5702 " & vbCrLf & vbCrLf & ex.Message & Environment.NewLine & _
                "It should be located at " & databaseFilePath & Environment.NewLine & "Please report this error to your system adminstrator." & Environment.NewLine & _
                "For more information please visit http://www.vendor.example/support", MsgBoxStyle.Critical, Me.Text)
            inserted = False
            GoTo reurn
        End Try

        'Add the audio file details to a database
        Log.al("Insert into CV_Videos")

        'Insert into CV_Videos
        If ifCategoryExists(categoryID) Then
            ' Find the parent's permissions
            objCVCategoryBasicData = GetCategoryBasicInfo(categoryID)
        Else
            ' A category deleted since the user picked it ends the import with nothing written.
            Log.al("Category ID : " & CStr(categoryID) & "does not exist")
            Connections.Close()
            Return False
        End If

        ' Create a Transaction
        Try
            ' The transaction covers both inserts. It is committed only after the library copy
            ' exists and has been encrypted, so a failed copy or encryption leaves no rows once
            ' rolled back.
            TranThree = Connections.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)

            ' Insert into CV_Videos
            sSQL = "INSERT INTO CV_Videos" & _
               " (CategoryID, VideoTitle, Source, ObjectTypeID, Producer, Description, PermissionValue, Duration, HomeStatus)" & _
               "VALUES " & _
               "(@CategoryID, @Title, @Source, 3, @Producer, @Description, @PermissionValue, @Duration, @HomeStatus)"
            ' The Jet OLE DB provider binds parameters by position, not by name, so the
            ' Parameters.Add order must match the order of the placeholders in VALUES; the literal
            ' 3 needs no parameter.
            Command = New OleDbCommand(sSQL, Connections, TranThree)
            Command.Parameters.Add(New OleDbParameter("@CategoryID", OleDbType.Integer))
            Command.Parameters.Add(New OleDbParameter("@Title", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@Source", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@Producer", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@Description", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            Command.Parameters.Add(New OleDbParameter("@Duration", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@HomeStatus", OleDbType.Integer))
            Command.Parameters("@CategoryID").Value = categoryID
            Command.Parameters("@Title").Value = title
            ' The Source column receives the channel URL passed as publisher, while the episode
            ' link only names the cached file.
            Command.Parameters("@Source").Value = publisher
            Command.Parameters("@Producer").Value = sProducer
            Command.Parameters("@Description").Value = sDescription
            Command.Parameters("@PermissionValue").Value = objCVCategoryBasicData.Permission
            ' GetAudioFileDuration already rounds down to whole seconds, so Ceiling changes
            ' nothing for those values; 185 seconds is passed to ToReadableDuration as 185.
            Command.Parameters("@Duration").Value = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CType(Math.Ceiling(audioDuration.TotalSeconds), Integer))
            Command.Parameters("@HomeStatus").Value = objCVCategoryBasicData.HomeStatus
            Command.ExecuteNonQuery()

            'Get the Audio ID
            Command = New OleDbCommand("SELECT @@IDENTITY", Connections, TranThree)
            ' @@IDENTITY on the same connection returns the AutoNumber that this connection's
            ' CV_Videos insert just created; it becomes the chapter row's AudioID.
            insertedAudioID = CType(Command.ExecuteScalar(), Integer)

            'Command to insert information into CV_AudioChapters
            Command = New OleDbCommand("INSERT INTO CV_AudioChapters (AudioID, ChapterNumber, FileExtension, FileSize, ChapterTime, ChapterTitle, PermissionValue, Checksum)" & _
                "VALUES(@AudioID, 1, @FileExtension, @FileSize, @ChapterTime, @ChapterTitle, @PermissionValue, @Checksum)", Connections, TranThree)
            ' The chapter row always has ChapterNumber 1, so each import is a single-chapter item
            ' whose file is the whole episode.
            Command.Parameters.Add(New OleDbParameter("@AudioID", OleDbType.Integer))
            Command.Parameters.Add(New OleDbParameter("@FileExtension", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@FileSize", OleDbType.Integer))
            Command.Parameters.Add(New OleDbParameter("@ChapterTime", OleDbType.Integer))
            Command.Parameters.Add(New OleDbParameter("@ChapterTitle", OleDbType.VarChar))
            Command.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            'Calculate checksum here
            Command.Parameters.Add(New OleDbParameter("@Checksum", OleDbType.VarChar))
            Command.Parameters("@AudioID").Value = insertedAudioID
            Command.Parameters("@FileExtension").Value = ".mp3"
            ' Stores the size in kilobytes; a 5,242,880-byte file gives 5120.
            Command.Parameters("@FileSize").Value = FileLen(cacheDirectory & "\" & audioFileName) / 1024
            ' Whole seconds, for example 185 for a file measured at 185.5 seconds.
            Command.Parameters("@ChapterTime").Value = audioDuration.TotalSeconds 'duration of the sound clip
            Command.Parameters("@ChapterTitle").Value = title
            Command.Parameters("@PermissionValue").Value = objCVCategoryBasicData.Permission

            Using calculator As CvCalculator = New CvCalculator()

                ' The checksum is taken from the cached file, which is never encrypted, before the
                ' library copy is made.
                Command.Parameters("@Checksum").Value = calculator.MD5CalcFile(System.IO.Path.Combine(cacheDirectory, audioFileName))
            End Using
            Command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Podcast Manager encountered an error while updating the database, Error Code : -5720 " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager encountered an error while updating the database, Error Code : -5720." & ex.ToString)
            inserted = False
            GoTo reurn
        End Try

        'Find out the id of the audio file inserted 
        Try
            ' @@IDENTITY now reports the most recent insert, the CV_AudioChapters row, so
            ' insertedAudioID is replaced by that row's identity before it names the library file.
            Command = New OleDbCommand("SELECT @@IDENTITY", Connections, TranThree)
            insertedAudioID = CType(Command.ExecuteScalar(), Integer)
        Catch ex As Exception
            MsgBox("Podcast Manager encountered an error while reading from the database. Error Code : -5711 " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Podcast Manager encountered an error while reading from the database. Error Code : -5711. " & ex.ToString)
            Try
                TranThree.Rollback()
            Catch ex1 As Exception
                Log.al("insertIntoDatabase : " + ex.ToString())
            End Try
            inserted = False
            GoTo reurn
        End Try


        'Copy the file to the directory where the library audio files are stored
        Try
            Log.al("Copying " & audioFileName & " to datapath")
            ' File.Copy does not overwrite by default, so a file already holding this ID is
            ' deleted first to keep the copy from failing.
            If File.Exists(audioFileDirPath & "\" & insertedAudioID & ".mp3") Then
                File.Delete(audioFileDirPath & "\" & insertedAudioID & ".mp3")
                Log.al("insertIntoDatabase : Deleting a file from the ElvaRia Library - does not match database entry ")
            End If
            ' The library copy is named after the new chapter ID. Only that copy is passed to
            ' EncryptFile; the hashed cache copy is left as downloaded, for later imports.
            File.Copy(cacheDirectory & "\" & audioFileName, audioFileDirPath & "\" & insertedAudioID & ".mp3")
        Catch ex As Exception
            Log.al("insertIntoDatabase : " + ex.ToString())
            MsgBox("Podcast Manager was unable to copy the file " & insertedAudioID & ".mp3 to the ElvaRia Library Server. Error Code : -5780" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Try
                TranThree.Rollback()
            Catch ex1 As Exception
                Log.al("insertIntoDatabase : " + ex.ToString())
            End Try
            inserted = False
            GoTo reurn
        End Try

        'Encrypt the audio file in the data directory 
        Try
            ' Only the library copy's path is passed; failure rolls back both inserts so the
            ' database never lists an unencrypted file.
            Dim encryptor As Encryption = New Encryption
            encryptor.EncryptFile(audioFileDirPath & "\" & insertedAudioID & ".mp3")
            encryptor = Nothing
        Catch ex As Exception
            Log.al("insertIntoDatabase : " + ex.ToString())
            MsgBox("Podcast Manager was unable to encrypt the file " & insertedAudioID & ".mp3  the target file may be used by another process. Error Code : -5781" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Try
                TranThree.Rollback()
            Catch ex1 As Exception
                Log.al("insertIntoDatabase : " + ex.ToString())
            End Try
            inserted = False
            GoTo reurn
        End Try

        Try
            ' If the commit or close fails, the library copy is deleted below, so a file never
            ' remains without its rows.
            TranThree.Commit()
            Connections.Close()
        Catch ex As Exception
            Log.al("insertIntoDatabase : " + ex.ToString())
            Try
                ' A failed delete is only logged; the result is still False.
                File.Delete(audioFileDirPath & "\" & insertedAudioID & ".mp3")
            Catch ex1 As Exception
                Log.al("insertIntoDatabase : " + ex1.ToString())
            End Try
            inserted = False
            GoTo reurn
        End Try
        ' Success returns directly, because the connection was already closed after the commit.
        Return True
reurn:
        ' Shared exit for every failure after the start; inserted is False on each path that
        ' reaches it.
        If Connections IsNot Nothing Then Connections.Close()
        Return inserted

    End Function

    ''' <summary>
    ''' Given the ID of a category in the library database, returns the Basic Info
    ''' object containing permission and homestatus values that were set 
    ''' for the category. If an exception is thrown while retrieving the category
    ''' info, the returned object keeps its default values.
    ''' </summary>
    ''' <param name="categoryID">Database ID of the category</param>
    ''' <returns>Category Basic Info object</returns>
    ''' <remarks></remarks>
    Private Function GetCategoryBasicInfo(categoryID As Integer) As CvCategoryBasicInfo
        ' Reads PermissionValue and HomeStatus for one category on a connection of its own. No
        ' matching row, or any error such as a Null value rejected by GetInt32, leaves the
        ' CvCategoryBasicInfo defaults. Finally closes the connection on every path.
        Dim Connections As OleDbConnection = Nothing
        Dim Command As OleDbCommand = Nothing
        Dim objCVCategoryBasicData As New CvCategoryBasicInfo

        Try

            Connections = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databaseFilePath & ";Persist Security Info=False")
            Connections.Open()

            Command = New OleDbCommand("SELECT PermissionValue, HomeStatus FROM CV_Categories WHERE ID = @ID", Connections)
            Command.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
            Command.Parameters("@ID").Value = categoryID

            Using dr As OleDbDataReader = Command.ExecuteReader()

                If (dr IsNot Nothing) AndAlso (dr.Read()) Then
                    ' GetInt32 expects 32-bit integer columns; another column type throws and
                    ' falls to the Catch, leaving the defaults.
                    objCVCategoryBasicData.Permission = dr.GetInt32(dr.GetOrdinal("PermissionValue"))
                    objCVCategoryBasicData.HomeStatus = dr.GetInt32(dr.GetOrdinal("HomeStatus"))
                End If
            End Using

        Catch ex As Exception
            ' Only logged, so the import goes on with the default permission and home status.
            Log.al(String.Format("Failed to get library category info (Category ID: {0}) - {1}", categoryID, ex.ToString()))
        Finally
            If Connections IsNot Nothing Then
                Connections.Close()
            End If
        End Try

        ' Always returns an object, filled or default, so callers never receive Nothing.
        Return objCVCategoryBasicData
    End Function

#End Region


#Region "Assign Button"

    ''' <summary>
    ''' Splits podcastManagement between the two trees with AssignButton between them. Each tree
    ''' gets half the width minus 24 pixels; an 800-pixel panel gives trees 376 pixels wide. Nothing
    ''' is laid out while the application has no active form.
    ''' </summary>
    Private Sub podcastmanagement_resize(ByVal sender As Object, ByVal e As EventArgs) Handles podcastManagement.Resize
        Try
            If Not (channelTreeView Is Nothing Or Form.ActiveForm Is Nothing) Then
                ' The division gives a Double, which is converted to the Integer Width on
                ' assignment.
                channelTreeView.Width = (podcastManagement.Width / 2) - 24
                lblDownloadedEpisodesTree.Width = channelTreeView.Width
                lblDownloadedEpisodesTree.Left = channelTreeView.Left
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("podcastManagement_resize : " & ex.ToString)
        End Try
        Try
            If Not (elvariaCategoriesView Is Nothing Or Form.ActiveForm Is Nothing) Then
                If Not (AssignButton Is Nothing Or Form.ActiveForm Is Nothing) Then
                    AssignButton.Left = channelTreeView.Left + channelTreeView.Width
                End If
                elvariaCategoriesView.Width = (podcastManagement.Width / 2) - 24
                ' The library tree starts right after the button, which itself sits at the right
                ' edge of the channel tree, so the three controls sit side by side with no gap.
                elvariaCategoriesView.Left = AssignButton.Left + AssignButton.Width
                lblLibraryCategoryTree.Width = elvariaCategoriesView.Width
                lblLibraryCategoryTree.Left = elvariaCategoriesView.Left
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("podcastManagement_resize :" & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Imports each selected PodcastNode into the category selected in the library tree, through
    ''' InsertIntoDatabase. Each success adds a leaf under that category. At the end the last leaf
    ''' added becomes the selection, or the selection is cleared when none succeeded.
    ''' </summary>
    Private Sub AssignButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssignButton.Click
        Try
            Dim selectedPodCastNodes As ArrayList = channelTreeView.SelectedNodes
            Dim audioNode As PodcastNode = Nothing
            For i As Integer = 0 To selectedPodCastNodes.Count - 1
                If TypeOf selectedPodCastNodes(i) Is PodcastNode Then

                    Dim castNode As PodcastNode = CType(selectedPodCastNodes(i), PodcastNode)

                    Dim selectedCategoryNode As TreeNode = Me.elvariaCategoriesView.SelectedNode
                    ' A non-category selection (a leaf or Nothing) skips that episode; the loop
                    ' goes on with the others.
                    If TypeOf selectedCategoryNode Is CvCategoryNode Then

                        Dim tNode As CvCategoryNode = CType(Me.elvariaCategoriesView.SelectedNode, CvCategoryNode)


                        ' True when the root (ID 0) is selected; Exit Sub abandons the whole
                        ' click, including episodes not yet processed.
                        If Not tNode.ID <> 0 Then
                            Exit Sub
                        End If

                        'Adds an audio file to the Elvaria Category Node
                        If InsertIntoDatabase(tNode.ID, castNode.podcastTitle, castNode.podcastLink, castNode.podcastChannelURL, castNode.podcastFileSize) Then
                            ' The new leaf copies the title, size, link and channel URL of the
                            ' source node.
                            audioNode = New PodcastNode(castNode.podcastTitle, castNode.podcastFileSize, castNode.podcastLink, castNode.podcastChannelURL)
                            audioNode.SelectedImageIndex = 2
                            audioNode.ImageIndex = 2
                            tNode.Nodes.Add(audioNode)
                        Else
                            Log.al("Podcast Download Manager could not insert" & castNode.podcastTitle & "into database")
                        End If
                    End If
                End If
            Next
            'elvaria tree node 
            elvariaCategoriesView.SelectedNode = audioNode
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("Failed to add podcast audio to the library: " & ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Enables the assign button if the user has selected a library category node 
    ''' to move a podcast node into 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles channelTreeView.AfterSelect
        ' AssignButton is enabled only when the channel tree selection is a PodcastNode and the
        ' library selection is any CvCategoryNode, the root included. It is disabled when the
        ' library selection is missing or a leaf. Selecting a ChannelNode leaves the button as it
        ' was. The root is accepted here but refused when the button is clicked.
        Try
            If Not channelTreeView.SelectedNode Is Nothing Then
                Dim podcastTreeNode As TreeNode = channelTreeView.SelectedNode
                If TypeOf podcastTreeNode Is PodcastNode Then

                    If Not elvariaCategoriesView.SelectedNode Is Nothing Then
                        Dim elvariaTreeNode As TreeNode = elvariaCategoriesView.SelectedNode
                        If TypeOf elvariaTreeNode Is CvCategoryNode Then
                            ' Enabling needs both selections, so each tree's AfterSelect handler
                            ' repeats the same test.
                            AssignButton.Enabled = True

                        Else
                            AssignButton.Enabled = False
                        End If
                    Else
                        AssignButton.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("channelTreeView_AfterSelect : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the assign button if the user has selected a library category node 
    ''' to move a podcast node into by looking at both treeview afterselect event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub elvariaCategoriesView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles elvariaCategoriesView.AfterSelect
        ' Same rule as channelTreeView_AfterSelect, run when the library selection changes, so the
        ' button tracks both trees.
        Try
            If Not channelTreeView.SelectedNode Is Nothing Then
                Dim podcastTreeNode As TreeNode = channelTreeView.SelectedNode
                If TypeOf podcastTreeNode Is PodcastNode Then

                    If Not elvariaCategoriesView.SelectedNode Is Nothing Then
                        Dim elvariaTreeNode As TreeNode = elvariaCategoriesView.SelectedNode
                        If TypeOf elvariaTreeNode Is CvCategoryNode Then
                            AssignButton.Enabled = True

                        Else
                            AssignButton.Enabled = False

                        End If
                    Else
                        AssignButton.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("elvariaCategoriesView_AfterSelect : " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' With a single node selected, a mouse press moves the selection to the node under the pointer
    ''' before the tree handles the click. With several selected, the multi-selection is left as it
    ''' is.
    ''' </summary>
    Private Sub channelTreeView_onClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles channelTreeView.MouseDown
        Try
            ' Clicking empty space makes GetNodeAt return Nothing, which clears the selection.
            If channelTreeView.SelectedNodes.Count = 1 Then
                Dim clickedNode As TreeNode = channelTreeView.GetNodeAt(e.X, e.Y)
                channelTreeView.SelectedNode = clickedNode
            End If
        Catch ex As Exception
            Log.al("channelTreeView_onClick" + ex.ToString)
        End Try
    End Sub

#End Region

#Region "Channel View"

    ''' <summary>
    ''' Refreshes the channel list view.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshChannelList()
        ' Rebuilds channelView from Channels.xml as one item per row, title first and link as
        ' sub-item 1. A missing or unreadable file ends with a new empty list written to disk.
        channelView.Items.Clear()

        Dim channelDataSet As DataSet = New DataSet("Channels")
        Dim channelDataTable As DataTable = New DataTable
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")
        Catch ex As Exception
            Log.al("refreshChannelList : " & ex.ToString)
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted or is missing. Creating new channel list." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
        Try
            ' An empty channel file reads back without a table, so this also runs for a valid but
            ' empty list.
            If Not channelDataSet.Tables.Contains("Channels") Then
                'Create repository
                Log.al("Writing empty channels xml")
                channelDataSet.Tables.Add("Channels")
                channelDataTable = channelDataSet.Tables("Channels")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("Link")
                channelDataSet.WriteXml(cacheDirectory & "\Channels.xml")
            End If
        Catch ex As Exception
            Log.al("refreshChannelList : " & ex.ToString)
            MsgBox("Podcast Manager could not write channel list to file" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

        Try
            ' refresh the channel view listview with the xml 
            If channelDataSet.Tables.Contains("Channels") Then
                channelDataTable = channelDataSet.Tables("Channels")
                For Each dr As DataRow In channelDataTable.Rows
                    Dim channelTitle As String
                    channelTitle = CType(dr.Item("Title"), String)
                    Dim channelItem As New ListViewItem(channelTitle)
                    ' Sub-item 1 holds the link, the URL requested by refreshEpisodeView2 and the
                    ' key used by channel removal.
                    channelItem.SubItems.Add(dr.Item("Link"))
                    channelView.Items.Add(channelItem)
                Next
            End If
        Catch ex As Exception
            Log.al("refreshChannelList : " & ex.ToString)
            MsgBox("Podcast Manager encountered an error while accessing the channel listview control" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the submitted address is in the proper form;
    ''' then gets the podcast information if a validation failure
    ''' is not detected.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub addFeed_Click(ByVal sender As Object, ByVal e As EventArgs) Handles addFeedButton.Click
        ' Get and trim the url from the input box.
        Dim url As String = txtFeedUrl.Text.Trim()

        ' An empty or all-space entry does nothing; otherwise the trimmed text is written back to
        ' the box.
        If String.IsNullOrEmpty(url) = True Then
            Exit Sub
        End If
        txtFeedUrl.Text = url

        ' Stores the channel.xml document.
        Dim podCastXML As XmlDocument = New XmlDocument
        Dim currentItem As ListViewItem = New ListViewItem()

        Dim podCastTitle As String = Nothing
        Dim podCastLink As String
        Dim podCastDescription As String

        ' Add the default protocol if it is not specified by the user.
        If url.StartsWith("http://") = False AndAlso url.StartsWith("https://") = False Then
            url = "http://" & url
        End If

        ' Checks that the channel has not already been subscribed to.
        If Me.checkIfChannelExists(url) = True Then
            MsgBox(url + " already exists in the channel list", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If

        ' Try to load the channel xml from the web.
        Dim feedRequest As HttpWebRequest
        Try
            ' Times out after 10,000 ms, follows redirects and sends the shared user agent string.
            ' An address Uri cannot parse is reported here.
            feedRequest = DirectCast(System.Net.WebRequest.Create(New Uri(url)), System.Net.HttpWebRequest)
            feedRequest.Timeout = 10000
            feedRequest.AllowAutoRedirect = True
            feedRequest.UserAgent = CvPodcastInfo.HttpUserAgentString
        Catch ex As Exception
            Log.al("addFeed_click : " & ex.ToString)
            MsgBox(String.Format("ElvaRia Podcast Manager cannot connect to {0}. Please make sure that the entered podcast URL is correct and the proxy settings are correct.{1}{1}{2}", url, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End Try

        ' If proxy is enabled in ElvaRia Desktop then use it
        Try
            ' The proxy comes from GetCurrentProxy, so the request uses the configured proxy
            ' setting rather than the platform default.
            feedRequest.Proxy = GetCurrentProxy()
        Catch ex As Exception
            Log.al("addFeed_click : " & ex.ToString)
            MsgBox("Podcast Manager could not create a web proxy. Error : -5760 " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End Try

        ' Attempt to load the feed as an XML Document.
        Try
            ' With no XmlResolver, loading the feed fetches no external DTDs or entities.
            podCastXML.XmlResolver = Nothing
            Using feedResponse As WebResponse = feedRequest.GetResponse()
                podCastXML.Load(feedResponse.GetResponseStream)
            End Using
        Catch ex As WebException
            ' The 404 case is recognised from the exception's message text; any other failure gets
            ' the generic message.
            If ex.Message.Contains("404") Then
                MsgBox("The podcast feed could not be found.", MsgBoxStyle.Critical, Me.Text)
            Else
                MsgBox("Podcast Manager encountered a problem while loading the podcast feed :" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            End If
            Exit Sub
        Catch ex As Exception
            Log.al("addFeed_click : " & ex.ToString)
            MsgBox("Podcast Manager encountered a problem while loading the podcast feed :" + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End Try

        ' Attempts to parse the feed.
        Try
            ' A feed must have channel/title, channel/link and channel/description, or the bare
            ' exception below reports a parse failure. When several match, the last node's text is
            ' kept. Only the title is saved, together with the URL the user entered.
            Dim nodeList As XmlNodeList = podCastXML.SelectNodes("//channel/title")
            If nodeList.Count = 0 Then
                Throw New Exception
            End If
            For Each titleNode As XmlNode In nodeList
                podCastTitle = titleNode.InnerText
            Next

            nodeList = podCastXML.SelectNodes("//channel/link")
            If nodeList.Count = 0 Then
                Throw New Exception
            End If

            For Each linkNode As XmlNode In nodeList
                podCastLink = linkNode.InnerText
            Next

            nodeList = podCastXML.SelectNodes("//channel/description")
            If nodeList.Count = 0 Then
                Throw New Exception
            End If

            For Each descriptionNode As XmlNode In nodeList
                podCastDescription = descriptionNode.InnerText
            Next

        Catch ex As Exception
            Log.al("addFeed_click : " + ex.ToString)
            MsgBox("Podcast Manager encountered a problem while parsing the podcast feed - feed may not conform to the RSS 2.0 Specification" + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End Try

        'Cache default channels in a channels cache
        Dim channelDataTable As DataTable = New DataTable
        Dim channelDataSet As DataSet = New DataSet("Channels")
        ' Only warns; the reads below fail, and a fresh Channels table is created so the new
        ' channel can still be saved.
        If Not System.IO.File.Exists(cacheDirectory & "\Channels.xml") Then
            MsgBox("Podcast Manager could not locate the channel list. Please restart the Podcast Manager", MsgBoxStyle.Critical, Me.Text)
        End If

        'Reading from xml
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")
        Catch ex As Exception
            Log.al("addFeed_click : " & ex.ToString)
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' Gives the dataset a Channels table with both columns when the file had none, so the new
        ' row below has somewhere to go.
        If Not channelDataSet.Tables.Contains("Channels") Then

            'Create new channels datatable
            channelDataSet.Tables.Add("Channels")
            channelDataTable = channelDataSet.Tables("Channels")
            channelDataTable.Columns.Add("Title")
            channelDataTable.Columns.Add("Link")
        End If

        ' Clear removes rows but keeps the table and its columns. The file is then read again into
        ' the emptied table, so existing channels are loaded once and not twice.
        channelDataSet.Clear()

        Try
            ' Reading into the existing table appends the saved rows to it.
            channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")      ' Reloads Channels.xml
        Catch ex As Exception
            Log.al("addFeed_Click : " & ex.ToString)
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        'Add to the datatable here
        Try
            ' The new row stores the title from the feed and the URL as entered (with any added
            ' prefix); it is written with all existing rows, replacing the file.
            channelDataTable = channelDataSet.Tables("Channels")
            Dim newRow As DataRow = channelDataTable.NewRow
            newRow.Item("Title") = podCastTitle
            newRow.Item("Link") = url
            channelDataTable.Rows.Add(newRow)
            channelDataSet.WriteXml(cacheDirectory & "\Channels.xml")

            'add to listview 
            currentItem = New ListViewItem(podCastTitle)
            currentItem.SubItems.Add(url)
            channelView.Items.Add(currentItem)
        Catch ex As Exception
            MsgBox("Podcast Manager could not write channel list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("addFeed_click : " & ex.ToString)
        End Try

        txtFeedUrl.Text = ""

        ' Both views are rebuilt from the file just written, so the item added by hand above is
        ' replaced by the same data.
        refreshChannelList()
        refreshChannelTree()

    End Sub

    ''' <summary>
    ''' Returns the configured proxy when ZalroNexObject reports it enabled, and otherwise the
    ''' object from GetEmptyProxy. Callers always assign a non-default proxy object.
    ''' </summary>
    Private Function GetCurrentProxy() As IWebProxy
        If ZalroNex.ZalroNexObject.IsRenvoVelProxyEnabled() Then
            Return ZalroNex.ZalroNexObject.GetRenvoVelProxy(False)
        End If
        Return ZalroNex.ZalroNexObject.GetEmptyProxy()
    End Function

#End Region

#Region "Functions for downloading podcasts"


    ''' <summary>
    ''' Writes a podcast to a local cache directory
    ''' </summary>
    ''' <param name="retrieveEpisodeItem"> The listViewItem containing the details of the podcast being downloaded</param>
    ''' <remarks></remarks>
    Private Sub downloadPodCast(ByVal retrieveEpisodeItem As ListViewItem)
        ' Downloads the episode in retrieveEpisodeItem, the head of episodeQueue, to its cache
        ' file in 256-byte blocks. The expected length comes from the item's Tag or the
        ' Content-Length header. After each block the progress text and the cancel flag are
        ' checked. Every failure ends by throwing, which downloadQueue counts as a failed attempt.
        Dim bytesRead As Integer
        Dim readBuf() As Byte
        Dim httpWebRequestDownload As HttpWebRequest = Nothing
        Dim webResponseDownload As WebResponse
        Dim responseStream As Stream
        Dim writeStream As FileStream
        Dim audioFileName As String = Nothing
        Dim contentLength As Integer
        Dim percentDownloaded As Integer
        Dim percentage As Double
        Dim tim As Timers.Timer
        Dim retrievePodCastLink As String = Nothing

        ' Create a new timer to count to seconds
        tim = New Timers.Timer(1000)
        ' Ticks every 1000 ms on a thread-pool thread; TimerFired marshals itself to the UI
        ' thread. The timer starts only when the read loop begins.
        AddHandler tim.Elapsed, AddressOf TimerFired

        'get link and filename to download
        Try
            ' Get Podcast Link
            retrievePodCastLink = retrieveEpisodeItem.SubItems(2).Text
            ' The cache name comes from the enclosure link in sub-item 2, the same rule used when
            ' listing, importing and deleting.
            audioFileName = Encryption.MD5Encrypt(retrievePodCastLink) & ".mp3"

            Log.al("Downloading file : " & retrievePodCastLink & ":" & audioFileName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("downloadPodcast : " + ex.ToString)
        End Try

        ' The array's upper bound is 256, so it holds 257 bytes; reads ask for 256 at a time.
        readBuf = New [Byte](256) {}
        Try
            ' Queue position 0 matches episodeQueue(0), the item being downloaded, so status text
            ' goes on the queue clone.
            queueView.Items.Item(0).SubItems(4).Text = "Requesting file " & audioFileName
            httpWebRequestDownload = CType(WebRequest.Create(retrievePodCastLink), HttpWebRequest)
            httpWebRequestDownload.Timeout = 10000
            httpWebRequestDownload.AllowAutoRedirect = True
            httpWebRequestDownload.UserAgent = CvPodcastInfo.HttpUserAgentString
        Catch e As Exception
            Log.al("downloadPodcast : " & e.ToString)
            MsgBox("Podcast Manager encountered a problem while creating a web request. Error Code : -5751. " & vbCrLf & vbCrLf & e.Message, MsgBoxStyle.Critical, Me.Text)
            ' Stop downloading
            queueView.Items.Item(0).Selected = True
            ' Selecting the head and clearing the flag leave it marked for the cancellation code
            ' in the read loop; the throw counts as a failed attempt.
            MyClass.continueDownload = False
            Throw New Exception
        End Try

        Try
            'If ElvaRia has proxy enabled then use it
            httpWebRequestDownload.Proxy = GetCurrentProxy()
        Catch ex As Exception
            Log.al("downloadPodcast : " & ex.ToString)
            MsgBox("Podcast Manager could not create a web proxy. Error : -5760 " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Throw New Exception
        End Try

        Try
            webResponseDownload = httpWebRequestDownload.GetResponse()
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while waiting for a response from the server. Error Code : -5752. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Log.al("Download Podcast exception : " + ex.ToString)
            ' A response failure drops the head from both lists at once, keeping them aligned. The
            ' throw still increases retryCount in downloadQueue.
            queueView.Items.RemoveAt(0)
            episodeQueue.RemoveAt(0)
            Throw New Exception
        End Try
        writeStream = Nothing
        responseStream = Nothing

        Try
            ' FileMode.Create truncates any earlier partial file of the same name, so a retry
            ' starts from zero bytes.
            writeStream = New FileStream(cacheDirectory & "\" & audioFileName, FileMode.Create)
            responseStream = webResponseDownload.GetResponseStream()
            retrieveEpisodeItem.SubItems(4).Text = "Downloading.. "
            ' Re-renders the episode list so the original item's new status is shown.
            refreshEpisodeView()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("downloadPodcast : " + ex.ToString)
        End Try

        lastBytesRead = 0
        totalBytesRead = 0
        percentDownloaded = 0

        ' Tag holds the enclosure length set in refreshEpisodeView2. It is empty when the feed
        ' gave no usable length attribute, and then the response header must supply the length.
        If retrieveEpisodeItem.Tag Is Nothing Then
            ' ContentLength is -1 when the server sent no length header; the attempt is then
            ' abandoned, after handling any pending cancel.
            If Convert.ToInt32(webResponseDownload.ContentLength) < 0 Then
                writeStream.Close()
                webResponseDownload.Close()
                queueView.Items.Item(0).SubItems(4).Text = "Content Header is missing, Retrying.. (" & CStr(retryCount) & ")"
                'look for other items to delete
                If Not MyClass.continueDownload Then
                    'Local List for the episodes to be removed
                    Dim deleteQueue As Boolean = True
                    Dim deleteItemList As ArrayList = New ArrayList
                    Dim deleteEpisodeItemList As ArrayList = New ArrayList
                    ' Because queueView and episodeQueue share index order, each selected queue
                    ' item at position i is paired with episodeQueue(i). If the current link is
                    ' among them, deleteQueue becomes False and this download must stop as well.
                    For i As Integer = 0 To queueView.Items.Count - 1
                        Dim qitem As ListViewItem = queueView.Items(i)
                        If qitem.Selected Then
                            If qitem.SubItems(2).Text = retrievePodCastLink Then
                                deleteQueue = False
                            End If
                            deleteItemList.Add(qitem)
                            Dim episodeItem As ListViewItem = episodeQueue(i)
                            deleteEpisodeItemList.Add(episodeItem)
                        End If
                    Next
                    For i As Integer = 0 To deleteEpisodeItemList.Count - 1
                        episodeQueue.Remove(deleteEpisodeItemList(i))
                    Next
                    For i As Integer = 0 To deleteItemList.Count - 1
                        queueView.Items.Remove(CType(deleteItemList(i), ListViewItem))
                    Next
                    ' When the current download was cancelled, its partial file is deleted and the
                    ' flag re-armed before throwing. If other items were cancelled, only the flag
                    ' is re-armed.
                    If Not deleteQueue Then
                        writeStream.Close()
                        httpWebRequestDownload.Abort()
                        File.Delete(cacheDirectory & "\" & audioFileName)
                        tim.Stop()
                        lblTransferQueue.Text = " Transfer Queue"
                        MyClass.continueDownload = True
                        Throw New Exception
                    Else
                        MyClass.continueDownload = True
                    End If
                End If
                ' Reached every time the length is missing, so the item is retried up to the three
                ' attempts downloadQueue allows.
                Throw New Exception
            End If
            contentLength = CInt(webResponseDownload.ContentLength)
        Else
            ' The Tag holds the Integer byte count parsed from the enclosure.
            contentLength = CType(retrieveEpisodeItem.Tag, Integer)
        End If

        Try
            ' Rate counters start fresh for each download, so TimerFired reports an average over
            ' this file only.
            secondsPassed = 0
            lastTransferRate = 0
            tim.Enabled = True

            Do
                System.Windows.Forms.Application.DoEvents()
                ' Read returns 0 only at the end of the stream, which ends the Do loop below;
                ' writing 0 bytes on that last pass changes nothing.
                bytesRead = responseStream.Read(readBuf, 0, 256)
                writeStream.Write(readBuf, 0, bytesRead)

                Try
                    ' The percentage uses the total before this block is added further down, so it
                    ' trails by one block. The status text changes only when the rounded value
                    ' passes the last one shown; 500,000 of 1,000,000 bytes shows "Downloading..
                    ' 50%".
                    percentage = (CType(totalBytesRead, Double) / CType(contentLength, Double)) * 100
                    ' only refresh view every percent
                    If CInt(Format(percentage, "0")) > percentDownloaded Then
                        queueView.Items.Item(0).SubItems(4).Text = "Downloading.. " & Format(percentage, "0") & "%"
                        percentDownloaded = CInt(Format(percentage, "0"))
                    End If
                Catch
                    ' Reached when the percentage cannot be turned into a number. For example, a
                    ' contentLength of 0 gives NaN, which CInt cannot convert. The dots then cycle
                    ' among three texts to show activity.
                    If queueView.Items.Item(0).SubItems(4).Text = "Downloading... " Then
                        queueView.Items.Item(0).SubItems(4).Text = "Downloading.... "
                    ElseIf queueView.Items.Item(0).SubItems(4).Text = "Downloading.... " Then
                        queueView.Items.Item(0).SubItems(4).Text = "Downloading..... "
                    Else
                        queueView.Items.Item(0).SubItems(4).Text = "Downloading... "
                    End If
                End Try

                ' Read by TimerFired on the UI thread for the transfer rate.
                totalBytesRead += bytesRead


                ' Checked after every block, so a cancel takes effect within one 256-byte read.
                If Not MyClass.continueDownload Then
                    'Local List for the episodes to be removed
                    MyClass.retryCount = 0
                    ' Same selection scan as the missing-length path. retryCount is reset first so
                    ' a cancel is not counted as a failure.
                    Dim deleteQueue As Boolean = True
                    Dim deleteItemList As ArrayList = New ArrayList
                    Dim deleteEpisodeItemList As ArrayList = New ArrayList
                    ' Queue items are removed after the scan, because removing while iterating
                    ' would shift the indexes that pair queueView with episodeQueue.
                    For i As Integer = 0 To queueView.Items.Count - 1
                        Dim qitem As ListViewItem = queueView.Items(i)
                        If qitem.Selected Then
                            If qitem.SubItems(2).Text = retrievePodCastLink Then
                                deleteQueue = False
                            End If
                            deleteItemList.Add(qitem)
                            Dim episodeItem As ListViewItem = episodeQueue(i)
                            deleteEpisodeItemList.Add(episodeItem)
                        End If
                    Next
                    For i As Integer = 0 To deleteEpisodeItemList.Count - 1
                        episodeQueue.Remove(deleteEpisodeItemList(i))
                    Next
                    For i As Integer = 0 To deleteItemList.Count - 1
                        queueView.Items.Remove(CType(deleteItemList(i), ListViewItem))
                    Next
                    ' Only when the running episode was among the cancelled items are the stream
                    ' closed, the request aborted, the partial cache file deleted and the
                    ' exception thrown. The success path in downloadQueue is then skipped.
                    If Not deleteQueue Then
                        writeStream.Close()
                        MyClass.retryCount = 0
                        Try
                            httpWebRequestDownload.Abort()
                        Catch ex As Exception
                            Log.al("DownloadPodcast : " + ex.ToString)
                        End Try
                        File.Delete(cacheDirectory & "\" & audioFileName)
                        tim.Stop()
                        lblTransferQueue.Text = " Transfer Queue"
                        MyClass.continueDownload = True
                        Throw New Exception
                    Else
                        ' Other items were cancelled; the flag is re-armed and this download keeps
                        ' going.
                        MyClass.continueDownload = True
                    End If
                End If
            Loop While bytesRead <> 0
            ' The status goes on the original episodeView item, which refreshEpisodeView2 copies
            ' into the rebuilt list.
            retrieveEpisodeItem.SubItems(4).Text = "Downloaded"
            lblTransferQueue.Text = " Transfer Queue"
        Catch ex As Exception
            Log.al("Download podcast : " + ex.ToString)

            ' Rethrows a bare exception after logging, so downloadQueue counts the failure and
            ' leaves the item at the head for another attempt.
            Throw New Exception
        Finally
            ' Runs on every outcome: the timer stops, and the response and file are closed, so the
            ' cache file is not left locked.
            tim.Enabled = False
            lblTransferQueue.Text = " Transfer Queue"
            webResponseDownload.Close()
            writeStream.Close()
        End Try
        Try
            ' Closing an already closed FileStream has no effect, so this second close never fails
            ' on the normal path.
            writeStream.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("downloadPodCast : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the average rate once per second. Raised on a thread-pool thread, it re-posts itself
    ''' with BeginInvoke and returns, so the work runs on the UI thread. For example, 61,440 bytes
    ''' in the first second and 81,920 more in the next add 60.0 and 80.0 KB, shown as "70.0 KB/s".
    ''' </summary>
    Public Sub TimerFired(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If Me.InvokeRequired Then
            ' BeginInvoke does not wait, so the timer thread is never blocked by the UI.
            Me.BeginInvoke(New System.Timers.ElapsedEventHandler(AddressOf TimerFired), sender, e)
            Exit Sub
        End If
        Try
            Dim currentBytesRead As Integer = totalBytesRead
            ' Each second's kilobyte count is rounded to one decimal through Format and parsed
            ' back with CDbl; both use the current culture.
            Me.lastTransferRate = Me.lastTransferRate + CDbl(Format(((currentBytesRead - lastBytesRead) / 1024), "0.0"))
            secondsPassed += 1
            ' Average since the download began, total kilobytes divided by elapsed seconds, not
            ' the rate of the last second alone.
            lblTransferQueue.Text = " Transfer Queue : " & Format((lastTransferRate / secondsPassed), "0.0") & " KB/s"
            Dim firstItem As ListViewItem = queueView.Items.Item(0)
            lastBytesRead = currentBytesRead
        Catch ex As Exception
            Log.al("TimerFired : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Determines if episodes in the episode list
    ''' belong to a channel.
    ''' </summary>
    ''' <param name="ChannelURL">Address of the channel.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ifPodCastsBelongToChannel(ByVal ChannelURL As String) As Boolean
        ' Stores the channel.xml document.
        Dim channelDataTable As DataTable = New DataTable
        ' Reports whether Downloadedepisodes.xml has any row whose ChannelURL equals the given
        ' text, returning on the first match. Errors, or reaching the end, return the default
        ' False. It also clears downloadedEpisodeView, which the caller refreshes later.
        Dim channelDataSet As DataSet = New DataSet("downloadedEpisodesList")
        ' The cleared view is refilled by refreshDownloadedEpisodeList at the end of
        ' removeChannelMenu_Click.
        downloadedEpisodeView.Items.Clear()

        ' Tries to open the podcast list xml.
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            Log.al("ifPodCastsBelongToChannel : " + ex.ToString)
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        'Cache default channels in a channels cache
        Try
            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                'Create new channels datatable
                channelDataSet.Tables.Add("downloadedEpisodes")
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                channelDataTable.Columns.Add("Link")
                channelDataTable.Columns.Add("ChannelURL")
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            End If
        Catch ex As Exception
            Log.al("ifPodCastsBelongToChannel : " + ex.ToString)
            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

        Try

            If channelDataSet.Tables.Contains("downloadedEpisodes") Then
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")

                ' Look for episodes which belong to the channel.
                For Each dr As DataRow In channelDataTable.Rows
                    ' Exact text comparison with the link stored in Channels.xml.
                    If dr.Item("ChannelURL") = ChannelURL Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("ifPodCastsBelongToChannel : " + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Deletes episodes from the episode list
    ''' which belong to a channel.
    ''' </summary>
    ''' <param name="ChannelURL">Address of the channel.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function deletePodCastsBelongingToChannel(ByVal ChannelURL As String) As Boolean
        ' Stores the channel.xml document.
        Dim channelDataTable As DataTable = New DataTable
        ' Deletes the cached files of every downloaded episode of a channel and removes their rows
        ' from the in-memory table. The table is not written back here;
        ' refreshDownloadedEpisodeList, called afterwards, drops rows whose file is gone and saves
        ' the list.
        Dim channelDataSet As DataSet = New DataSet("downloadedEpisodesList")
        downloadedEpisodeView.Items.Clear()

        ' Tries to open the podcast list xml.
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            Log.al("deletePodCastsBelongingToChannel : " + ex.ToString)
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        'Cache default channels in a channels cache
        Try
            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                'Create new channels datatable
                channelDataSet.Tables.Add("downloadedEpisodes")
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                channelDataTable.Columns.Add("Link")
                channelDataTable.Columns.Add("ChannelURL")
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager could not write downloaded episode list to file. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("deletePodCastsBelongingToChannel : " + ex.ToString)
        End Try

        ' Removed Episodes from the list which belongs to a channel.
        Try
            'To contain the dataRows to be deleted
            Dim deletedItems As New ArrayList

            If channelDataSet.Tables.Contains("downloadedEpisodes") Then
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")

                ' Finding the dataRows with a matching channelURL
                For Each dr As DataRow In channelDataTable.Rows
                    ' Rows are collected first and removed in a second loop, because removing rows
                    ' while iterating the Rows collection is not allowed.
                    If dr.Item("ChannelURL") = ChannelURL Then
                        deletedItems.Add(dr)
                    End If
                Next
            End If

            'Deleting the Cached files and the DataRows 
            For i As Integer = 0 To deletedItems.Count - 1
                ' Recomputes each cache name from the row's Link with the same MD5Encrypt rule
                ' used when downloading.
                Dim deleteDataRow As DataRow = CType(deletedItems(i), DataRow)
                Dim fileName As String = Encryption.MD5Encrypt(CType(deleteDataRow.Item("Link"), String)) & ".mp3"
                ' File.Delete does not throw for a file that is already missing, so rows whose
                ' file vanished are still removed.
                File.Delete(cacheDirectory & "\" & fileName)
                ' Removing the row from the table lets the rest of the loop work without
                ' re-reading the file.
                channelDataTable.Rows.Remove(deleteDataRow)
            Next

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("deletePodCastsBelongingToChannel : " + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Interrupts the episode refresh thread and waits for it to end; Join blocks the calling
    ''' thread until then.
    ''' </summary>
    Private Sub timeOutTimerFired(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            If refreshEpisodeThread IsNot Nothing Then
                refreshEpisodeThread.Interrupt()
                ' Waiting here means the thread has ended before this handler returns.
                refreshEpisodeThread.Join()
            End If
        Catch ex As Exception
            Log.al("timeOutTimerFired : " + ex.ToString)
        End Try
    End Sub

#End Region

#Region " Episode View "


    'A delegate implementing the marshall used to call
    'RefreshEpisodeView when the user selects a channel
    Private Delegate Sub refreshEpisodeMarshall()

    'Marshals the refresh of the episode view onto the UI thread.
    Private Sub refreshEpisodeView()
        ' Runs refreshEpisodeView2 on the UI thread. From the refresh thread Invoke waits for it
        ' to finish; from the UI thread it runs directly. Every exception, including one raised
        ' inside refreshEpisodeView2 or after the form is disposed, is swallowed.
        Try
            ' Because the refresh thread's body is only this Invoke, the feed request and parsing
            ' themselves run on the UI thread.
            Me.Invoke(New MethodInvoker(AddressOf refreshEpisodeView2))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Loads the episodes of the selected channel into the episode view.
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub refreshEpisodeView2()
        ' Stores the selected episode/channel item.
        Dim channelListViewItem As ListViewItem = Nothing

        ' Stores the channel.xml document.
        Dim podCastXMLDocument As XmlDocument = New XmlDocument

        ' Holds the address of the url which gets parsed.
        Dim retrievedPodcastLink As String = Nothing
        ' Loads the selected channel's feed and lists its items. A placeholder is shown first, the
        ' feed URL comes from the selected channel item, and each channel/item is kept only when
        ' its first enclosure link ends in "mp3" after any query string. Statuses are then merged
        ' from Downloadedepisodes.xml and the download queue. Any failure replaces the list with
        ' one message item.
        Dim successful As Boolean = True

        ' Tries to get the channel information.
        Try
            Dim podCastXMLNode As XmlNode

            Dim podCastXMLNodeList As XmlNodeList
            Dim downloadsection As Integer
            Dim Size As Integer
            Dim SizeInMB As Double
            Dim fileExtension As String
            Dim fileNameSplitted As String
            Dim fileNameSplittedLength As Integer
            Dim fileNameWithoutExtension As String
            Dim WebRequests As HttpWebRequest = Nothing

            Try
                'Delete everything 
                If MyClass.episodeView.Items.Count > 0 Then
                    MyClass.episodeView.Items.Clear()
                End If

                ' The placeholder has only one sub-item, so download_Click skips it if the user
                ' tries to queue it.
                Dim LVI As ListViewItem = New ListViewItem("Downloading episode info.......")

                MyClass.episodeView.Items.Add(LVI)

                ' DoEvents lets the list repaint with the placeholder before the blocking request.
                Application.DoEvents()
            Catch ex As Exception
                Log.al("RefreshEpisodeView : " + ex.ToString)
            End Try

            Try
                ' With no channel selected, SelectedItems(0) throws ArgumentOutOfRangeException,
                ' which the matching Catch ends quietly. The refresh then leaves only the
                ' placeholder.
                WebRequests = CType(System.Net.WebRequest.Create(MyClass.channelView.SelectedItems(0).SubItems(1).Text), HttpWebRequest)
                WebRequests.Timeout = 10000
                WebRequests.AllowAutoRedirect = True
                WebRequests.UserAgent = CvPodcastInfo.HttpUserAgentString

                'If ElvaRia has proxy enabled then use it
                Try
                    WebRequests.Proxy = GetCurrentProxy()
                Catch ex As Exception
                    Log.al("addFeed_click : " & ex.ToString)
                    MsgBox("Podcast Manager could not create a web proxy. Error : -5760 " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                    Exit Sub
                End Try
                podCastXMLDocument.XmlResolver = Nothing
                Using feedResponse As WebResponse = WebRequests.GetResponse()
                    podCastXMLDocument.Load(feedResponse.GetResponseStream)
                End Using


            Catch ex As System.Threading.ThreadInterruptedException
                ' A ThreadInterruptedException during the request replaces the list with a
                ' timed-out message and aborts the request.
                MyClass.episodeView.Items.Clear()
                WebRequests.Abort()
                WebRequests = Nothing
                podCastXMLDocument = Nothing

                Dim timeoutItem As New ListViewItem("The Channel timed out while retrieving available episodes")

                MyClass.episodeView.Items.Add(timeoutItem)
                Log.al("refreshEpisodeView : " & MyClass.channelView.SelectedItems(0).SubItems(1).Text & " timed out")

                Exit Sub
            Catch ex As System.ArgumentOutOfRangeException
                'No channel selected
                Exit Sub
            Catch ex As Exception
                MyClass.episodeView.Items.Clear()
                podCastXMLDocument = Nothing

                Dim errorItem As New ListViewItem("Unable to download episode info : " & ex.Message)
                MyClass.episodeView.Items.Add(errorItem)
                Log.al("refreshEpisodeView" & ex.ToString)
                Exit Sub
            End Try

            ' Iterates through the response and finds all the items.
            Try
                ' Removes the placeholder before real items are added.
                If MyClass.episodeView.Items.Count > 0 Then
                    MyClass.episodeView.Items.Clear()
                End If

                ' Matches item elements under any channel element in the document.
                podCastXMLNodeList = podCastXMLDocument.SelectNodes("//channel/item")

                ' Finds the episode title and link within each item.
                For Each podCastXMLNode In podCastXMLNodeList
                    ' Creates the list item from the item's title child; with several titles the
                    ' last one wins.
                    For downloadsection = 0 To podCastXMLNode.ChildNodes.Count - 1
                        If podCastXMLNode.ChildNodes(downloadsection).Name = "title" Then
                            channelListViewItem = New ListViewItem(podCastXMLNode.ChildNodes.Item(downloadsection).InnerText)
                        End If
                    Next
                    ' The result depends on the first enclosure child. Reaching it sets successful
                    ' from its file extension and stops the scan; children before it set
                    ' successful to False. An item with no enclosure is therefore not listed.
                    For downloadsection = 0 To podCastXMLNode.ChildNodes.Count - 1
                        ' DO NOT REMOVE
                        If podCastXMLNode.ChildNodes(downloadsection).Name = "enclosure" Then
                            Try
                                ' The length attribute is in bytes and is parsed as an Integer. A
                                ' missing, non-numeric or over-2 GB value falls to "N/A" and
                                ' leaves Tag empty, so the download relies on the response header.
                                Size = CType(podCastXMLNode.ChildNodes.Item(downloadsection).Attributes.GetNamedItem("length").Value, Integer)
                                ' 1,048,576 bytes make one MB. A length of 5,242,880 shows "5.0
                                ' MB", and 524,288 is 0.5 MB, so the KB branch shows "512.0 KB".
                                SizeInMB = (CType(Size, Double) / CType(1048576, Double))
                                If SizeInMB > 1 Then
                                    channelListViewItem.SubItems.Add(Format(SizeInMB, "0.0") & " MB")
                                Else
                                    channelListViewItem.SubItems.Add(Format((CType(Size, Double) / 1024), "0.0") & " KB")
                                End If
                                ' Tag keeps the exact byte count, which downloadPodCast uses to
                                ' compute percentages.
                                channelListViewItem.Tag = Size
                            Catch ex As Exception
                                ' Adds the size column even on failure, so the link still lands in
                                ' sub-item 2.
                                channelListViewItem.SubItems.Add("N/A")
                            End Try
                            Try
                                ' The enclosure URL becomes sub-item 2, the key for queueing,
                                ' caching and the downloaded list.
                                channelListViewItem.SubItems.Add(podCastXMLNode.ChildNodes.Item(downloadsection).Attributes.GetNamedItem("url").Value)
                                retrievedPodcastLink = podCastXMLNode.ChildNodes.Item(downloadsection).Attributes.GetNamedItem("url").Value
                            Catch ex As Exception
                                Log.al("refreshEpisodeView : " & ex.ToString())
                            End Try
                            successful = True
                            ' Takes the last "/" segment, cuts it at the first "?", and keeps the
                            ' text after the last "."; for example the segment "ep12.MP3?src=rss"
                            ' yields "MP3", which the case-insensitive test accepts.
                            fileNameSplittedLength = Split(retrievedPodcastLink, "/").Length
                            fileNameWithoutExtension = Split(retrievedPodcastLink, "/").GetValue(fileNameSplittedLength - 1)
                            fileNameSplitted = Split(fileNameWithoutExtension, "?").GetValue(0)
                            Dim fileExtensionSplittedLength As Integer = Split(fileNameSplitted, ".").Length
                            fileExtension = Split(fileNameSplitted, ".").GetValue(fileExtensionSplittedLength - 1)
                            ' Either branch ends the scan at this first enclosure; only an "mp3"
                            ' extension keeps the item.
                            If fileExtension.ToLower.Equals("mp3") Then
                                Exit For
                            Else
                                successful = False
                                Exit For
                            End If
                        Else
                            successful = False
                        End If

                    Next
                    ' Kept items get the channel URL as sub-item 3 and the status "Stopped" as
                    ' sub-item 4, completing the five columns. The background starts red-tinted
                    ' until a status match below changes it.
                    If successful Then
                        channelListViewItem.SubItems.Add(channelView.SelectedItems(0).SubItems(1).Text)
                        channelListViewItem.SubItems.Add("Stopped")
                        ' FromArgb with three arguments takes red, green and blue, so this is a
                        ' red-tinted background.
                        channelListViewItem.BackColor = Color.FromArgb(255, 220, 220)
                        ' Retrieving the Downloaded Episode List
                        Dim channelDataTable As New DataTable
                        Dim channelDataSet As New DataSet("downloadedEpisodesList")
                        ' downloadedEpisodeView is cleared for each kept item and refilled once
                        ' after the loop by refreshDownloadedEpisodeList.
                        downloadedEpisodeView.Items.Clear()

                        ' Tries to open the podcast list xml.
                        Try
                            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
                        Catch ex As Exception
                            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
                        End Try

                        'Cache default channels in a channels cache
                        Try
                            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                                'Create new channels datatable
                                channelDataSet.Tables.Add("downloadedEpisodes")
                                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                                channelDataTable.Columns.Add("Title")
                                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                                channelDataTable.Columns.Add("Link")
                                channelDataTable.Columns.Add("ChannelURL")
                                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
                            End If
                        Catch ex As Exception
                            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
                            Log.al("refreshEpisodeView : " + ex.ToString)
                        End Try
                        If channelDataSet.Tables.Contains("downloadedEpisodes") Then
                            channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                            For Each dr As DataRow In channelDataTable.Rows
                                ' An episode whose link is already recorded as downloaded gets the
                                ' status "Downloaded" and a green-tinted background.
                                If dr.Item("Link") = retrievedPodcastLink Then
                                    channelListViewItem.SubItems(4).Text = "Downloaded"
                                    channelListViewItem.BackColor = Color.FromArgb(219, 255, 224)

                                End If
                            Next
                        End If
                        ' The status of a matching queued episode overrides the others.
                        ' episodeQueue holds the earlier item objects, which the download code
                        ' keeps updating, so the rebuilt list shows "Queued" or the current
                        ' download state.
                        For q As Integer = 0 To episodeQueue.Count - 1
                            Dim existitem As ListViewItem = CType(episodeQueue(q), ListViewItem)
                            If existitem.SubItems(2).Text = retrievedPodcastLink Then
                                'Change the podcast status
                                channelListViewItem.SubItems(4).Text = existitem.SubItems(4).Text
                            End If
                        Next
                        MyClass.episodeView.Items.Add(channelListViewItem)
                        MyClass.episodeView.Invalidate(channelListViewItem.Bounds)
                    End If
                Next
                ' Refills the downloaded-episode view cleared in the loop and drops rows whose
                ' cached file has disappeared.
                refreshDownloadedEpisodeList()

                ' Shown when the feed had no items with an MP3 enclosure, including a feed with no
                ' items at all.
                If MyClass.episodeView.Items.Count = 0 Then
                    Dim notFoundItem As New ListViewItem("No episodes found")
                    MyClass.episodeView.Items.Add(notFoundItem)
                End If
            Catch ex As Exception
                MyClass.episodeView.Items.Clear()
                podCastXMLDocument = Nothing

                Dim failedItem As New ListViewItem("Unable to download episode info")
                MyClass.episodeView.Items.Add(failedItem)
                Log.al(ex.ToString)
                Exit Sub

            End Try

        Catch ex As Exception
            Log.al("refreshEpiodeView : " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Marks an episode as being downloaded.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Queues every selected episode that is not already queued. Each is marked "Queued", any
        ' old cached file for its link is deleted, a white clone goes to queueView and the
        ' original to episodeQueue. The download thread picks the new entry up on its next
        ' one-second poll.
        Try
            For Each episodeItem As ListViewItem In MyClass.episodeView.Items
                ' Message and placeholder items have a single sub-item and are skipped by the
                ' count test.
                If episodeItem.Selected AndAlso episodeItem.SubItems.Count() >= 4 Then

                    ' Duplicates are found by exact link text among the queued items.
                    If existsInQueue(episodeItem.SubItems(2).Text) Then
                        MsgBox("Podcast already downloading/queued", MsgBoxStyle.Information, Me.Text)
                    Else
                        episodeItem.SubItems(4).Text = "Queued"
                        ' queueView shows a clone while episodeQueue keeps the original, so
                        ' download status written to the original also reaches the rebuilt episode
                        ' list.
                        Dim episodeClone As ListViewItem = CType(episodeItem.Clone, ListViewItem)
                        episodeClone.BackColor = Color.White
                        Dim retrieveLink As String = episodeClone.SubItems(2).Text
                        Dim audioFileName As String = Encryption.MD5Encrypt(retrieveLink) & ".mp3"
                        ' Deleting the earlier copy makes refreshDownloadedEpisodeList drop its
                        ' row, so a re-download is recorded afresh when it finishes. Windows
                        ' accepts "/" as a path separator, so this is the same cache path used
                        ' elsewhere.
                        File.Delete(cacheDirectory + "/" + audioFileName)
                        refreshDownloadedEpisodeList()

                        ' Both lists grow in the same call, which keeps position i in queueView
                        ' paired with episodeQueue(i).
                        queueView.Items.Add(episodeClone)
                        episodeQueue.Add(episodeItem)
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("download_Click : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Does a simple search to find if the entered 
    ''' URL exists already in the podcast queue.
    ''' </summary>
    ''' <param name="URL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function existsInQueue(ByVal URL As String) As Boolean
        ' Linear search over the queued items by exact link text. An error shows a message and
        ' returns the default False.
        Try
            For i As Integer = 0 To episodeQueue.Count - 1
                Dim episodeItem As ListViewItem = CType(episodeQueue(i), ListViewItem)
                If episodeItem.SubItems(2).Text = URL Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("existsInQueue : " + ex.ToString)
        End Try
    End Function

#End Region

#Region "Functions for adding and removing channels"

    ''' <summary>
    ''' Checks if the channel with the passed URL
    ''' already exists in the channel listview.
    ''' </summary>
    ''' <param name="channelURL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkIfChannelExists(ByVal channelURL As String) As Boolean
        ' Reports whether Channels.xml has a row whose Link equals channelURL exactly. An
        ' unreadable or missing file, or one with no Channels table, reaches the notFound label
        ' and returns the default False.
        Dim channelDataSet As DataSet = New DataSet("Channels")
        Dim channelDataTable As DataTable = New DataTable

        Try
            Log.al("Reading from Channels.xml")
            channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")
        Catch ex As Exception
            Log.al("channels xml empty" + ex.ToString)
            ' The label at the end leaves the return value at its default, False.
            GoTo notFound
        End Try

        Try
            If channelDataSet.Tables.Contains("Channels") Then
                channelDataTable = channelDataSet.Tables("Channels")
                For Each dr As DataRow In channelDataTable.Rows
                    ' The comparison is case-sensitive text equality, so the same feed typed with
                    ' different letter case counts as a new channel.
                    If dr.Item("Link") = channelURL Then
                        Return True
                    End If
                Next
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("checkIfChannelExists : " + ex.ToString)
        End Try

notFound:
    End Function

    ''' <summary>
    ''' Checks whether a category with the passed ID exists in the library database.
    ''' </summary>
    ''' <param name="CategoryID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ifCategoryExists(ByVal CategoryID As Integer) As Boolean
        ' Reports whether CV_Categories holds the given ID, on a connection of its own. A failed
        ' open shows -5703; the query on the unopened connection then throws, shows -5712 and
        ' returns False.
        Dim Connections As OleDbConnection = Nothing
        Dim Command As OleDbCommand = Nothing
        Dim reader As OleDbDataReader = Nothing

        Try
            Connections = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databaseFilePath & ";Persist Security Info=False")
            Connections.Open()
        Catch ex As Exception
            Log.al("ifCategoryExists : " + ex.ToString)
            ' Execution continues after this message; the failure resurfaces in the query below.
            MsgBox("Podcast Manager could not connect to the ElvaRia Library Server database. Please restart the Podcast Manager and try again. Error: -5703" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

        Try
            Command = New OleDbCommand("SELECT * FROM CV_Categories WHERE ID = @ID", Connections)
            Command.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
            Command.Parameters("@ID").Value = CategoryID
            reader = Command.ExecuteReader()
            ' The first row read proves the category exists, so the reader and connection are
            ' closed and True returned at once.
            If reader.HasRows Then
                While reader.Read()
                    reader.Close()
                    Connections.Close()
                    Return True
                End While
            End If
            reader.Close()
            Connections.Close()
            Return False
        Catch ex As Exception
            Log.al("ifCategoryExists: " + ex.ToString)
            MsgBox("Podcast Download encountered an error while reading from the database. Error Code : -5712" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a context menu to download the selected episodes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub episodeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles episodeView.MouseDown
        ' On every right press a new context menu with one "Download Podcast" item is built and
        ' set on the list, so the handler is attached only to the menu currently shown.
        Try
            If e.Button = MouseButtons.Right Then
                Dim episodeMenu As ContextMenu = New ContextMenu
                Dim downloadMenuItem As MenuItem = New MenuItem
                downloadMenuItem.Text = "Download Podcast"
                episodeMenu.MenuItems.Add(downloadMenuItem)
                AddHandler downloadMenuItem.Click, AddressOf download_Click
                episodeView.ContextMenu = episodeMenu
            End If
        Catch ex As Exception
            Log.al("episodeView_MouseDown : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Activating an item runs the same queueing as the menu; with Standard activation that is a
    ''' double-click or Enter.
    ''' </summary>
    Private Sub episodeView_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles episodeView.ItemActivate
        download_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Removes a channel from the channel list. When triggered from a right-click.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub removeChannelMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Removes every selected channel. For each, if downloaded episodes exist the user must
        ' confirm, and then their cached files are deleted and queued episodes marked for
        ' cancellation. Matching Channels.xml rows are collected, removed after the loop and
        ' written back, and every view is refreshed.
        Application.DoEvents()
        Dim channelDataSet As DataSet = New DataSet("Channels")
        Dim channelDataTable As DataTable = New DataTable

        ' Temp list to store rows to be deleted
        Dim deleteList As New ArrayList

        Log.al("Removing channel from Channels.xml")
        For Each channelItem As ListViewItem In channelView.Items
            If channelItem.Selected Then
                ' Asks only when the channel has downloaded episodes; a channel without any is
                ' removed without a prompt.
                If ifPodCastsBelongToChannel(channelItem.SubItems(1).Text) Then

                    ' Cancel ends the whole removal before Channels.xml is written, so no channel
                    ' selected so far is removed from the file.
                    If (MsgBox("Warning: Podcast episodes belonging to this channel will be deleted. Continue?", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Cancel) Then
                        Exit Sub
                    End If
                    ' Deletes the cached files and rows in memory; the file itself is updated by
                    ' refreshDownloadedEpisodeList below.
                    deletePodCastsBelongingToChannel(channelItem.SubItems(1).Text)
                End If

                'Remove the podcasts from the queue 
                removequeuedPodcasts(channelItem.SubItems(1).Text)

                Try
                    Log.al("Reading from Channels.xml")
                    ' The same dataset and table are used for the final write, so the rows
                    ' collected here are removed from what gets saved.
                    channelDataSet.ReadXml(cacheDirectory & "\Channels.xml")
                Catch ex As Exception
                    MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, Me.Text)
                    Log.al("removeChannelMenu_click : " + ex.ToString)
                End Try


                Try
                    If channelDataSet.Tables.Contains("Channels") Then
                        channelDataTable = channelDataSet.Tables("Channels")
                        For Each dr As DataRow In channelDataTable.Rows
                            If dr.Item("Link") = channelItem.SubItems(1).Text Then
                                deleteList.Add(dr)

                            End If
                        Next
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                    Log.al("removeChannelMenu : " + ex.ToString)
                End Try

            End If
        Next

        ' Rows are removed only after the loop, because removing during the For Each over Rows is
        ' not allowed. The remaining rows then replace the file.
        Try
            For i As Integer = 0 To deleteList.Count - 1
                channelDataTable.Rows.Remove(CType(deleteList(i), DataRow))
            Next
            channelDataSet.WriteXml(cacheDirectory & "\Channels.xml")
        Catch ex As Exception
            Log.al("episodeView_MouseDown : " + ex.ToString)
            MsgBox("Podcast Manager could not write channel list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
        Try
            Log.al("Refreshing ChannelList")
            refreshChannelList()
            Log.al("Refreshing ChannelTree")
            refreshChannelTree()
            Log.al("Refreshing DownloadQueue")
            Log.al("Refreshing DownloadedEpisodeList")
            refreshDownloadedEpisodeList()
            Log.al("Refreshing EpisodeView")
            refreshEpisodeView()
            ' The episode list is left empty, since the channel it showed may be gone.
            episodeView.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("removeChannelMenu_Click : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the queued podcasts of the channel for removal
    ''' and signals the download to stop.
    ''' </summary>
    ''' <param name="ChannelURL"></param>
    ''' <remarks></remarks>
    Private Sub removequeuedPodcasts(ByVal ChannelURL As String)
        ' Selects every queue item whose channel URL (sub-item 3) matches, then clears the cancel
        ' flag. The running download's read loop then removes all selected queue items, stopping
        ' the current one if it is among them.
        Try
            For i As Integer = 0 To queueView.Items.Count - 1
                Dim podcastListViewItem As ListViewItem = queueView.Items.Item(i)
                If podcastListViewItem.SubItems(3).Text = ChannelURL Then
                    podcastListViewItem.Selected = True
                End If
            Next
            ' The flag is cleared even when no item matched. With no download running it stays
            ' cleared until the next download reaches its first cancel check.
            continueDownload = False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("removedqueuedPodcasts : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initialises a Context on a channel's listview item.
    ''' The form allows the user to remove the channel from the list from this feature.
    ''' A left click refreshes the episode listing of the selected channel.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles channelView.MouseDown
        ' A right press installs a new "Remove Channel" menu and stops. Any other press first
        ' selects the item under the pointer, and a left press then starts a fresh episode refresh
        ' for the selected channel.
        Try
            ' Stores the channel.xml document.
            Dim podCastXML As XmlDocument

            ' Stores the context.
            Dim channelMenu As ContextMenu

            ' Stores the context menu item.
            Dim removeMenuItem As MenuItem

            ' The menu is replaced on every right press, so its handler is wired once per menu.
            If e.Button = MouseButtons.Right Then
                channelMenu = New ContextMenu
                removeMenuItem = New MenuItem
                removeMenuItem.Text = "Remove Channel"
                channelMenu.MenuItems.Add(removeMenuItem)
                AddHandler removeMenuItem.Click, AddressOf removeChannelMenu_Click
                Me.channelView.ContextMenu = channelMenu
                Exit Sub
            End If

            'makes sure channel item is selected
            If Not channelView.GetItemAt(e.X, e.Y) Is Nothing Then
                ' GetItemAt returns Nothing over empty space, hence the test before selecting.
                channelView.GetItemAt(e.X, e.Y).Selected = True
            End If

            ' Tries to refresh the episode list view.
            If e.Button = MouseButtons.Left Then
                podCastXML = New XmlDocument
                For Each channelItem As ListViewItem In channelView.Items
                    If channelItem.Selected Then
                        Try
                            ' The earlier refresh thread is interrupted and joined before a new
                            ' one is created, so these handlers never leave two refresh threads
                            ' running.
                            If refreshEpisodeThread IsNot Nothing Then
                                refreshEpisodeThread.Interrupt()
                                refreshEpisodeThread.Join()
                            End If

                            selectedChannelURL = channelItem.SubItems(1).Text
                            ' The thread body is refreshEpisodeView, which only invokes
                            ' refreshEpisodeView2 on the UI thread.
                            refreshEpisodeThread = New Thread(AddressOf Me.refreshEpisodeView)
                            refreshEpisodeThread.Priority = Threading.ThreadPriority.Lowest
                            refreshEpisodeThread.Start()
                            Dim refreshMarshall As refreshEpisodeMarshall = New refreshEpisodeMarshall(AddressOf Me.refreshEpisodeView)
                            ' Runs refreshEpisodeView on the UI thread as well, where Invoke
                            ' executes refreshEpisodeView2 directly.
                            Me.Invoke(refreshMarshall)

                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            Log.al("channelView_MouseDown :" + ex.ToString)
        End Try
    End Sub

#End Region

#Region "Functions for downloaded episodes"

#Region "Functions for displaying downloaded episodes"

    ''' <summary>
    ''' Parses the DownloadedEpisodeList.xml and refreshes the
    ''' Download episode listview.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshDownloadedEpisodeList()
        ' Retrieving the Downloaded Episode List
        Dim channelDataTable As New DataTable
        ' Rebuilds downloadedEpisodeView from Downloadedepisodes.xml, listing only rows whose
        ' cached file still exists. Rows whose file is missing are removed and the file rewritten.
        ' Other code deletes a cached file and relies on this method to drop the record.
        Dim channelDataSet As New DataSet("downloadedEpisodesList")
        Dim deleteList As New ArrayList
        'Setting the DataSet/DataTable/Listview
        downloadedEpisodeView.Items.Clear()

        ' Tries to open the podcast list xml.
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        'Cache default channels in a channels cache
        Try
            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                'Create new channels datatable
                channelDataSet.Tables.Add("downloadedEpisodes")
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                channelDataTable.Columns.Add("Link")
                channelDataTable.Columns.Add("ChannelURL")
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("refreshDownloadedEpisodeList : " + ex.ToString)
        End Try

        Try
            If channelDataSet.Tables.Contains("downloadedEpisodes") Then
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                For Each dr As DataRow In channelDataTable.Rows
                    ' Despite its name, this holds the cache file name derived from the row's
                    ' Link.
                    Dim retrieveLink As String = Encryption.MD5Encrypt(CType(dr.Item("Link"), String)) & ".mp3"
                    If File.Exists(cacheDirectory & "\" & retrieveLink) Then
                        Dim retrieveTitle As String = CType(dr.Item("Title"), String)
                        Dim episodeItem As New ListViewItem(retrieveTitle)
                        episodeItem.SubItems.Add(dr.Item("FileSize"))

                        episodeItem.SubItems.Add(dr.Item("Link"))

                        episodeItem.SubItems.Add(dr.Item("ChannelURL"))
                        episodeItem.SubItems.Add("Downloaded")
                        downloadedEpisodeView.Items.Add(episodeItem)
                    Else
                        deleteList.Add(dr)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("refreshDownloadedEpisodeList : " + ex.ToString)
        End Try

        ' Removal happens after the scan, and the file is written after each removal; no missing
        ' files means no write.
        For i As Integer = 0 To deleteList.Count - 1
            Try
                channelDataTable.Rows.Remove(CType(deleteList(i), DataRow))
            Catch ex As Exception
                MsgBox("Podcast Manager encountered an error while removing podcasts from Downloadedepisodes.xml", MsgBoxStyle.Critical, Me.Text)
            End Try
            Try
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            Catch ez As Exception
                MsgBox("Podcast Manager encountered an error while writing to Downloadedepisodes.xml", MsgBoxStyle.Critical, Me.Text)
            End Try
        Next
    End Sub

#End Region

#End Region

#Region "Functions for handling the Download Queue"

#Region "Function to control the thread which handles the downloading of podcasts"

    ''' <summary>
    ''' Background loop which downloads the queued episodes one at a time.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub downloadQueue()
        ' Endless polling loop on the background thread. Every second it looks at the head of
        ' episodeQueue, downloads it, removes it from both lists and records it in
        ' Downloadedepisodes.xml. A failure leaves the head in place and increases retryCount, and
        ' after three failures a message replaces the attempt and the head is dropped. It ends
        ' only when an exception reaches the outer Catch, such as the interrupt from FormClose.
        Try
            While True
                ' The queue is read without a lock, while the UI thread adds to it in
                ' download_Click.
                If episodeQueue.Count > 0 Then

                    Dim retrieveEpisodeItem As ListViewItem = CType(episodeQueue(0), ListViewItem)
                    retrieveEpisodeItem.SubItems(4).Text = "Downloading...."
                    Try
                        ' With retryCount at 3, the head is not tried again. The message is shown,
                        ' the head is removed below, and retryCount is reset, so each episode gets
                        ' at most three failed attempts.
                        If retryCount < 3 Then
                            downloadPodCast(retrieveEpisodeItem)
                        Else
                            ' After this message the episode is removed without being recorded as
                            ' downloaded.
                            MsgBox("Podcast Manager was unable to download the selected podcast after three attempts. The requested podcast may be invalid or the site may be down", MsgBoxStyle.Critical, Me.Text)
                        End If
                        ' Both lists lose their first element together, keeping them paired.
                        queueView.Items.Item(0).Remove()
                        episodeQueue.RemoveAt(0)
                        ' Record the episode as downloaded
                        If (retryCount < 3) Then
                            Dim audioFileName As String = Encryption.MD5Encrypt(retrieveEpisodeItem.SubItems(2).Text) & ".mp3"
                            ' Adds the record only once per link, so re-downloading an episode
                            ' does not create a second row.
                            If Not hasBeenDownloaded(retrieveEpisodeItem.SubItems(2).Text) Then
                                ' Add the downloaded episode to Downloadedepisodes.xml
                                addtoDownloadedXMLList(retrieveEpisodeItem)
                            End If
                        End If

                        ' Reset after every pass that did not throw, including the three-failures
                        ' pass.
                        retryCount = 0 'reset retry count
                    Catch ex As Exception 'thrown when download podcast fails
                        ' The head stays queued and is tried again on the next poll, unless
                        ' downloadPodCast already removed it.
                        retryCount += 1
                        Log.al("Download Queue : " + ex.ToString)
                    End Try
                    ' Invoke runs the three refreshes on the UI thread and waits for each, so the
                    ' views reflect this attempt before the next poll.
                    Me.Invoke(New MethodInvoker(AddressOf Me.refreshDownloadedEpisodeList))

                    Me.Invoke(New MethodInvoker(AddressOf Me.refreshEpisodeView))

                    Dim refreshCD As New refreshChannelTreeMarshall(AddressOf refreshChannelTree)
                    Me.Invoke(refreshCD)
                End If
                ' Sleep is where FormClose's Interrupt lands, raising the exception that ends the
                ' loop.
                System.Threading.Thread.Sleep(1000)
            End While
        Catch ex As Exception
            Log.al("Download Queue : " + ex.ToString)
        End Try


    End Sub

#End Region

#Region "Functions to add to the download episode list"

    ''' <summary>
    ''' Check whether the episode has been already downloaded 
    ''' </summary>
    ''' <param name="link"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function hasBeenDownloaded(ByVal link As String) As Boolean
        ' Tries to refresh the downloaded episode list view.
        Dim channelDataTable As DataTable = New DataTable
        ' Reports whether Downloadedepisodes.xml already has a row with this exact link. A missing
        ' table is recreated and written, and any error falls through to the default False.
        Dim channelDataSet As DataSet = New DataSet("downloadedEpisodesList")

        ' Tries to open the podcast list xml.
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
        End Try


        'Cache default channels in a channels cache
        Try
            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                'Create new channels datatable
                channelDataSet.Tables.Add("downloadedEpisodes")
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                channelDataTable.Columns.Add("Link")
                channelDataTable.Columns.Add("ChannelURL")
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("hasBeenDownloaded : " + ex.ToString)
        End Try

        Try
            If channelDataSet.Tables.Contains("downloadedEpisodes") Then
                ' Returns on the first row whose Link matches.
                For Each dr As DataRow In channelDataSet.Tables("downloadedEpisodes").Rows
                    If dr.Item("Link") = link Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("hasBeenDownloaded : " + ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Adds an episode to the saved list of downloaded episodes.
    ''' </summary>
    ''' <param name="downloadedEpisodeItem">The episode to be saved as 'downloaded'.</param>
    ''' <remarks></remarks>
    Private Sub addtoDownloadedXMLList(ByVal downloadedEpisodeItem As ListViewItem)
        ' Tries to refresh the downloaded episode list view.
        Dim channelDataTable As DataTable = New DataTable
        ' Appends one row for a finished episode to Downloadedepisodes.xml. It takes the title
        ' from sub-item 0, the link from sub-item 2 and the channel URL from sub-item 3, with a
        ' size text computed from the cached file. The whole list is then rewritten.
        Dim channelDataSet As DataSet = New DataSet("downloadedEpisodesList")

        ' Tries to open the podcast list xml.
        Try
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        'Cache default channels in a channels cache
        Try
            If Not channelDataSet.Tables.Contains("downloadedEpisodes") Then
                'Create new channels datatable
                channelDataSet.Tables.Add("downloadedEpisodes")
                channelDataTable = channelDataSet.Tables("downloadedEpisodes")
                channelDataTable.Columns.Add("Title")
                channelDataTable.Columns.Add("FileSize")  ' Size of the item 
                channelDataTable.Columns.Add("Link")
                channelDataTable.Columns.Add("ChannelURL")
                channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("addToDownloadedXMLList : " + ex.ToString)
        End Try

        Try
            ' Clearing before re-reading loads the saved rows once. A table created above with its
            ' columns survives the Clear, so the new row has all four fields even when the file
            ' held no rows.
            channelDataSet.Clear()
            channelDataSet.ReadXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the downloaded episodes list, it may have been corrupted or missing. Creating new downloaded episode list", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        Dim newRow As DataRow = Nothing
        Dim fileName As String = Nothing
        ' Nothing gives 0.0 for a Double, so a failed size read takes the KB branch below, which
        ' tries the file length again.
        Dim fileSize As Double = Nothing

        Try
            channelDataTable = channelDataSet.Tables("downloadedEpisodes")
            newRow = channelDataTable.NewRow
            newRow.Item("Title") = downloadedEpisodeItem.SubItems(0).Text
            fileName = Encryption.MD5Encrypt(downloadedEpisodeItem.SubItems(2).Text) & ".mp3"
            Log.al("Adding episode " & downloadedEpisodeItem.SubItems(2).Text & ":" & downloadedEpisodeItem.SubItems(2).Text & " to downloaded episode list")
            ' Bytes over 1,048,576 per MB; a 3,670,016-byte file gives 3.5 and is stored as "3.5
            ' MB".
            fileSize = (CType(FileLen(cacheDirectory & "\" & fileName), Double) / CType(1048576, Double))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("addtoDownloadedXMLList : " + ex.ToString)
        End Try
        ' Files of 1 MB or less are stored in KB; 819,200 bytes is 0.78 MB and is stored as "800.0
        ' KB".
        If fileSize > 1 Then
            newRow("FileSize") = Format(fileSize, "0.0") & " MB"
        Else
            Try
                newRow("FileSize") = Format((CType(FileLen(cacheDirectory & "\" & fileName), Double) / 1024), "0.0") & " KB"
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                Log.al("addtoDownloadedXMLList : " + ex.ToString)
            End Try
        End If

        Try
            ' The link keys later lookups (hasBeenDownloaded, the cache name, status matching),
            ' and the channel URL places the episode in the channel tree.
            newRow.Item("Link") = downloadedEpisodeItem.SubItems(2).Text
            newRow.Item("ChannelURL") = downloadedEpisodeItem.SubItems(3).Text
            channelDataTable.Rows.Add(newRow)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("addtoDownloadedXMLList : " + ex.ToString)
        End Try

        Try
            channelDataSet.WriteXml(cacheDirectory & "\Downloadedepisodes.xml")
        Catch ex As Exception
            MsgBox("Podcast Manager could not write downloaded episode list to file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("addToDownloadedXMLList : " + ex.ToString)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the queue listview from the episode queue.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshDownloadQueue()
        ' Rebuilds queueView from episodeQueue with a clone of each item, so the two lists end up
        ' in the same order.
        Try
            queueView.Clear()
            For i As Integer = 0 To episodeQueue.Count - 1
                Dim episodeItem As ListViewItem = CType(episodeQueue(i), ListViewItem)
                ' Clones are added, so later status changes on the queued originals do not show
                ' here until the next rebuild.
                queueView.Items.Add(episodeItem.Clone())
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("refreshDownloadQueue " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a context menu on the download queue listview items.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub queueView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles queueView.MouseDown
        ' On every right press a new "Cancel download" menu is installed on the queue list.
        Try
            If e.Button = MouseButtons.Right Then
                Dim queueMenu As ContextMenu = New ContextMenu
                Dim cancelMenuItem As MenuItem

                cancelMenuItem = New MenuItem
                cancelMenuItem.Text = "Cancel download"
                queueMenu.MenuItems.Add(cancelMenuItem)
                AddHandler cancelMenuItem.Click, AddressOf cancelDownload_click
                queueView.ContextMenu = queueMenu
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("queueView_MouseDown " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only clears the flag. The running download's next cancel check removes whichever queue items
    ''' are selected, so the user's selection decides what is cancelled, and the current download
    ''' stops only if its item is among them.
    ''' </summary>
    Private Sub cancelDownload_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.continueDownload = False
    End Sub

#End Region

#Region "Handling Feed URL text. Pressing Enter adds the feed."
    ''' <summary>
    ''' Despite the name, this handles KeyDown; Enter submits the feed URL exactly as the add button
    ''' does.
    ''' </summary>
    Private Sub feedURL_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFeedUrl.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                addFeed_Click(sender, e)
            End If
        Catch ex As Exception
            Log.al("FeedURL_TextChanged" & ex.ToString)
        End Try
    End Sub
#End Region

#Region "Functional form resize code block"

    ''' <summary>
    ''' Widens the four header labels to the active form's width; nothing happens while the
    ''' application has no active form.
    ''' </summary>
    Private Sub PodCastForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Try
            If lblChannelList Is Nothing Or Form.ActiveForm Is Nothing Then Exit Sub
            lblChannelList.Width = Form.ActiveForm.Width
            lblAvailableEpisodes.Width = Form.ActiveForm.Width
            lblTransferQueue.Width = Form.ActiveForm.Width
            lblDownloadedEpisodes.Width = Form.ActiveForm.Width
        Catch ex As Exception
            Log.al("PodCastForm_Resize " & ex.ToString)
        End Try
    End Sub
#End Region

#Region "Handles KeyPress events in the ChannelView"
    ''' <summary>
    ''' Occurs when recognised keys are pressed while the listview is in focus.
    ''' Acts similarly to a click event 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelView_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles channelView.KeyUp

        ' Up and Down move the selection before KeyUp fires, so the newly selected channel's
        ' episodes are refreshed the same way a click refreshes them.
        Try
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                ' Stores the channel.xml document.
                Dim podCastXML As XmlDocument = New XmlDocument
                For Each channelItem As ListViewItem In channelView.Items
                    If channelItem.Selected Then
                        ' As in the click handler, the previous refresh thread is stopped and
                        ' awaited before the next one starts.
                        If refreshEpisodeThread IsNot Nothing Then
                            refreshEpisodeThread.Interrupt()
                            refreshEpisodeThread.Join()
                        End If
                        refreshEpisodeThread = New Thread(AddressOf Me.refreshEpisodeView)
                        selectedChannelURL = channelItem.SubItems(1).Text
                        refreshEpisodeThread.Priority = Threading.ThreadPriority.Lowest
                        refreshEpisodeThread.Start()
                    End If
                Next
            End If
        Catch ex As Exception
            Log.al("KeyUP - refresh episode thread " + ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

    End Sub

#End Region

#Region "Handles a user-initiated option to delete an audio podcast from the downloaded episode list view"
    ''' <summary>
    ''' On every right press a new "Delete Podcast" menu is installed on the downloaded-episode
    ''' list.
    ''' </summary>
    Private Sub downloadedEpisodeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles downloadedEpisodeView.MouseDown

        Try
            If e.Button = MouseButtons.Right Then
                Dim downloadedMenu As ContextMenu = New ContextMenu
                Dim deleteMenuItem As MenuItem

                deleteMenuItem = New MenuItem
                deleteMenuItem.Text = "Delete Podcast"
                downloadedMenu.MenuItems.Add(deleteMenuItem)
                AddHandler deleteMenuItem.Click, AddressOf deletePodcast_Click
                downloadedEpisodeView.ContextMenu = downloadedMenu
            End If
        Catch ex As Exception
            Log.al("episodeView_MouseDown : " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes audio podcast from the downloaded episode list view.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub deletePodcast_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Asks once per selected episode and deletes its cached file on Yes. The downloaded list
        ' is not edited here; refreshDownloadedEpisodeList then drops rows whose file is gone, and
        ' the channel tree and episode list are refreshed to match.
        Try
            For Each episodeItem As ListViewItem In Me.downloadedEpisodeView.Items
                If episodeItem.Selected Then
                    Dim existitem As ListViewItem = CType(episodeItem.Clone, ListViewItem)
                    Dim convertURL As String = existitem.SubItems(2).Text
                    Dim fileName As String = Encryption.MD5Encrypt(convertURL) & ".mp3"

                    If MsgBox("Do you wish to delete the podcast: " & existitem.SubItems(0).Text & " - " & fileName, MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                        Try
                            ' The path is rebuilt from the link with the same MD5Encrypt rule,
                            ' matching the file written by downloadPodCast.
                            File.Delete(cacheDirectory + "/" + fileName)
                        Catch ex As Exception
                            MsgBox("Podcast Manager could not delete the podcast, Please try deleting the file: " & fileName & " manually", MsgBoxStyle.Critical, Me.Text)
                            Log.al("deletePodcast_click : " + ex.ToString)
                            refreshDownloadedEpisodeList()
                        End Try
                    End If
                End If
            Next
            ' Runs after all the deletions, so the list is rebuilt once from the files that
            ' remain.
            refreshDownloadedEpisodeList()
            refreshChannelTree()
            refreshEpisodeView()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.al("deletePodcast_Click : " + ex.ToString)
        End Try
    End Sub
#End Region

#Region "Encryption Functions"
    ''' <summary>
    ''' Converts the text to ASCII bytes, so any non-ASCII character becomes "?", and returns what
    ''' EncryptString produces for them.
    ''' </summary>
    Public Shared Function SimpleEncrypt(ByVal str As String) As Byte()
        Dim en As Encryption = New Encryption()
        ' A new Encryption instance is created for each call.
        Dim returnVal As Byte() = en.EncryptString(Encoding.ASCII.GetBytes(str))

        Return returnVal
    End Function

    ''' <summary>
    ''' Decrypts the bytes, writes the decoded text to the console, and returns it with every NUL
    ''' character removed.
    ''' </summary>
    Public Shared Function SimpleDecrypt(ByVal str As Byte()) As String
        Dim en As Encryption = New Encryption()
        Dim retval As Byte() = en.DecryptString(str)
        Console.WriteLine(Encoding.ASCII.GetString(retval))
        Dim i As Integer
        Dim vals As Char()
        Dim returnVal As String = ""

        vals = Encoding.ASCII.GetString(retval).ToCharArray()
        While (i < vals.Length())
            ' Every character other than NUL is kept; a decoded "ab" followed by two NULs gives
            ' "ab".
            If (vals(i) <> Convert.ToChar(0)) Then
                returnVal &= vals(i).ToString
            End If
            i = i + 1
        End While
        Return returnVal
    End Function
#End Region

    ''' <summary>
    ''' Gets audio file's duration.
    ''' </summary>
    ''' <param name="strAudioFilePath">Audio file path.</param>
    ''' <returns>Duration of audio file.</returns>
    ''' <remarks></remarks>
    Private Function GetAudioFileDuration(ByVal strAudioFilePath As String) As TimeSpan
        ' Asks DirectShowUtils for the file's duration, treats the value as 100-nanosecond units,
        ' and rounds it down to whole seconds. A raw 1,855,000,000 is 185.5 s, becomes 185 s and
        ' returns a TimeSpan of 3:05. Any exception gives TimeSpan.Zero.
        Dim duration As Double = Nothing
        Dim ts As TimeSpan = TimeSpan.Zero

        Try
            duration = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetAudioFileDuration(CaptureAndConvert.ApplicationSource.Unknown, strAudioFilePath)
            ' Zero or negative values become 0, and positive values below 1 become 1, which still
            ' rounds down to 0 seconds.
            If duration <= 0 Then
                duration = 0
            ElseIf duration < 1 Then
                duration = 1
            End If
            ' Dividing by 10,000,000 turns 100-nanosecond units into seconds, and the later
            ' multiplication turns whole seconds back into TimeSpan ticks, which use the same
            ' unit.
            duration = duration / 10000000 ' Convert to seconds

            ' Always round down
            duration = Math.Floor(duration)

            ' Convert to reference time (nanoseconds / 100; 1 reference time = 100 nanoseconds)
            duration = duration * 10000000

            ' Convert to Timespan
            ts = New TimeSpan(CLng(duration))

            Return ts
        Catch ex As Exception
            ' Any failure, such as a missing or unreadable file, yields zero, so
            ' InsertIntoDatabase stores a zero duration instead of stopping.
            Return TimeSpan.Zero
        End Try
    End Function
End Class
