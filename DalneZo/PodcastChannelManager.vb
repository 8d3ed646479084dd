Imports System
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.Xml
Imports Microsoft.Win32

Imports DalneZo.Log
Imports ZalroNex
Imports CaptureAndConvert

Imports System.IO.IsolatedStorage
Imports System.IO.Compression

Imports System.Xml.Serialization
Imports ElvaRia.CvControls
#Region "Namespaces"

#End Region

''' <summary>
''' PodcastChannelManager 
''' This class contains the components required to access the podcast information manager class.
''' This class provides methods for updating, creating, deleting podcast channel info, as well as podcast download statuses.
''' </summary>
Public Class PodcastChannelManager
    Inherits System.Windows.Forms.Form

    ' Assigned node context menu objects.
    Private addCategoryMenu As MenuItem
    ''' <summary>
    ''' Each context-menu field is replaced by a new MenuItem on every right-click in the two
    ''' MouseDown handlers. It stays Nothing until its kind of menu has been built at least once.
    ''' ElvariaCategoriesView_AfterLabelEdit reads these fields, so it wraps that access in its own
    ''' Try.
    ''' </summary>
    Private removeCategoryMenu As MenuItem
    Private removeEpisodeMenu As MenuItem
    Private removeChannelMenu As MenuItem
    Private refreshChannelMenu As MenuItem
    ''' <summary>
    ''' Stays True until the Load handler has queued the channel refresh and filled the category
    ''' tree. PodcastChannelManager_Resize skips all relayout while it is True, so the designer
    ''' sizes are kept during start-up.
    ''' </summary>
    Private loadingForm As Boolean = True
    ''' <summary>
    ''' A single tooltip and a single hovered-node field are shared by the MouseMove handlers of
    ''' both trees. The tooltip text is replaced only when the node under the pointer differs from
    ''' HoveredNode, so moving within one node does not reset the tooltip.
    ''' </summary>
    Private ToolTip1 As New System.Windows.Forms.ToolTip
    Private HoveredNode As TreeNode

    ''' <summary>
    ''' Store behind the category tree: categories, assigned channels and episodes are read and
    ''' changed only through this object. The channel list on the left is kept separately, in the
    ''' XML file at CvPodcastInfo.PcmFilePath.
    ''' </summary>
    Private podcastMgr As DalneZo.PodcastInfoManager

    ''' <summary>
    ''' Creates a new Podcast Channel Manager
    ''' 
    ''' This is the default constructor which uses the constants in the application
    ''' to determine the database file path, and the path of the PCM xml file.
    ''' </summary>
    Public Sub New()
        ' Required when using the forms designer
        InitializeComponent()

        ' The channel-list location is set through the type rather than an instance. It must be
        ' set before any handler touches CvPodcastInfo.PcmFilePath, and the last form constructed
        ' decides it for all of them.
        CvPodcastInfo.PcmDirPath = Environment.CurrentDirectory
        ' The parameterless manager is used here, so the database location comes from the
        ' manager's own defaults.
        podcastMgr = New DalneZo.PodcastInfoManager
    End Sub

    ''' <summary>
    ''' Creates a new Podcast Channel Manager
    ''' 
    ''' The databaseFilePath is the full path of the database file
    ''' The pcmXmlDirPath is the full path of the directory where PCM.xml is stored
    ''' </summary>
    Public Sub New(ByVal databaseFilePath As String, ByVal pcmXmlDirPath As String)
        ' Required when using the forms designer
        InitializeComponent()

        ' Same order as the default constructor: the channel-list directory is set first, then the
        ' manager is opened on the given database file.
        CvPodcastInfo.PcmDirPath = pcmXmlDirPath
        podcastMgr = New DalneZo.PodcastInfoManager(databaseFilePath)
    End Sub

    ''' <summary>
    ''' Handles the clicking of the Add Channels Event
    ''' This Add Feed Button Adds a channel to the channel list after validating the Channel's URL.
    ''' </summary>
    Private Sub AddFeedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addFeedButton.Click
        ' Validates the typed URL in three steps: empty, badly formed, already listed. Only then
        ' does AddChannelToXML download the feed and save it, and the left tree is rebuilt. Any
        ' unexpected exception is logged only, with no message to the user. This handler is also
        ' reached from txtFeedUrl_KeyDown when Enter is pressed.
        Try

            ' Trimming first means input made only of spaces is rejected by the empty check below.
            Dim strURL As String = txtFeedUrl.Text.Trim()

            'Added to invalidate empty channel addition URL
            If String.IsNullOrEmpty(strURL) Then
                MessageBox.Show(Me, "Cannot add podcast feed. The URL is empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            'Added to validate the new channel URL
            If Not Uri.IsWellFormedUriString(strURL, UriKind.RelativeOrAbsolute) Then
                ' RelativeOrAbsolute also accepts relative text such as "feeds/show.xml". Such a
                ' value fails when AddChannelToXML creates the web request; that method catches
                ' the failure, shows its cannot-connect message and saves nothing.
                MessageBox.Show(Me, "Cannot add podcast feed. The URL format is invalid.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            'Add the new channel and refresh the channel's episodes
            If Not DoesChannelExist(strURL) Then
                ' AddChannelToXML shows its own messages and returns without writing the file if
                ' the feed cannot be downloaded or parsed. The text box is still cleared and the
                ' tree still rebuilt afterwards.
                AddChannelToXML(strURL)


                txtFeedUrl.Text = String.Empty

                ' The first call rebuilds the tree synchronously, downloading every feed before
                ' the handler returns. The queued call then clears and rebuilds it again on a pool
                ' thread. VB relaxed delegate conversion lets the parameterless RefreshChannelTree
                ' serve as a WaitCallback, and the state argument is dropped.
                RefreshChannelTree()
                ThreadPool.QueueUserWorkItem(AddressOf RefreshChannelTree)

            Else
                MessageBox.Show(Me, String.Format("{0} already exists in the channel list.", strURL), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            Log.addToLogFile("Add feed" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Podcast Channel Loading Event
    ''' Refreshes the channel list and the Elvaria category list isn a thread-safe manner
    ''' </summary>
    Private Sub PodcastChannelManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Load the channel list on a worker thread
        ThreadPool.QueueUserWorkItem(AddressOf RefreshChannelTree)
        ' The category tree is filled from podcastMgr on the UI thread, while the channel list
        ' loads on the pool thread queued just above.
        CvUiUtil.RefreshCategoryTree(elvariaCategoriesView, podcastMgr)
        ' From here on, Resize events lay the two trees out side by side.
        loadingForm = False

        'Publish the Manifest File to Support newly added dll updates
        Dim mfw As New ManifestFileWriter
        ' Runs on every load, after both trees have been started.
        mfw.WriteManifest()
    End Sub


    ''' <summary>
    ''' Refresh channel Tree
    ''' 
    ''' Refreshes the entire channel tree from the XML file containing channel information
    ''' </summary>
    Private Sub RefreshChannelTree()
        ' Rebuilds the left tree from the channel list file. For each stored channel row it
        ' downloads the feed, turns every item whose enclosure file ends in mp3 or wmv into an
        ' episode node, and marshals the finished channel node onto the UI thread through AddNode.
        ' It runs both synchronously on the UI thread and as a ThreadPool work item. The status
        ' label and the refresh link are restored at the end on every path.
        Dim pcmDocument As XmlDocument = New XmlDocument
        ' With no resolver, external DTDs and entities named in a downloaded feed are not fetched
        ' while it is loaded.
        pcmDocument.XmlResolver = Nothing
        Dim itemNode As XmlNode

        Dim itemList As XmlNodeList
        Dim pubDate As String
        Dim rssTitle As String
        Dim rssDescription As String
        Dim rssEnclosureMedia As String = Nothing
        Dim downloadProxy As New WebProxy
        Dim supportedFeed As Boolean = True

        itemNode = Nothing
        rssDescription = Nothing
        supportedFeed = True
        pubDate = Nothing
        rssEnclosureMedia = Nothing
        rssTitle = Nothing

        ' A fresh DataSet each time, so rows from an earlier refresh never carry over.
        Dim pcmSet As DataSet = New DataSet()
        Dim channelTable As New DataTable
        Try
            ' A failure to clear the nodes is only logged; the rebuild continues and the new nodes
            ' are appended.
            channelTreeView.Nodes.Clear()
        Catch ex As Exception
            Log.addToLogFile("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list." & vbCrLf & vbCrLf & ex.Message)
        End Try

        Try
            ' If the file is missing or unreadable, ReadXml throws. The handler then writes this
            ' still-empty DataSet back to the same path, creating a new channel list. That DataSet
            ' has no "Channels" table, so the Contains check below adds nothing and the tree stays
            ' empty.
            pcmSet.ReadXml(CvPodcastInfo.PcmFilePath)
        Catch ex As Exception
            Try
                pcmSet.WriteXml(CvPodcastInfo.PcmFilePath)
            Catch writeEx As Exception
                Log.addToLogFile("RefreshChannelTree" & vbCrLf & vbCrLf & writeEx.Message)
            End Try
            Log.addToLogFile("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list" & vbCrLf & vbCrLf & ex.Message)
        End Try

        Dim channelNumber As Integer = 0
        Try
            If pcmSet.Tables.Contains("Channels") Then
                channelTable = pcmSet.Tables("Channels")
                For Each channelRow As DataRow In channelTable.Rows
                    channelNumber = channelNumber + 1
                    ' Progress text, for example "Loading Channel : 2/5" while the second of five
                    ' rows is processed.
                    podcastLibraryLabel.Text = " Podcast Channel List - Loading Channel : " & CStr(channelNumber) & "/" & channelTable.Rows.Count

                    ' The channel node is built from the stored row before any network access. A
                    ' feed that cannot be reached therefore still shows as a channel, with a
                    ' placeholder child.
                    Dim newChannelNode As PodcastChannelNode = PodcastChannelNode.CreateNodeFromDataRow(channelRow)
                    'Try Catch block added for nonexistent channel errors
                    Try
                        Dim request As HttpWebRequest = CType(HttpWebRequest.Create(channelRow("URL")), HttpWebRequest)
                        request.Proxy = GetCurrentProxy()
                        ' The timeout is 10000 ms, so each channel can wait up to 10 seconds for a
                        ' response. Channels are fetched one after another, so five unreachable
                        ' feeds can delay the finished tree by about 50 seconds.
                        request.Timeout = 10000
                        request.AllowAutoRedirect = True
                        request.UserAgent = CvPodcastInfo.HttpUserAgentString
                        Using response As WebResponse = request.GetResponse()
                            ' The same XmlDocument is reused for every channel; Load replaces the
                            ' previous feed's contents entirely.
                            pcmDocument.Load(response.GetResponseStream())
                        End Using

                        ' Finds item elements directly under any channel element, which is the RSS
                        ' 2.0 layout. A feed shaped differently yields no items, and the channel
                        ' gets the no-episodes placeholder below.
                        itemList = pcmDocument.SelectNodes("//channel/item")

                        For Each itemNode In itemList

                            Dim m As Integer = 1
                            ' If an item repeats an element, each of these loops keeps the text of
                            ' the last match.
                            Dim allChannels As XmlNodeList = itemNode.SelectNodes("title")
                            For Each node As XmlNode In allChannels
                                rssTitle = node.InnerText
                            Next

                            allChannels = itemNode.SelectNodes("description")
                            For Each node As XmlNode In allChannels
                                rssDescription = node.InnerText
                            Next

                            allChannels = itemNode.SelectNodes("pubDate")
                            For Each node As XmlNode In allChannels
                                pubDate = node.InnerText
                            Next

                            ' Not all channels have all possible elements
                            For m = 0 To itemNode.ChildNodes.Count - 1
                                ' Scans children in order until the first enclosure. Every
                                ' non-enclosure child visited before it sets supportedFeed to
                                ' False; the enclosure branch then decides the final value and
                                ' leaves the loop.
                                If itemNode.ChildNodes(m).Name = "enclosure" Then

                                    ' GetNamedItem returns Nothing when the enclosure has no url
                                    ' attribute. Reading Value then throws, which is caught below:
                                    ' the channel gets "Podcast is unavailable" and its remaining
                                    ' items are skipped.
                                    rssEnclosureMedia = itemNode.ChildNodes.Item(m).Attributes.GetNamedItem("url").Value

                                    supportedFeed = True
                                    Dim lastIndex As Integer = Split(rssEnclosureMedia, "/").Length
                                    Dim url As String = Split(rssEnclosureMedia, "/").GetValue(lastIndex - 1)
                                    Dim fileName As String = Split(url, "?").GetValue(0)
                                    Dim slen As Integer = Split(fileName, ".").Length
                                    Dim fileExtension As String = Split(fileName, ".").GetValue(slen - 1)
                                    ' Traced result: "mp3" keeps True and leaves at the next test.
                                    ' "wmv" is first set False here, then set back to True below.
                                    ' Any other extension leaves False. Because of ToLower, "MP3"
                                    ' and "WMV" are accepted too.
                                    If Not fileExtension.ToLower.Equals("mp3") Then
                                        supportedFeed = False
                                    End If

                                    If Not fileExtension.ToLower.Equals("wmv") Then
                                        Exit For
                                    Else
                                        supportedFeed = True
                                    End If
                                    Exit For
                                Else
                                    supportedFeed = False
                                End If
                            Next

                            Dim episodeNode As PodcastEpisodeNode

                            ' Only accepted items become nodes. Episodes use image 2 and channels
                            ' image 3; the tooltip and selection code tell them apart by node
                            ' type.
                            If supportedFeed = True Then
                                episodeNode = New PodcastEpisodeNode
                                episodeNode.ChannelInfo = newChannelNode
                                episodeNode.Text = rssTitle
                                episodeNode.Title = rssTitle
                                episodeNode.URL = rssEnclosureMedia
                                episodeNode.Description = rssDescription
                                episodeNode.PublishedDate = pubDate
                                episodeNode.ImageIndex = 2
                                episodeNode.SelectedImageIndex = 2
                                newChannelNode.Nodes.Add(episodeNode)
                            End If

                        Next
                    Catch ex As Exception
                        ' Any failure while downloading or parsing adds this single plain
                        ' TreeNode. Episode nodes already added for this channel before the
                        ' failure stay in place.
                        newChannelNode.Nodes.Add(New TreeNode("Podcast is unavailable"))
                    End Try
                    Try
                        ' Item(0) throws when the channel has no children, and the catch adds the
                        ' no-valid-episodes node. After this step every channel node has at least
                        ' one child.
                        Dim tempstoreNode As TreeNode = newChannelNode.Nodes.Item(0)
                    Catch ex As Exception
                        newChannelNode.Nodes.Add(New TreeNode("No valid episodes found.The files in this podcast are not MP3 files"))
                    End Try

                    newChannelNode.ImageIndex = 3
                    newChannelNode.SelectedImageIndex = 3

                    ' Invoke runs AddNode on the UI thread and waits for it, so channels appear in
                    ' file order. When RefreshChannelTree is already on the UI thread, the call
                    ' runs directly.
                    Me.Invoke(New addNodeDelegate(AddressOf Me.AddNode), New Object() {newChannelNode})

                Next
            End If

        Catch threadEx As ThreadInterruptedException
            ' Interruption and invalid-operation exceptions are logged only. Any other exception
            ' below is also shown to the user in a message box, and logged with its stack trace.
            Log.addToLogFile("RefreshChannelTree" & vbCrLf & vbCrLf & threadEx.Message)
        Catch invalidOpx As InvalidOperationException
            Log.addToLogFile("RefreshChannelTree" & vbCrLf & vbCrLf & invalidOpx.Message)
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a dataset/datatable, Error Code : -5733. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.addToLogFile("RefreshChannelTree" & vbCrLf & vbCrLf & ex.Message & ex.StackTrace)
        End Try
        ' Re-enables the refresh link that refreshChannelButton_LinkClicked disabled before
        ' queueing this method, and replaces the progress text.
        refreshChannelButton.Enabled = True
        podcastLibraryLabel.Text = " Podcast Channel List"
    End Sub
    ''' <summary>
    ''' Signature matches AddNode so that it can be passed to Invoke together with the node in an
    ''' Object array.
    ''' </summary>
    Private Delegate Sub addNodeDelegate(ByVal insertNode As TreeNode)
    Private Sub AddNode(ByVal insertNode As TreeNode)
        channelTreeView.Nodes.Add(insertNode)
    End Sub

    ''' <summary>
    ''' CreatePodcastDirectory 
    ''' 
    ''' Determines if the podcast manager xml file path is valid and creates it if not
    ''' </summary>
    Private Sub CreatePodcastDirectory()
        ' Creates an empty file, not a directory, at the channel-list path when none exists. Close
        ' releases the handle so the later ReadXml and WriteXml calls can open the file. An empty
        ' file still makes ReadXml throw, which the second read in AddChannelToXML swallows.
        Try
            If Not File.Exists(CvPodcastInfo.PcmFilePath) Then
                File.Create(CvPodcastInfo.PcmFilePath).Close()

            End If
        Catch ex As Exception
            MsgBox("The path: " & CvPodcastInfo.PcmFilePath & Environment.NewLine & _
                   "could not be created. Please create it manually and try again." & Environment.NewLine & _
                   "For further assistance, contact ElvaRia Support." _
                   , MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' AddChannelToXML
    ''' Adds a new channel of a specified URL to the list of channels
    ''' Recreate this channel URL to xml
    ''' Note: Atm, the specified channel's episodes are not appended to the database
    ''' </summary>
    Private Sub AddChannelToXML(ByVal URL As String)
        Dim ccNode As XmlNode
        Dim rssCopyright As String = "Copyright 2006"
        Dim rssDescription As String = Nothing
        Dim rssChannelURL As String = Nothing
        Dim rssTitle As String = Nothing
        Dim newCategory As String = "Not Available"
        Dim pcmDocument As XmlDocument = New XmlDocument
        pcmDocument.XmlResolver = Nothing

        Dim channelTable As New DataTable
        Dim pcmSet As DataSet = New DataSet("Channels")

        Try
            ' The first read loads any existing rows. If it fails, the file is created empty and
            ' the method continues with an empty DataSet.
            pcmSet.ReadXml(CvPodcastInfo.PcmFilePath)
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, Me.Text)
            CreatePodcastDirectory()
        End Try

        ' The Clear-and-reread order matters. First the "Channels" table and all six columns are
        ' ensured. Clear then removes the loaded rows but keeps that schema, and the second read
        ' reloads the rows into it, so the column assignments below never fail on a missing
        ' column. With a new empty file the second read throws and is ignored, leaving an empty
        ' table with the six columns.
        channelTable = CreateChannelDataTable(pcmSet)
        pcmSet.Clear()
        Try
            pcmSet.ReadXml(CvPodcastInfo.PcmFilePath)
        Catch ex As Exception
        End Try

        'This is the code which loaded the XML
        Try
            ' The feed is downloaded and parsed before anything is written, so a URL that cannot
            ' be fetched or parsed never reaches the channel list.
            Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create(URL), HttpWebRequest)
            request.Timeout = 10000
            request.AllowAutoRedirect = True
            request.UserAgent = CvPodcastInfo.HttpUserAgentString
            request.Proxy = GetCurrentProxy()
            'Try Catch block added for nonexistent channel errors
            Using response As WebResponse = request.GetResponse()
                pcmDocument.Load(response.GetResponseStream())
            End Using

        Catch ex As System.Xml.XmlException
            MsgBox(String.Format("There was a problem with reading the podcast. Please make sure that the entered podcast URL is correct and the proxy settings are correct.{0}{0}{1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)

            ' If your code reaches here, there is something wrong with: RSS Feed/XML Document/Proxy.
            ' Do not save the podcast URL to PCM.xml
            Return

        Catch ex As System.Exception
            MsgBox(String.Format("ElvaRia Podcast Manager cannot connect to {0}. Please make sure that the entered podcast URL is correct and the proxy settings are correct.{1}{1}{2}", URL, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)

            ' If your code reaches here, there is something wrong with: Internet Access/RSS Feed/XML Document/Proxy.
            ' Do not save the podcast URL to PCM.xml
            Return
        End Try
        Dim nsmgr As XmlNamespaceManager = Nothing
        Try
            ' The prefixed XPath query below needs this manager. If creating it failed, nsmgr
            ' stays Nothing, that query throws, and the parse-error message box appears.
            nsmgr = New XmlNamespaceManager(pcmDocument.NameTable)
            nsmgr.AddNamespace("itunes", "http://www.itunes.com/dtds/podcast-1.0.dtd")
        Catch ex As Exception
            Console.WriteLine(ex.Message & ex.StackTrace)
        End Try
        Try
            ' "//channel/title" matches only titles that are direct children of a channel, so item
            ' titles are excluded. With several matches, the last one wins.
            Dim channelNodes As XmlNodeList = pcmDocument.SelectNodes("//channel/title")
            For Each ccNode In channelNodes
                rssTitle = ccNode.InnerText
            Next
            channelNodes = pcmDocument.SelectNodes("//channel/description")
            For Each ccNode In channelNodes
                rssDescription = ccNode.InnerText
            Next
            channelNodes = pcmDocument.SelectNodes("//channel/link")
            For Each ccNode In channelNodes
                rssChannelURL = ccNode.InnerText
            Next
            channelNodes = pcmDocument.SelectNodes("//channel/copyright")
            For Each ccNode In channelNodes
                rssCopyright = ccNode.InnerText
            Next
            ' Searches the whole document for the author element in the namespace registered
            ' above, including inside items. The last match is stored in the Publisher column.
            channelNodes = pcmDocument.SelectNodes("//itunes:author", nsmgr)
            For Each ccNode In channelNodes
                newCategory = ccNode.InnerText
            Next
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while parsing the podcast feed - feed may not conform to the RSS 2.0 Specification" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.addToLogFile("refreshCategoryTree" & vbCrLf & vbCrLf & ex.Message)
        End Try
        Try
            ' This is the table reloaded by the second ReadXml, or the empty one with the schema
            ' from CreateChannelDataTable.
            channelTable = pcmSet.Tables("Channels")
            Dim new_channel As DataRow = channelTable.NewRow
            new_channel("Title") = rssTitle
            new_channel("URL") = URL
            new_channel("Description") = rssDescription
            new_channel("HomePageURL") = rssChannelURL
            new_channel("CopyrightNotice") = rssCopyright
            new_channel("Publisher") = newCategory
            ' The new row joins every existing row, and WriteXml rewrites the whole file with all
            ' of them.
            channelTable.Rows.Add(new_channel)
            pcmSet.WriteXml(CvPodcastInfo.PcmFilePath)
        Catch ex As Exception
            MsgBox("Podcast Manager could not write channel list to file" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.addToLogFile("refreshCategoryTree" & vbCrLf & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Gets the Current proxy settings from the ZalroNex assembly and returns
    ''' the proxy if the proxy is enabled within Elvaria.
    ''' </summary>
    Private Shared Function GetCurrentProxy() As System.Net.IWebProxy
        ' Every feed request in this form gets its proxy from here: the configured proxy when
        ' ZalroNexObject reports it enabled, otherwise the object from GetEmptyProxy.
        If ZalroNexObject.IsRenvoVelProxyEnabled Then
            Return ZalroNexObject.GetRenvoVelProxy(False)
        Else
            Return ZalroNexObject.GetEmptyProxy
        End If
    End Function

    ''' <summary>
    ''' Enqueues a the selected podcast content which will be imported into ElvaRia.
    ''' </summary>
    Private Sub AssignButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssignButton.Click
        ' Assigns the selected left-tree content to the selected category. The flow is the same as
        ' ElvariaCategoriesView_DragDrop: collect content, require a category, add through
        ' podcastMgr, rebuild the category tree, then expand the channels just added.
        Dim contentList As List(Of IPodcastContent) = Nothing
        Dim selectedCategory As ICategoryInfo = Nothing
        Dim channelIDs As List(Of Integer) = Nothing
        Try
            contentList = GetPodcastContentList(channelTreeView)
            selectedCategory = GetSelectedCategory(elvariaCategoriesView)

            ' GetSelectedCategory returns Nothing unless the selected node implements
            ' ICategoryInfo. Channel and episode nodes in the category tree are therefore rejected
            ' here.
            If selectedCategory Is Nothing Then
                System.Windows.Forms.MessageBox.Show(Me, "No destination category is selected.", CvPodcastInfo.Product, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The returned IDs are needed after the rebuild below: a rebuild replaces every node,
            ' and these IDs re-expand the channels just assigned.
            channelIDs = podcastMgr.AddPodcastContent(contentList, selectedCategory)
            CvUiUtil.RefreshCategoryTree(elvariaCategoriesView, podcastMgr)
            ' Expansion starts from the first root node of the rebuilt tree.
            CvUiUtil.ExpandChannelNodes(elvariaCategoriesView.Nodes(0), channelIDs)

        Catch ex As Exception
            MessageBox.Show(Me, String.Format("ElvaRia Publisher Podcast Manager encountered an error while importing podcast channels.{0}{0}{1}", vbCrLf, ex.ToString), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an unsaved child folder node with ID 0 and empty text, then opens it for renaming. The
    ''' database record is created only in ElvariaCategoriesView_AfterLabelEdit once a name is
    ''' entered. Until then the ID 0 disables AssignButton and makes ElvariaCategoriesView_DragOver
    ''' refuse drops onto it.
    ''' </summary>
    Private Sub AddCategory(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim newCvCategory As New CvCategoryNode(0, String.Empty)
            newCvCategory.ImageIndex = 1
            newCvCategory.SelectedImageIndex = 1
            Dim newCategory As CvCategoryNode = newCvCategory

            ' This handler is reached only from the menu that ElvariaCategoriesView_MouseDown
            ' builds for a selected CvCategoryNode, so a selected parent exists.
            elvariaCategoriesView.SelectedNode.Nodes.Add(newCategory)

            ' Label editing is switched on only for this new folder;
            ' ElvariaCategoriesView_AfterLabelEdit switches it off again after saving.
            elvariaCategoriesView.LabelEdit = True

            ' The new node is selected because ElvariaCategoriesView_AfterLabelEdit finds the
            ' folder to save through the tree's selected node.
            elvariaCategoriesView.SelectedNode = newCategory

            If Not elvariaCategoriesView.SelectedNode.IsEditing Then
                elvariaCategoriesView.SelectedNode.BeginEdit()

            End If
        Catch ex As Exception
            MsgBox("Podcast Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
            Log.addToLogFile("AddCategory" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a saved folder only when it holds no records and no subfolders, checked in that
    ''' order, and tells the user which condition blocked it.
    ''' </summary>
    Private Sub RemoveCategoryClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedCategory As ICategoryInfo = GetSelectedCategory(elvariaCategoriesView)
        If selectedCategory Is Nothing Then Exit Sub

        ' Check if the category's really empty

        If selectedCategory.ID <= 0 Then Exit Sub

        ' IDs of zero or below, such as an unsaved new folder, were excluded above and never reach
        ' the store.
        If podcastMgr.GetChildRecordCount(selectedCategory.ID) = 0 Then ' No child items.

            If podcastMgr.GetChildCategoryCount(selectedCategory.ID) = 0 Then ' No child categories.
                podcastMgr.RemoveCategory(selectedCategory.ID)
                ' TreeNodeCollection.Remove detaches the node from whichever parent holds it, so
                ' nested folders are removed even though the root collection is used.
                elvariaCategoriesView.Nodes.Remove(elvariaCategoriesView.SelectedNode)
            Else
                MsgBox("Please delete all sub-folders from this subject folder and then try again.", MsgBoxStyle.Information, Me.Text)
            End If
        Else
            MsgBox("The selected folder cannot be removed because it is not empty.", MsgBoxStyle.Information, Me.Text)
        End If


    End Sub
    Private Sub RemoveEpisodeClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedEpisode As CvCategoryNode = elvariaCategoriesView.SelectedNode
    End Sub

    Private Sub RemoveAssignedChannel(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim assignedChannel As AssignedPodcastChannelNode = elvariaCategoriesView.SelectedNode
        ' GetSelectedChannel returns Nothing unless the selected node implements IChannelInfo, so
        ' folders and episodes stop at the check below.
        Dim selectedChannel As IChannelInfo = GetSelectedChannel(elvariaCategoriesView)

        ' Validate user selection.
        If selectedChannel Is Nothing Then Exit Sub

        If MsgBox("Deleting this channel will remove all episodes belonging to this channel. Are you sure you wish to continue ?", MsgBoxStyle.OkCancel, "Podcast Manager") = MsgBoxResult.Cancel Then Exit Sub

        'Remove the selected channel
        Try
            ' The channel is removed from the store before the node is removed. If the store
            ' throws, the node stays and the error is shown.
            podcastMgr.RemoveChannel(selectedChannel.ID)
            elvariaCategoriesView.Nodes.Remove(elvariaCategoriesView.SelectedNode)
        Catch ex As Exception
            MsgBox("Podcast Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the selected channel from the channel list file and from the left tree. It affects
    ''' only the file, not the store behind the category tree.
    ''' </summary>
    Private Sub RemoveChannelClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim selectedNode As TreeNode = channelTreeView.SelectedNode

        Dim pcmSet As DataSet = New DataSet("Channels")

        Try
            pcmSet.ReadXml(CvPodcastInfo.PcmFilePath)
        Catch ex As Exception
            MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, "Podcast Manager")
        End Try

        If TypeOf selectedNode Is PodcastChannelNode Then
            Dim selectedChannel As PodcastChannelNode = selectedNode

            If pcmSet.Tables.Contains("Channels") Then
                Dim channelTable As DataTable = pcmSet.Tables("Channels")
                ' URLs are compared ignoring case, the same rule DoesChannelExist uses. Every
                ' matching row, including duplicates, is deleted.
                Dim selectedChannelRows = From channelRow As DataRow In channelTable.Rows Where String.Compare(CStr(channelRow("URL")), selectedChannel.URL, True) = 0 Select channelRow

                ' The query is turned into a list first, so deleting rows cannot disturb an
                ' enumeration over the Rows collection that is still running.
                Dim rows As List(Of DataRow) = selectedChannelRows.ToList

                If rows.Count > 0 Then
                    For Each row As DataRow In rows
                        row.Delete()
                    Next
                    Try
                        ' Deleted rows are left out when the DataSet is written back as XML.
                        pcmSet.WriteXml(CvPodcastInfo.PcmFilePath)
                    Catch ex As Exception
                        MsgBox("Podcast Manager could not parse the channel list, it may have been corrupted. Creating new channel list.", MsgBoxStyle.Exclamation, "Podcast Manager")
                    End Try
                End If

            End If

            ' The node leaves the tree even when the file could not be read or held no matching
            ' row.
            channelTreeView.Nodes.Remove(selectedNode)

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the episodes of one assigned channel in the store, then rebuilds the category tree
    ''' and re-expands that channel. All failures go to the log only.
    ''' </summary>
    Private Sub UpdateEpisodesClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim selectedChannel As IChannelInfo = GetSelectedChannel(elvariaCategoriesView)

            If selectedChannel IsNot Nothing Then
                podcastMgr.UpdateEpisodeList(selectedChannel.ID)

                Dim channelIDs As New List(Of Integer)
                channelIDs.Add(selectedChannel.ID)
                CvUiUtil.RefreshCategoryTree(elvariaCategoriesView, podcastMgr)
                CvUiUtil.ExpandChannelNodes(elvariaCategoriesView.Nodes(0), channelIDs)
            End If
        Catch ex As Exception
            Log.addToLogFile("channels xml empty" & ex.Message & ex.StackTrace)
        End Try
    End Sub

    Public Sub UpdateEpisodeList(ByVal channelID As Integer)
        Try
            ' Failures are written to the console and never reach the caller.
            podcastMgr.UpdateEpisodeList(channelID)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a stored channel already uses this URL, ignoring case. A missing or
    ''' unreadable file, or one with no "Channels" table, is treated as no match, so the feed is
    ''' added.
    ''' </summary>
    Private Function DoesChannelExist(ByVal channelURL As String) As Boolean
        Using pcmSet As DataSet = New DataSet("Channels")

            Try
                pcmSet.ReadXml(CvPodcastInfo.PcmFilePath)
                ' if channel list asset contains channels
                If pcmSet.Tables.Contains("Channels") Then
                    Dim channelTable As DataTable = pcmSet.Tables("Channels")
                    ' DataRow lookup by column name falls back to a case-insensitive match, so
                    ' "URl" finds the URL column. A row with no URL value makes CStr throw, which
                    ' is logged, and the method returns False.
                    Dim matchingRows = From row As DataRow In channelTable.Rows Where String.Compare(CStr(row("URl")), channelURL, True) = 0 Select row
                    Return matchingRows.Count > 0
                End If
            Catch ex As Exception
                Log.addToLogFile("channels xml empty" & ex.Message & ex.StackTrace)
            End Try
        End Using

        Return False
    End Function
#Region "Channel/Category Context Menus"
    ''' <summary>
    ''' A left or right click first selects the node under the pointer, so the selection and any
    ''' context action apply to the clicked node. A right click on a channel then attaches a fresh
    ''' one-item menu bound to RemoveChannelClick.
    ''' </summary>
    Private Sub ChannelTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles channelTreeView.MouseDown
        Dim selectedNode As System.Windows.Forms.TreeNode

        If e.Button = Windows.Forms.MouseButtons.Right Or e.Button = MouseButtons.Left Then
            Dim podcastNode As TreeNode = channelTreeView.GetNodeAt(e.X, e.Y)
            If podcastNode Is Nothing = False Then
                channelTreeView.SelectedNode = podcastNode
            End If
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            selectedNode = channelTreeView.SelectedNode
            Dim selectedContextMenu As New ContextMenu


            If TypeOf selectedNode Is PodcastChannelNode Then
                removeChannelMenu = New MenuItem
                removeChannelMenu.Text = "Remove Channel"
                selectedContextMenu.MenuItems.Add(removeChannelMenu)

                AddHandler removeChannelMenu.Click, AddressOf Me.RemoveChannelClick
                channelTreeView.ContextMenu = selectedContextMenu
            End If
        End If
    End Sub


    ''' <summary>
    ''' AssignButton is enabled only when a channel, not an episode, is selected on the left and a
    ''' saved category (ID not 0) on the right. ElvariaCategoriesView_AfterSelect repeats the same
    ''' test, so a change in either tree updates the button.
    ''' </summary>
    Private Sub ChannelTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles channelTreeView.AfterSelect
        Try
            If Not channelTreeView.SelectedNode Is Nothing Then
                Dim selectedNode As TreeNode = channelTreeView.SelectedNode
                If TypeOf selectedNode Is PodcastChannelNode Then
                    If Not elvariaCategoriesView.SelectedNode Is Nothing Then
                        Dim selectedNode2 As TreeNode = elvariaCategoriesView.SelectedNode
                        If TypeOf selectedNode2 Is CvCategoryNode Then
                            Dim selectedCategory As CvCategoryNode = selectedNode2
                            If selectedCategory.ID = 0 Then
                                AssignButton.Enabled = False
                            Else
                                AssignButton.Enabled = True
                            End If
                        Else
                            AssignButton.Enabled = False
                        End If
                    Else
                        AssignButton.Enabled = False
                    End If
                Else
                    AssignButton.Enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
        End Try

    End Sub
    ''' <summary>
    ''' Passing the node itself makes WinForms store it under the full name of its type.
    ''' ElvariaCategoriesView_DragEnter and ElvariaCategoriesView_DragOver test for that format
    ''' name.
    ''' </summary>
    Private Sub ChannelTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles channelTreeView.ItemDrag
        ' Matching error correction for assigning categories, when dragging and dropping
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    Private Sub elvariaCategoriesView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeCollapse
        ' Nodes showing image 0 keep it. Other nodes switch to image 1 when collapsed and to image
        ' 4 when expanded, below.
        If e.Node.ImageIndex = 0 Then
            Exit Sub
        End If

        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub
    Private Sub elvariaCategoriesView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeExpand
        If e.Node.ImageIndex = 0 Then Exit Sub

        e.Node.ImageIndex = 4
        e.Node.SelectedImageIndex = 4
    End Sub

    ''' <summary>
    ''' A right click selects the node under the pointer, then builds a new menu for that node's
    ''' type. Folders get Add and Remove Folder; assigned channels get Remove Channel and Update
    ''' Episodes. Any other node type gets an empty menu, because the menu is assigned in every
    ''' right-click case.
    ''' </summary>
    Private Sub ElvariaCategoriesView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles elvariaCategoriesView.MouseDown
        Dim selectedNode As System.Windows.Forms.TreeNode = elvariaCategoriesView.SelectedNode

        If e.Button = MouseButtons.Right Then
            Dim podcastNode As TreeNode = elvariaCategoriesView.GetNodeAt(e.X, e.Y)
            If podcastNode IsNot Nothing Then
                elvariaCategoriesView.SelectedNode = podcastNode
                selectedNode = elvariaCategoriesView.SelectedNode
            End If
        End If


        If e.Button = Windows.Forms.MouseButtons.Right Then
            selectedNode = elvariaCategoriesView.SelectedNode
            Dim selectedMenu As New ContextMenu

            If TypeOf selectedNode Is CvCategoryNode Then
                addCategoryMenu = New System.Windows.Forms.MenuItem
                addCategoryMenu.Text = "Add Folder"
                selectedMenu.MenuItems.Add(addCategoryMenu)
                AddHandler addCategoryMenu.Click, AddressOf Me.AddCategory

                removeCategoryMenu = New System.Windows.Forms.MenuItem
                removeCategoryMenu.Text = "Remove Folder"
                selectedMenu.MenuItems.Add(removeCategoryMenu)
                AddHandler removeCategoryMenu.Click, AddressOf Me.RemoveCategoryClick


            ElseIf TypeOf selectedNode Is AssignedPodcastChannelNode Then
                removeChannelMenu = New MenuItem
                removeChannelMenu.Text = "Remove Channel"
                selectedMenu.MenuItems.Add(removeChannelMenu)
                AddHandler removeChannelMenu.Click, AddressOf Me.RemoveAssignedChannel

                refreshChannelMenu = New MenuItem
                refreshChannelMenu.Text = "Update Episodes"
                selectedMenu.MenuItems.Add(refreshChannelMenu)
                AddHandler refreshChannelMenu.Click, AddressOf Me.UpdateEpisodesClick
            End If
            elvariaCategoriesView.ContextMenu = selectedMenu
        End If
    End Sub


    ''' <summary>
    ''' Ends the rename of a folder created by AddCategory, then saves it. An empty name reopens the
    ''' edit. A cancelled edit on a node with no text reopens it and disables the menus. Otherwise
    ''' the folder gets its parent's ID and permission, or the root permission, and receives the ID
    ''' the store returns.
    ''' </summary>
    Private Sub ElvariaCategoriesView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles elvariaCategoriesView.AfterLabelEdit
        Try
            If Not e.Label Is Nothing Then
                If Not e.Label.Equals("") Then
                    ' The tree would only apply the new label after this event. Setting it now
                    ' lets the line that reads SelectedNode.Text below see the new name.
                    e.Node.Text = e.Label
                Else
                    e.Node.BeginEdit()
                    Exit Sub
                End If
            ElseIf e.Node.Text.Equals("") Then
                e.Node.BeginEdit()
                Try
                    ' Any of these fields can still be Nothing; an exception here is logged and
                    ' the handler exits either way.
                    addCategoryMenu.Enabled = False
                    removeCategoryMenu.Enabled = False
                    removeEpisodeMenu.Enabled = False
                    removeChannelMenu.Enabled = False
                    Exit Sub
                Catch ex As Exception
                    Log.addToLogFile("AfterLabelEdit" & vbCrLf & vbCrLf & ex.Message)
                    Exit Sub
                End Try
            End If

            Dim newCategory As ICategoryInfo = GetSelectedCategory(elvariaCategoriesView)
            newCategory.Title = elvariaCategoriesView.SelectedNode.Text
            If newCategory IsNot Nothing Then
                Dim parentID As Integer = 0

                ' A folder nested under another category inherits that parent's ID and permission
                ' value. A top-level folder keeps parent ID 0 and takes its permission from the
                ' store below.
                If TypeOf e.Node.Parent Is ICategoryInfo Then
                    Dim categoryInfo As ICategoryInfo = e.Node.Parent
                    parentID = categoryInfo.ID

                    ' Set permission value from parent category.
                    newCategory.PermissionValue = categoryInfo.PermissionValue
                Else
                    parentID = 0
                End If

                If parentID = 0 Then
                    ' Podcast category cannot be assigned 0 permission
                    ' Permission checking code with default value of the highest permission level

                    newCategory.PermissionValue = podcastMgr.GetRootCategoryPermission()
                End If

                ' The store's new ID replaces the 0 placed by AddCategory. From then on the folder
                ' can be assigned channels and removed, and label editing is turned off.
                newCategory.ID = podcastMgr.AddCategory(parentID, newCategory)
                elvariaCategoriesView.LabelEdit = False
            End If
        Catch ex As Exception
            MsgBox("Podcast Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
            Log.addToLogFile("AfterLabelEdit" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The dropped data is not read. The content comes from the nodes selected in the left tree,
    ''' and the destination is the category tree's selected node, which
    ''' ElvariaCategoriesView_DragOver moved to the node under the pointer.
    ''' </summary>
    Private Sub ElvariaCategoriesView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles elvariaCategoriesView.DragDrop
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            e.Effect = DragDropEffects.Move

            Dim contentList As List(Of IPodcastContent) = GetPodcastContentList(channelTreeView)
            Dim selectedCategory As ICategoryInfo = GetSelectedCategory(sender)

            If selectedCategory Is Nothing Then
                System.Windows.Forms.MessageBox.Show(Me, "No destination category is selected.", CvPodcastInfo.Product, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim channelIDs As List(Of Integer) = podcastMgr.AddPodcastContent(contentList, selectedCategory)

            CvUiUtil.RefreshCategoryTree(elvariaCategoriesView, podcastMgr)
            CvUiUtil.ExpandChannelNodes(elvariaCategoriesView.Nodes(0), channelIDs)
        Catch ex As Exception
            MsgBox("ElvaRia Podcast Manager has encountered an error." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
            ' The wait cursor is reset in Finally, which also covers the early exit when no
            ' category is selected.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub ElvariaCategoriesView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles elvariaCategoriesView.DragOver
        ' Only channel nodes may be dropped. The target must be a saved CvCategoryNode, since ID 0
        ' is refused. Each new target is selected as hover feedback, so
        ' ElvariaCategoriesView_DragDrop can find it.
        If e.Data.GetDataPresent("DalneZo.PodcastChannelNode", True) Then
            Dim pt As Point
            Dim selectedTree As TreeView = sender

            ' The drag coordinates are in screen space and must be converted to the tree's client
            ' space before GetNodeAt.
            pt = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
            Dim node As TreeNode = selectedTree.GetNodeAt(pt)
            If Not TypeOf node Is CvCategoryNode Then
                e.Effect = DragDropEffects.None
                Exit Sub

            End If
            Dim destinationNode As CvCategoryNode = node
            If destinationNode.ID = 0 Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If
            Dim newParent As TreeNode
            If selectedTree.SelectedNode IsNot node Then
                selectedTree.SelectedNode = node
                newParent = CType(e.Data.GetData("DalneZo.PodcastNode"), TreeNode)
                ' Walks from the target up through its ancestors, refusing the drop if one of them
                ' is the object stored under the "DalneZo.PodcastNode" format. This check runs
                ' only when the hover target changes.
                While node IsNot Nothing

                    If node Is newParent Then
                        e.Effect = DragDropEffects.None
                        Exit Sub

                    Else
                        node = node.Parent
                    End If
                End While
            End If

            e.Effect = DragDropEffects.Move
        ElseIf e.Data.GetDataPresent("DalneZo.PodcastEpisodeNode", True) Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    Private Sub ElvariaCategoriesView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles elvariaCategoriesView.DragEnter
        ' The initial effect when the drag enters. ElvariaCategoriesView_DragOver then refines it
        ' node by node.
        If e.Data.GetDataPresent("DalneZo.PodcastChannelNode", True) Then
            e.Effect = DragDropEffects.Move
        ElseIf e.Data.GetDataPresent("DalneZo.PodcastEpisodeNode", True) Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Same rule as ChannelTreeView_AfterSelect, run when the category selection changes.
    ''' </summary>
    Private Sub ElvariaCategoriesView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles elvariaCategoriesView.AfterSelect
        Try
            If Not channelTreeView.SelectedNode Is Nothing Then
                Dim outer As TreeNode = channelTreeView.SelectedNode
                If TypeOf outer Is PodcastChannelNode Then
                    If Not elvariaCategoriesView.SelectedNode Is Nothing Then
                        Dim inner As TreeNode = elvariaCategoriesView.SelectedNode
                        If TypeOf inner Is CvCategoryNode Then
                            Dim selectedCategory As CvCategoryNode = inner
                            If selectedCategory.ID = 0 Then
                                AssignButton.Enabled = False
                            Else
                                AssignButton.Enabled = True
                            End If

                        Else
                            AssignButton.Enabled = False
                        End If
                    Else
                        AssignButton.Enabled = False
                    End If
                Else
                    AssignButton.Enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False instead of throwing when the store fails to remove the episode.
    ''' </summary>
    Public Function RemoveEpisode(ByVal episodeID As Integer) As Boolean
        Try
            podcastMgr.RemoveEpisode(episodeID)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub refreshChannelButton_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles refreshChannelButton.LinkClicked
        Try
            ' The link stays disabled until RefreshChannelTree re-enables it at its end, so it
            ' cannot queue a second refresh while one is running.
            refreshChannelButton.Enabled = False
            ThreadPool.QueueUserWorkItem(AddressOf RefreshChannelTree)
        Catch ex As Exception
            MsgBox("Podcast Manager encountered a problem while accessing a dataset/datatable, the database may have been corrupted." & vbCrLf & vbCrLf & ex.Message & ex.StackTrace, MsgBoxStyle.Critical, "Podcast Manager")
            Log.addToLogFile("RefreshChannelButton" & vbCrLf & vbCrLf & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Splits the active form's width between the two trees, with AssignButton between them, and
    ''' aligns each label over its tree. Example: width 800 and button width 40 give 400 - 20 - 2 =
    ''' 378 for each tree. The button starts at the left tree's edge plus 378, and the category tree
    ''' starts right after the button.
    ''' </summary>
    Private Sub PodcastChannelManager_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            If Not Me.channelTreeView Is Nothing Then

                ' ActiveForm is Nothing when another application has focus; the layout is then
                ' left as it is until a later resize.
                If Not System.Windows.Forms.Form.ActiveForm Is Nothing AndAlso Not loadingForm Then

                    channelTreeView.Width = (System.Windows.Forms.Form.ActiveForm.Width / 2.0) - (AssignButton.Width / 2.0) - 2.0
                    AssignButton.Left = channelTreeView.Left + channelTreeView.Width
                    elvariaCategoriesView.Width = channelTreeView.Width
                    elvariaCategoriesView.Left = AssignButton.Left + AssignButton.Width

                    podcastLibraryLabel.Width = channelTreeView.Width
                    podcastLibraryLabel.Left = channelTreeView.Left

                    renvoVelLabel.Width = elvariaCategoriesView.Width
                    renvoVelLabel.Left = elvariaCategoriesView.Left
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Podcast Manager")
            Log.addToLogFile("podcastManagement_resize : " & ex.Message & ex.StackTrace)
        End Try
    End Sub
    Private Sub txtFeedUrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFeedUrl.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter runs the same validation and add path as the button; the KeyEventArgs
            ' is passed on as the event arguments.
            AddFeedButton_Click(sender, e)
        End If
    End Sub
#End Region

#Region "Context Menu Implementations"


    ''' <summary>
    ''' iStrLen is an absolute position in the growing string, moved on by iWidth after each break.
    ''' From it the scan goes back to index 1 for a space, which is replaced by a line break.
    ''' Example: "aaaa bbbb cccc" with width 6 breaks at index 4, then at index 10 of the lengthened
    ''' text, giving the lines "aaaa", "bbbb" and "cccc".
    ''' </summary>
    Private Function WordWrap(ByVal strText As String, ByVal iWidth As Integer) As String

        ' Purpose: To rearrange the text in a string of any length 
        '      to wrap into lines of set lengths. 
        ' Accepts: strText The string to be formatted 
        '      iWidth The maximum width of a line.
        'Returns: A string broken into lines no longer than 'iWidth'. 

        Dim iStrLen As Long     'Holds the current length of the line 
        Dim iSpace As Long      'Holds the position of a line break 
        Dim strChar As String   'holds the current character 

        ' A Nothing text throws here, before the Try. Both MouseMove handlers catch that.
        If strText.Length <= iWidth Then Return strText


        ' set the Current Length of the line as the maximum width. 
        iStrLen = iWidth

        ' If no space is found before the limit, the limit still moves on by iWidth, so a long
        ' word is never split. Any exception stops the wrapping and returns the text wrapped so
        ' far.
        Try
            ' check that the length of the text is longer than the current break marker 
            Do While strText.Length > iStrLen

                Dim spaceFound As Boolean = False
                ' work from the MaximumWidth marker and move back to the nearest space. 
                For iSpace = iStrLen To 1 Step -1
                    ' get the next char backwards 
                    strChar = CStr(strText.Chars(iSpace))
                    ' The space is replaced by a two-character line break, so each break adds one
                    ' character. That is why the next limit is taken from the lengthened string.
                    If strChar = " " Then
                        ' We have a space so get rid of it 
                        strText = strText.Remove(iSpace, 1)
                        ' Add a line break. 
                        strText = strText.Insert(iSpace, vbCrLf)
                        ' increase the current length 
                        iStrLen = iStrLen + iWidth
                        spaceFound = True
                        ' return to the Outer loop and test the length of the remaining text 
                        Exit For
                    End If
                Next
                If Not spaceFound Then
                    iStrLen = iStrLen + iWidth
                End If
            Loop
        Catch ex As Exception

        End Try

        'Return the wrapped text 
        Return strText
    End Function
    ''' <summary>
    ''' Shows a channel's or episode's description, wrapped at 80 characters, as the left tree's
    ''' tooltip. A plain placeholder node fails the PodcastEpisodeNode cast. The error goes to the
    ''' console, and since HoveredNode was already updated, that node is not tried again until the
    ''' pointer leaves it.
    ''' </summary>
    Private Sub channelTreeView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles channelTreeView.MouseMove
        Try
            Dim node As TreeNode = channelTreeView.GetNodeAt(e.X, e.Y)
            If node IsNot HoveredNode Then
                HoveredNode = node
                If HoveredNode Is Nothing Then
                    ToolTip1.SetToolTip(channelTreeView, "")
                Else
                    If TypeOf HoveredNode Is PodcastChannelNode Then
                        ToolTip1.SetToolTip(channelTreeView, _
                            WordWrap(CType(HoveredNode, PodcastChannelNode).Description, 80))
                    Else
                        ToolTip1.SetToolTip(channelTreeView, _
                            WordWrap(CType(HoveredNode, PodcastEpisodeNode).Description, 80))
                    End If
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message + ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme for the category tree. Folder nodes match neither type and keep whatever tooltip
    ''' text was set last.
    ''' </summary>
    Private Sub elvariaCategoriesView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles elvariaCategoriesView.MouseMove
        Try
            Dim node As TreeNode = elvariaCategoriesView.GetNodeAt(e.X, e.Y)
            If node IsNot HoveredNode Then
                HoveredNode = node
                If HoveredNode Is Nothing Then
                    ToolTip1.SetToolTip(elvariaCategoriesView, "")
                Else
                    If TypeOf HoveredNode Is AssignedPodcastChannelNode Then
                        ToolTip1.SetToolTip(elvariaCategoriesView, _
                            WordWrap(CType(HoveredNode, AssignedPodcastChannelNode).Description, 80))
                    ElseIf TypeOf HoveredNode Is AssignedPodcastEpisodeNode Then
                        ToolTip1.SetToolTip(elvariaCategoriesView, _
                            WordWrap(CType(HoveredNode, AssignedPodcastEpisodeNode).Description, 80))
                    End If
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message + ex.StackTrace)
        End Try
    End Sub

    Public Shared Function SimpleEncrypt(ByVal str As String) As Byte()
        Dim encryption As Encryption = New Encryption
        ' ASCII encoding turns any non-ASCII character into '?', so only ASCII text survives a
        ' round trip through SimpleDecrypt.
        Dim encryptedArray() As Byte = encryption.EncryptString(System.Text.Encoding.ASCII.GetBytes(str))
        Return encryptedArray
    End Function
    Public Shared Function SimpleDecrypt(ByVal str() As Byte) As String
        Dim encryption As Encryption = New Encryption
        Dim decryptedArray() As Byte = encryption.DecryptString(str)
        Dim i As Integer
        Dim arrayDecrypt() As Char = System.Text.Encoding.ASCII.GetString(decryptedArray).ToCharArray
        Dim decryptedString As String = ""
        For i = 0 To arrayDecrypt.Length - 1
            ' Characters with code zero in the decrypted text are dropped; every other character
            ' is appended in order.
            If AscW(arrayDecrypt(i)) <> 0 Then
                decryptedString = decryptedString & arrayDecrypt(i).ToString
            End If
        Next


        Return decryptedString
    End Function

#End Region

    ''' <summary>
    ''' Returns the existing column, or adds a new one with the default DataColumn type, String.
    ''' Calling it again with the same name never adds a duplicate.
    ''' </summary>
    Private Function AddColumnIfNotExists(ByVal targetTable As DataTable, ByVal columnName As String) As DataColumn
        Dim rowColumn As DataColumn = Nothing
        ' The column is added, if it doesn't exist
        If Not targetTable.Columns.Contains(columnName) Then
            Dim newColumn As New System.Data.DataColumn

            newColumn.ColumnName = columnName

            rowColumn = newColumn
            targetTable.Columns.Add(rowColumn)
        Else
            rowColumn = targetTable.Columns(columnName)
        End If

        Return rowColumn
    End Function

    ''' <summary>
    ''' Ensures the "Channels" table and the six columns that AddChannelToXML writes. Columns
    ''' already present are kept, along with any others the file defines.
    ''' </summary>
    Private Function CreateChannelDataTable(ByVal channelSet As DataSet) As DataTable
        Dim channelsTable As DataTable = Nothing

        ' Channel list table is added, if a list doesn't exist
        If Not channelSet.Tables.Contains("Channels") Then
            channelSet.Tables.Add("Channels")
        End If

        channelsTable = channelSet.Tables("Channels")

        AddColumnIfNotExists(channelsTable, "Title")
        AddColumnIfNotExists(channelsTable, "URL")
        AddColumnIfNotExists(channelsTable, "Description")
        AddColumnIfNotExists(channelsTable, "HomePageURL")
        AddColumnIfNotExists(channelsTable, "CopyrightNotice")
        AddColumnIfNotExists(channelsTable, "Publisher")

        Return channelsTable
    End Function

#Region "TreeView object retrieval"

    ''' <summary>
    ''' Gets a list of selected channels and episodes
    ''' </summary>
    Private Shared Function GetPodcastContentList(ByVal tree As TreeViewMS.TreeViewMS) As List(Of IPodcastContent)
        ' Reads the multi-selection of the left tree. A selected channel contributes itself and
        ' every child that implements IEpisodeInfo; placeholder nodes are skipped. A selected
        ' episode contributes only itself. The Contains checks keep the same object from being
        ' added twice when a channel and one of its episodes are both selected, in either order.
        Dim contentList As New List(Of IPodcastContent)

        For Each node As TreeNode In tree.SelectedNodes
            ' A channel was selected
            If TypeOf node Is IChannelInfo Then
                Dim channelInfo As IChannelInfo = node

                If Not contentList.Contains(channelInfo) Then
                    contentList.Add(channelInfo)

                    ' Then add its episodes
                    For Each episodeNode As TreeNode In node.Nodes
                        If TypeOf episodeNode Is IEpisodeInfo Then
                            Dim episodeInfo As IEpisodeInfo = episodeNode

                            If Not contentList.Contains(episodeInfo) Then
                                contentList.Add(episodeInfo)
                            End If
                        End If
                    Next
                End If ' If Not contentList.Contains(channelInfo)

                ' An episode was selected
            ElseIf TypeOf node Is IEpisodeInfo Then
                Dim episodeInfo As IEpisodeInfo = node

                If Not contentList.Contains(episodeInfo) Then
                    contentList.Add(episodeInfo)
                End If ' If Not contentList.Contains(episodeInfo)
            End If ' If TypeOf node Is IChannelInfo
        Next

        Return contentList
    End Function

    Private Shared Function GetSelectedCategory(ByVal tree As TreeView) As ICategoryInfo
        ' Returns Nothing when nothing is selected or the selected node does not implement
        ' ICategoryInfo. Callers treat that as no destination.
        If tree.SelectedNode IsNot Nothing AndAlso TypeOf tree.SelectedNode Is ICategoryInfo Then
            Return tree.SelectedNode
        End If

        Return Nothing
    End Function

    Private Shared Function GetSelectedChannel(ByVal tree As TreeView) As IChannelInfo
        ' Same rule for IChannelInfo; folders, episodes and placeholder nodes give Nothing.
        If tree.SelectedNode IsNot Nothing AndAlso TypeOf tree.SelectedNode Is IChannelInfo Then
            Return tree.SelectedNode
        End If

        Return Nothing
    End Function

#End Region
End Class
