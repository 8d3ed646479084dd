' Lesson editing form with three panes. The left tree shows the content library from CV_Categories
' and CV_Videos. The middle list shows the parts and resources of the picked library item. The
' right tree holds the lesson being built, and items reach it by drag and drop. Each node's image
' index doubles as its content kind: buildLessonXml turns these indexes into the Type codes 1 to 6
' that LoadLessonDetails later filters CV_LessonContent by, so both must stay in step. Saving
' round-trips the lesson through a temporary XML file, then writes CV_Lessons and
' CV_LessonContent.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports ElvaRia.Components.Configuration
Imports System.Data.OleDb

Public Class LessonDetails

    Dim appPath As String = System.Windows.Forms.Application.StartupPath + "\"
    ''' <summary>
    ''' Set True only after a successful save and False on cancel. Callers read it through
    ''' LessonDetailsChanged once the form has closed.
    ''' </summary>
    Private lessonChanged As Boolean
    ''' <summary>
    ''' Both hint labels are created once and reused. They are added as child controls of the list
    ''' and of the lesson tree, and are shown or hidden rather than removed.
    ''' </summary>
    Private videoInstructionLabel As New System.Windows.Forms.Label
    Private lessonInstructionLabel As New System.Windows.Forms.Label
    ''' <summary>
    ''' Set only by the Integer constructor, so it stays 0 when an existing lesson is edited.
    ''' OK_Click writes it into a new CV_Lessons row and uses it to look up the lesson's permission
    ''' value.
    ''' </summary>
    Private categoryID As Integer

    Public Property LessonDetailsChanged() As Boolean
        Get
            Return lessonChanged
        End Get
        Set(ByVal value As Boolean)
            lessonChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Edit path. LoadLessonDetails fills the fields and the lesson tree before the Load event
    ''' runs, so DisplayVideoLibraryTreeview later finds a non-empty tree and adds no "My Lesson"
    ''' root. The id is joined straight into the SQL text, so it must be a LessonID written as a
    ''' number.
    ''' </summary>
    Public Sub New(ByVal id As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        LoadLessonDetails(id)

    End Sub

    ''' <summary>
    ''' New-lesson path. Only the category is kept, and the lesson tree stays empty until the Load
    ''' event adds a "My Lesson" root whose Tag is Nothing. OK_Click takes that Nothing Tag to mean
    ''' INSERT rather than UPDATE.
    ''' </summary>
    Public Sub New(ByVal categoryID As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.categoryID = categoryID

    End Sub

    ''' <summary>
    ''' The library is built first, and the video hint follows because the contents list starts out
    ''' empty.
    ''' </summary>
    Private Sub LessonMGT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DisplayVideoLibraryTreeview()
        AddVideoInstructionLabel()

    End Sub

    Private Sub AddVideoInstructionLabel()

        ' The hint only appears over an empty list. It is placed at (20,20) inside the list view's
        ' own client area, so it covers no other control.
        If videoContentsListView.Items.Count = 0 Then
            videoInstructionLabel.Visible = True
            videoInstructionLabel.Text = " Select a video from the left to display its contents."
            videoInstructionLabel.Location = New Point(20, 20)
            videoInstructionLabel.Width = 400
            videoContentsListView.Controls.Add(videoInstructionLabel)
        End If

    End Sub

    Private Sub AddLessonInstructionLabel()

        ' GetNodeCount(True) counts nodes at every depth, so a count of 1 means only the lesson
        ' root exists. Any folder or item in the lesson keeps this hint hidden.
        If lessonContentsTreeView.GetNodeCount(True) <= 1 Then
            lessonInstructionLabel.Visible = True
            lessonInstructionLabel.Text = " Click and drag the video contents to here to add to this lesson."
            lessonInstructionLabel.Location = New Point(20, 50)
            lessonInstructionLabel.Width = 400
            lessonInstructionLabel.BackColor = System.Drawing.Color.White
            lessonContentsTreeView.Controls.Add(lessonInstructionLabel)
        End If

    End Sub

    Private Sub RemoveVideoInstructionLabel()

        videoInstructionLabel.Visible = False

    End Sub

    Private Sub RemoveLessonInstructionLabel()

        lessonInstructionLabel.Visible = False

    End Sub

    ''' <summary>
    ''' Loads every category and every video in two queries into one DataSet, then builds the whole
    ''' library tree in memory through addObjectSubNodes, starting from ParentID 0. No further
    ''' database calls are made while nodes are created. Any exception shows a message and closes
    ''' the form.
    ''' </summary>
    Public Sub DisplayVideoLibraryTreeview()

        Dim ElvaRiaConnection As OleDbConnection
        Dim Database As Database
        Dim SQLCommand As OleDbCommand
        Dim SQLDataAdapter As OleDbDataAdapter
        Dim UserSelectCommand As String
        Dim ObjectSelectCommand As String
        Dim UserDataSet As DataSet
        Dim ObjectSQLCommand As OleDbCommand
        Dim ObjectSQLDataAdapter As OleDbDataAdapter
        Dim videoRootNode

        Try

            Database = New Database
            ElvaRiaConnection = Database.GetConnection

            ' The Open and Close only probe whether the database can be reached. A failure shows a
            ' message, but the method carries on. OleDbDataAdapter.Fill opens a closed connection
            ' itself and closes it again afterwards, so the queries below do not need the
            ' connection left open.
            Try
                ElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                ElvaRiaConnection.Close()
            End Try

            'populate the CV_Categories dataset
            UserSelectCommand = "SELECT * from CV_Categories ORDER BY CategoryTitle;"
            SQLCommand = New OleDbCommand(UserSelectCommand, ElvaRiaConnection)
            SQLCommand.CommandTimeout = 30
            SQLDataAdapter = New OleDbDataAdapter
            SQLDataAdapter.SelectCommand = SQLCommand
            ' One DataSet holds both tables under the names "Categories" and "Videos".
            ' addObjectSubNodes looks them up by exactly those names, so renaming either here
            ' breaks the tree build.
            UserDataSet = New DataSet
            SQLDataAdapter.Fill(UserDataSet, "Categories")
            'retrieve the videos in the category
            ObjectSelectCommand = "SELECT * from CV_Videos ORDER BY ObjectTypeID, VideoTitle;"
            ObjectSQLCommand = New OleDbCommand(ObjectSelectCommand, ElvaRiaConnection)
            ObjectSQLCommand.CommandTimeout = 30
            ObjectSQLDataAdapter = New OleDbDataAdapter
            ObjectSQLDataAdapter.SelectCommand = ObjectSQLCommand
            ObjectSQLDataAdapter.Fill(UserDataSet, "Videos")

            ' BeginUpdate stops the tree redrawing for every added node until EndUpdate. Clearing
            ' first lets the library be rebuilt by calling this method again.
            libraryTreeView.BeginUpdate()
            libraryTreeView.Nodes.Clear()

            'add a root node to the treeview
            videoRootNode = New System.Windows.Forms.TreeNode
            With videoRootNode
                .text = "My Library"
                ' Tag 0 matches the ParentID 0 handed to addObjectSubNodes. Image index 2 is left
                ' alone by BeforeExpand and BeforeCollapse, and it is not one of the five kinds
                ' LibraryOnClick loads, so selecting the root falls to the branch that shows the
                ' video hint.
                .tag = 0
                .imageindex = 2
                .selectedimageindex = 2
            End With

            'call method to retrieve recursively the subnodes of the subtopic selected
            libraryTreeView.Nodes.Add(videoRootNode)
            ' Fills the whole hierarchy below the root before EndUpdate. Categories come before
            ' videos at each level.
            Call addObjectSubNodes(videoRootNode, 0, UserDataSet)
            ' TopNode is the root just added, so only the first level of categories opens at
            ' startup.
            libraryTreeView.TopNode.Expand()
            libraryTreeView.EndUpdate()

            ' True only for a new lesson, because LoadLessonDetails has already added a root when
            ' editing. The root added here has Tag Nothing, which OK_Click reads as the signal to
            ' insert a new lesson.
            If lessonContentsTreeView.GetNodeCount(True) = 0 Then
                lessonContentsTreeView.Nodes.Add("My Lesson")
            End If

        Catch myexception As Exception

            MsgBox("An error has occurred whilst displaying ElvaRia content.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            ' Closing from the Load handler means the form never shows when the library cannot be
            ' listed.
            Me.Close()

        Finally

            ' The check keeps Finally from failing when the exception came before the connection
            ' was assigned.
            If Not ElvaRiaConnection Is Nothing Then
                ElvaRiaConnection.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Adds to catParentNode every category whose ParentID equals ParentID, each followed by its
    ''' own subtree through recursion. It then adds the videos whose CategoryID equals ParentID.
    ''' Parameters are late bound under Option Strict Off. catds must hold the "Categories" and
    ''' "Videos" tables filled by DisplayVideoLibraryTreeview. The recursion ends at categories that
    ''' have no child rows.
    ''' </summary>
    Sub addObjectSubNodes(ByVal catParentNode, ByVal ParentID, ByVal catds)

        Dim newdatarow As DataRow
        Dim newtableselection() As DataRow
        Dim newselectstring As String
        Dim videodatarow As DataRow
        Dim videotableselect() As DataRow
        Dim videoselectstring As String
        Dim newObjectNode

        ' The filter is built as text. For example, ParentID 7 gives ParentID='7', and
        ' DataTable.Select then compares that literal against the column.
        newselectstring = "ParentID='" & ParentID & "'"

        newtableselection = CType(catds.Tables("Categories"), DataTable).Select(newselectstring)

        For Each newdatarow In newtableselection
            newObjectNode = New System.Windows.Forms.TreeNode
            With newObjectNode
                .text = newdatarow("CategoryTitle")
                ' The Tag keeps the category ID. The recursive call below uses that ID as the
                ' parent of the next level.
                .tag = newdatarow("ID")
                .imageindex = 0
                .selectedimageindex = 0
            End With

            catParentNode.Nodes.Add(newObjectNode)
            Call addObjectSubNodes(newObjectNode, newdatarow("ID"), catds)
        Next

        ' Videos attach to the category whose ID is ParentID. For the top call this is 0, so
        ' videos with CategoryID 0 sit directly under "My Library".
        videoselectstring = "CategoryID='" & ParentID & "'"
        videotableselect = CType(catds.Tables("Videos"), DataTable).Select(videoselectstring)

        For Each videodatarow In videotableselect

            Dim videoNode As Object = New System.Windows.Forms.TreeNode
            With videoNode
                .text = videodatarow("VideoTitle")
                .tag = videodatarow("ID")

                ' ObjectTypeID values 1, 3, 4, 5 and 6 get the image index of the same number.
                ' LibraryOnClick branches on these indexes and findExistingFolder accepts the same
                ' set, so a new kind needs an index here and a branch in both places.
                If videodatarow("ObjectTypeID").ToString = "1" Then
                    .imageindex = 1
                    .selectedimageindex = 1
                ElseIf videodatarow("ObjectTypeID").ToString = "3" Then
                    .imageindex = 3
                    .selectedimageindex = 3
                ElseIf videodatarow("ObjectTypeID").ToString = "4" Then
                    .imageindex = 4
                    .selectedimageindex = 4
                ElseIf videodatarow("ObjectTypeID").ToString = "5" Then
                    .imageindex = 5
                    .selectedimageindex = 5
                ElseIf videodatarow("ObjectTypeID").ToString = "6" Then
                    .imageindex = 6
                    .selectedimageindex = 6
                End If
            End With

            ' Type 1 nodes are always added. The other kinds depend on support flags that are not
            ' declared in this class, and type 6 is governed by supportAudio, the same flag as
            ' type 3. A node not added here is simply dropped and never appears in the library.
            Select Case videoNode.imageindex
                Case 1
                    catParentNode.Nodes.Add(videoNode)
                Case 3
                    If supportAudio = True Then
                        catParentNode.Nodes.Add(videoNode)
                    End If
                Case 4
                    If supportImageCollections = True Then
                        catParentNode.Nodes.Add(videoNode)
                    End If
                Case 5
                    If supportLearningObjects = True Then
                        catParentNode.Nodes.Add(videoNode)
                    End If
                Case 6
                    If supportAudio = True Then
                        catParentNode.Nodes.Add(videoNode)
                    End If
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Runs on every library selection and refills the contents list for the picked item. Each of
    ''' the five kinds follows the same steps: clear the list, query that kind's parts table by the
    ''' node's Tag, query CV_Resources for the same ID, list parts before resources, then toggle the
    ''' hints. Category nodes (index 0 or 7) and the root fall to the last branch.
    ''' </summary>
    Public Sub LibraryOnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles libraryTreeView.AfterSelect

        If e.Node.ImageIndex = 1 Then 'video icon

            videoContentsListView.Items.Clear()
            RemoveVideoInstructionLabel()
            videoContentsLabel.Text = "Video Contents"

            'open a connection to database
            Dim Database As New Database
            Dim ElvaRiaConnection As OleDbConnection
            ElvaRiaConnection = Database.GetConnection

            ' Same reachability probe as in DisplayVideoLibraryTreeview. The Fill calls below
            ' reopen the connection themselves, so a failure here does not stop them from being
            ' tried.
            Try
                ElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                ElvaRiaConnection.Close()
            End Try

            'get the pdf resources from the database
            Dim SQLCommand As OleDbCommand
            Dim SQLDataAdapter As OleDbDataAdapter
            Dim UserDataSet As DataSet
            Dim SelectCommand As String

            ' The Tag set by addObjectSubNodes is a CV_Videos ID, so it is joined into the query
            ' as a number. Ordering by ID lists the chapters in the order of their IDs.
            SelectCommand = "SELECT * from CV_VideoChapters WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            SQLCommand = New OleDbCommand(SelectCommand, ElvaRiaConnection)
            SQLCommand.CommandTimeout = 30
            SQLDataAdapter = New OleDbDataAdapter
            SQLDataAdapter.SelectCommand = SQLCommand
            UserDataSet = New DataSet
            ' Both result sets share one DataSet under separate names, so the two loops below can
            ' read them in turn.
            SQLDataAdapter.Fill(UserDataSet, "VideoChapters")
            'add the resources for this video to the collection
            SelectCommand = "SELECT * from CV_Resources WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            SQLCommand = New OleDbCommand(SelectCommand, ElvaRiaConnection)
            SQLCommand.CommandTimeout = 30
            SQLDataAdapter = New OleDbDataAdapter
            SQLDataAdapter.SelectCommand = SQLCommand
            SQLDataAdapter.Fill(UserDataSet, "Resources")

            Dim chapterDataTable As DataTable
            Dim chapterDataRow As DataRow
            Dim resourceDataTable As DataTable
            Dim resourceDataRow As DataRow
            Dim numOfItems As Integer

            chapterDataTable = UserDataSet.Tables("VideoChapters")
            ' numOfItems counts the items added so far. The list was cleared first, so while items
            ' append at the end, Items(numOfItems) is the item just added. Example: two chapters
            ' then one resource fill positions 0, 1 and 2, and the resource's icon is set through
            ' Items(2).
            numOfItems = 0

            'add the chapters icon and title in the video resources listview
            Try
                For Each chapterDataRow In chapterDataTable.Select
                    videoContentsListView.Items.Add(chapterDataRow("ChapterTitle").ToString)
                    ' The Tag is the row ID as text. DragDrop copies it to the lesson node, and
                    ' buildLessonXml saves it as ContentID.
                    videoContentsListView.Items(numOfItems).Tag = chapterDataRow("ID").ToString
                    ' Index 2 marks a video chapter. buildLessonXml turns index 2 into Type 1,
                    ' which LoadLessonDetails joins back to CV_VideoChapters.
                    videoContentsListView.Items(numOfItems).ImageIndex = 2
                    videoContentsListView.Items(numOfItems).StateImageIndex = 2
                    numOfItems = numOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            resourceDataTable = UserDataSet.Tables("Resources")

            Try
                For Each resourceDataRow In resourceDataTable.Select
                    videoContentsListView.Items.Add(resourceDataRow("ResourceTitle").ToString)
                    videoContentsListView.Items(numOfItems).Tag = resourceDataRow("ID").ToString
                    ' Resource icons come from the Filename value. getResourceImageIndex returns
                    ' only 3 to 10, which is the range buildLessonXml saves as Type 2.
                    Dim imageIndex As Integer = getResourceImageIndex(resourceDataRow("Filename").ToString)
                    videoContentsListView.Items(numOfItems).ImageIndex = imageIndex
                    videoContentsListView.Items(numOfItems).StateImageIndex = imageIndex
                    numOfItems = numOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            ' With content listed, the video hint goes and the lesson hint appears if the lesson
            ' is still empty. With nothing listed, the lesson hint is hidden.
            If numOfItems > 0 Then
                RemoveVideoInstructionLabel()
                AddLessonInstructionLabel()
            Else
                RemoveLessonInstructionLabel()
            End If

        ElseIf e.Node.ImageIndex = 3 Then  ' audio icon

            ' Audio branch. Parts come from CV_AudioChapters keyed by AudioID and are listed with
            ' index 11, which buildLessonXml saves as Type 3. The DataSet table keeps the name
            ' "VideoChapters" only as a local label.
            videoContentsListView.Items.Clear()
            RemoveVideoInstructionLabel()
            videoContentsLabel.Text = "Audio Contents"

            'open a connection to database

            Dim AudioDatabase As New Database
            Dim AudioElvaRiaConnection As OleDbConnection
            AudioElvaRiaConnection = AudioDatabase.GetConnection

            Try
                AudioElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                AudioElvaRiaConnection.Close()
            End Try

            'get the pdf resources from the database

            Dim AudioSQLCommand As OleDbCommand
            Dim AudioSQLDataAdapter As OleDbDataAdapter
            Dim AudioUserDataSet As DataSet
            Dim SelectCommand2 As String

            SelectCommand2 = "SELECT * from CV_AudioChapters WHERE AudioID =" & e.Node.Tag & " ORDER BY ID;"
            AudioSQLCommand = New OleDbCommand(SelectCommand2, AudioElvaRiaConnection)
            AudioSQLCommand.CommandTimeout = 30
            AudioSQLDataAdapter = New OleDbDataAdapter
            AudioSQLDataAdapter.SelectCommand = AudioSQLCommand
            AudioUserDataSet = New DataSet
            AudioSQLDataAdapter.Fill(AudioUserDataSet, "VideoChapters")

            'add the resources for this video to the collection
            SelectCommand2 = "SELECT * from CV_Resources WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            AudioSQLCommand = New OleDbCommand(SelectCommand2, AudioElvaRiaConnection)
            AudioSQLCommand.CommandTimeout = 30
            AudioSQLDataAdapter = New OleDbDataAdapter
            AudioSQLDataAdapter.SelectCommand = AudioSQLCommand
            AudioSQLDataAdapter.Fill(AudioUserDataSet, "Resources")

            Dim AudioChapterDataTable As DataTable
            Dim AudioChapterDataRow As DataRow
            Dim AudioResourceDataTable As DataTable
            Dim AudioResourceDataRow As DataRow
            Dim AudioNumOfItems As Integer

            AudioChapterDataTable = AudioUserDataSet.Tables("VideoChapters")
            AudioNumOfItems = 0

            'add the chapters icon and title in the video resources listview
            Try
                For Each AudioChapterDataRow In AudioChapterDataTable.Select
                    videoContentsListView.Items.Add(AudioChapterDataRow("ChapterTitle").ToString)
                    videoContentsListView.Items(AudioNumOfItems).Tag = AudioChapterDataRow("ID").ToString
                    ' Index 11 must match the index LoadLessonDetails gives audio chapters, so
                    ' that DragDrop's duplicate check recognises a chapter already in a reloaded
                    ' lesson.
                    videoContentsListView.Items(AudioNumOfItems).ImageIndex = 11
                    videoContentsListView.Items(AudioNumOfItems).StateImageIndex = 11
                    AudioNumOfItems = AudioNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            AudioResourceDataTable = AudioUserDataSet.Tables("Resources")

            Try
                For Each AudioResourceDataRow In AudioResourceDataTable.Select
                    videoContentsListView.Items.Add(AudioResourceDataRow("ResourceTitle").ToString)
                    videoContentsListView.Items(AudioNumOfItems).Tag = AudioResourceDataRow("ID").ToString
                    Dim imageIndex As Integer = getResourceImageIndex(AudioResourceDataRow("Filename").ToString)
                    videoContentsListView.Items(AudioNumOfItems).ImageIndex = imageIndex
                    videoContentsListView.Items(AudioNumOfItems).StateImageIndex = imageIndex
                    AudioNumOfItems = AudioNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            If AudioNumOfItems > 0 Then
                RemoveVideoInstructionLabel()
                AddLessonInstructionLabel()
            Else
                RemoveLessonInstructionLabel()
            End If

        ElseIf e.Node.ImageIndex = 4 Then  ' image collection icon

            ' Image collection branch. Parts are rows of CV_ImageFiles keyed by ImageID, titled
            ' from ImageTitle and listed with index 12, which is saved as Type 4.
            videoContentsListView.Items.Clear()
            RemoveVideoInstructionLabel()
            videoContentsLabel.Text = "Image Collection Contents"

            'open a connection to database

            Dim ImageDatabase As New Database
            Dim ImageElvaRiaConnection As OleDbConnection
            ImageElvaRiaConnection = ImageDatabase.GetConnection

            Try
                ImageElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                ImageElvaRiaConnection.Close()
            End Try

            'get the pdf resources from the database

            Dim ImageSQLCommand As OleDbCommand
            Dim ImageSQLDataAdapter As OleDbDataAdapter
            Dim ImageUserDataSet As DataSet
            Dim SelectCommand3 As String

            SelectCommand3 = "SELECT * from CV_ImageFiles WHERE ImageID =" & e.Node.Tag & " ORDER BY ID;"
            ImageSQLCommand = New OleDbCommand(SelectCommand3, ImageElvaRiaConnection)
            ImageSQLCommand.CommandTimeout = 30
            ImageSQLDataAdapter = New OleDbDataAdapter
            ImageSQLDataAdapter.SelectCommand = ImageSQLCommand
            ImageUserDataSet = New DataSet
            ImageSQLDataAdapter.Fill(ImageUserDataSet, "VideoChapters")

            'add the resources for this video to the collection
            SelectCommand3 = "SELECT * from CV_Resources WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            ImageSQLCommand = New OleDbCommand(SelectCommand3, ImageElvaRiaConnection)
            ImageSQLCommand.CommandTimeout = 30
            ImageSQLDataAdapter = New OleDbDataAdapter
            ImageSQLDataAdapter.SelectCommand = ImageSQLCommand
            ImageSQLDataAdapter.Fill(ImageUserDataSet, "Resources")

            Dim ImageDataTable As DataTable
            Dim ImageDataRow As DataRow
            Dim ImageResourceDataTable As DataTable
            Dim ImageResourceDataRow As DataRow
            Dim ImageNumOfItems As Integer

            ImageDataTable = ImageUserDataSet.Tables("VideoChapters")
            ImageNumOfItems = 0

            'add the chapters icon and title in the video resources listview
            Try
                For Each ImageDataRow In ImageDataTable.Select
                    videoContentsListView.Items.Add(ImageDataRow("ImageTitle").ToString)
                    videoContentsListView.Items(ImageNumOfItems).Tag = ImageDataRow("ID").ToString
                    ' Index 12 is what buildLessonXml maps to Type 4 and what LoadLessonDetails
                    ' gives image files on reload.
                    videoContentsListView.Items(ImageNumOfItems).ImageIndex = 12
                    videoContentsListView.Items(ImageNumOfItems).StateImageIndex = 12
                    ImageNumOfItems = ImageNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            ImageResourceDataTable = ImageUserDataSet.Tables("Resources")

            Try
                For Each ImageResourceDataRow In ImageResourceDataTable.Select
                    videoContentsListView.Items.Add(ImageResourceDataRow("ResourceTitle").ToString)
                    videoContentsListView.Items(ImageNumOfItems).Tag = ImageResourceDataRow("ID").ToString
                    Dim imageIndex As Integer = getResourceImageIndex(ImageResourceDataRow("Filename").ToString)
                    videoContentsListView.Items(ImageNumOfItems).ImageIndex = imageIndex
                    videoContentsListView.Items(ImageNumOfItems).StateImageIndex = imageIndex
                    ImageNumOfItems = ImageNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            If ImageNumOfItems > 0 Then
                RemoveVideoInstructionLabel()
                AddLessonInstructionLabel()
            Else
                RemoveLessonInstructionLabel()
            End If

        ElseIf e.Node.ImageIndex = 5 Then  ' learning object icon

            ' Learning object branch. Parts are rows of CV_LearningObjectFiles keyed by
            ' LearningObjectID. No title column is read, so every part shows the fixed text
            ' "Learning Object". Index 13 is saved as Type 5.
            videoContentsListView.Items.Clear()
            RemoveVideoInstructionLabel()
            videoContentsLabel.Text = "Learning Object Contents"

            'open a connection to database

            Dim LODatabase As New Database
            Dim LOElvaRiaConnection As OleDbConnection
            LOElvaRiaConnection = LODatabase.GetConnection

            Try
                LOElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                LOElvaRiaConnection.Close()
            End Try

            'get the pdf resources from the database

            Dim LOSQLCommand As OleDbCommand
            Dim LOSQLDataAdapter As OleDbDataAdapter
            Dim LOUserDataSet As DataSet
            Dim SelectCommand4 As String

            SelectCommand4 = "SELECT * from CV_LearningObjectFiles WHERE LearningObjectID =" & e.Node.Tag & " ORDER BY ID;"
            LOSQLCommand = New OleDbCommand(SelectCommand4, LOElvaRiaConnection)
            LOSQLCommand.CommandTimeout = 30
            LOSQLDataAdapter = New OleDbDataAdapter
            LOSQLDataAdapter.SelectCommand = LOSQLCommand
            LOUserDataSet = New DataSet
            LOSQLDataAdapter.Fill(LOUserDataSet, "VideoChapters")

            'add the resources for this video to the collection
            SelectCommand4 = "SELECT * from CV_Resources WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            LOSQLCommand = New OleDbCommand(SelectCommand4, LOElvaRiaConnection)
            LOSQLCommand.CommandTimeout = 30
            LOSQLDataAdapter = New OleDbDataAdapter
            LOSQLDataAdapter.SelectCommand = LOSQLCommand
            LOSQLDataAdapter.Fill(LOUserDataSet, "Resources")

            Dim LODataTable As DataTable
            Dim LODataRow As DataRow
            Dim LOResourceDataTable As DataTable
            Dim LOResourceDataRow As DataRow
            Dim LONumOfItems As Integer

            LODataTable = LOUserDataSet.Tables("VideoChapters")
            LONumOfItems = 0

            'add the chapters icon and title in the video resources listview
            Try
                For Each LODataRow In LODataTable.Select
                    videoContentsListView.Items.Add("Learning Object")
                    videoContentsListView.Items(LONumOfItems).Tag = LODataRow("ID").ToString
                    videoContentsListView.Items(LONumOfItems).ImageIndex = 13
                    videoContentsListView.Items(LONumOfItems).StateImageIndex = 13
                    LONumOfItems = LONumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            LOResourceDataTable = LOUserDataSet.Tables("Resources")

            Try
                For Each LOResourceDataRow In LOResourceDataTable.Select
                    videoContentsListView.Items.Add(LOResourceDataRow("ResourceTitle").ToString)
                    videoContentsListView.Items(LONumOfItems).Tag = LOResourceDataRow("ID").ToString
                    Dim imageIndex As Integer = getResourceImageIndex(LOResourceDataRow("Filename").ToString)
                    videoContentsListView.Items(LONumOfItems).ImageIndex = imageIndex
                    videoContentsListView.Items(LONumOfItems).StateImageIndex = imageIndex
                    LONumOfItems = LONumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            If LONumOfItems > 0 Then
                RemoveVideoInstructionLabel()
                AddLessonInstructionLabel()
            Else
                RemoveLessonInstructionLabel()
            End If

        ElseIf e.Node.ImageIndex = 6 Then  ' podcast icon

            ' Podcast branch. Parts are rows of CV_PodcastEpisodes keyed by VideoID, titled from
            ' Title and listed with index 14, which is saved as Type 6.
            videoContentsListView.Items.Clear()
            RemoveVideoInstructionLabel()
            videoContentsLabel.Text = "Podcast Contents"

            'open a connection to database
            Dim PodcastDatabase As New Database
            Dim PodcastElvaRiaConnection As OleDbConnection
            PodcastElvaRiaConnection = PodcastDatabase.GetConnection

            Try
                PodcastElvaRiaConnection.Open()
            Catch myexception As Exception
                MsgBox("Cannot open a connection to ElvaRia database", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
            Finally
                PodcastElvaRiaConnection.Close()
            End Try

            'get the pdf resources from the database
            Dim PodcastSQLCommand As OleDbCommand
            Dim PodcastSQLDataAdapter As OleDbDataAdapter
            Dim PodcastUserDataSet As DataSet
            Dim SelectCommand5 As String

            SelectCommand5 = "SELECT * from CV_PodcastEpisodes WHERE VideoID =" & e.Node.Tag & " ORDER BY ID;"
            PodcastSQLCommand = New OleDbCommand(SelectCommand5, PodcastElvaRiaConnection)
            PodcastSQLCommand.CommandTimeout = 30
            PodcastSQLDataAdapter = New OleDbDataAdapter
            PodcastSQLDataAdapter.SelectCommand = PodcastSQLCommand
            PodcastUserDataSet = New DataSet
            PodcastSQLDataAdapter.Fill(PodcastUserDataSet, "VideoChapters")
            'add the resources for this video to the collection
            SelectCommand5 = "SELECT * from CV_Resources WHERE VideoId =" & e.Node.Tag & " ORDER BY ID;"
            PodcastSQLCommand = New OleDbCommand(SelectCommand5, PodcastElvaRiaConnection)
            PodcastSQLCommand.CommandTimeout = 30
            PodcastSQLDataAdapter = New OleDbDataAdapter
            PodcastSQLDataAdapter.SelectCommand = PodcastSQLCommand
            PodcastSQLDataAdapter.Fill(PodcastUserDataSet, "Resources")

            Dim PodcastDataTable As DataTable
            Dim PodcastDataRow As DataRow
            Dim PodcastResourceDataTable As DataTable
            Dim PodcastResourceDataRow As DataRow
            Dim PodcastNumOfItems As Integer

            PodcastDataTable = PodcastUserDataSet.Tables("VideoChapters")
            PodcastNumOfItems = 0

            'add the chapters icon and title in the video resources listview
            Try
                For Each PodcastDataRow In PodcastDataTable.Select
                    videoContentsListView.Items.Add(PodcastDataRow("Title").ToString)
                    videoContentsListView.Items(PodcastNumOfItems).Tag = PodcastDataRow("ID").ToString
                    videoContentsListView.Items(PodcastNumOfItems).ImageIndex = 14
                    videoContentsListView.Items(PodcastNumOfItems).StateImageIndex = 14
                    PodcastNumOfItems = PodcastNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            PodcastResourceDataTable = PodcastUserDataSet.Tables("Resources")

            Try
                For Each PodcastResourceDataRow In PodcastResourceDataTable.Select
                    videoContentsListView.Items.Add(PodcastResourceDataRow("ResourceTitle").ToString)
                    videoContentsListView.Items(PodcastNumOfItems).Tag = PodcastResourceDataRow("ID").ToString
                    Dim imageIndex As Integer = getResourceImageIndex(PodcastResourceDataRow("Filename").ToString)
                    videoContentsListView.Items(PodcastNumOfItems).ImageIndex = imageIndex
                    videoContentsListView.Items(PodcastNumOfItems).StateImageIndex = imageIndex
                    PodcastNumOfItems = PodcastNumOfItems + 1
                Next
            Catch myexception As Exception
                'no item in collection
            End Try

            If PodcastNumOfItems > 0 Then
                RemoveVideoInstructionLabel()
                AddLessonInstructionLabel()
            Else
                RemoveLessonInstructionLabel()
            End If

        Else

            ' Any other node, such as the root or a category, empties the list, shows the video
            ' hint and hides the lesson hint.
            videoContentsListView.Items.Clear()
            AddVideoInstructionLabel()
            RemoveLessonInstructionLabel()

        End If

    End Sub

    ''' <summary>
    ''' Maps a file value to a resource icon index by exact, case-insensitive comparison with an
    ''' extension. ".pdf" gives 3, ".doc"/".docx" 4, ".xls"/".xlsx" 5, ".ppt"/".pptx" 6, ".exe" 7,
    ''' ".swf" 8 and ".txt" 9. Anything else gives 10, including a full name such as "notes.pdf" or
    ''' the empty text of a null field. Every result lies in the 3 to 10 range buildLessonXml treats
    ''' as Type 2.
    ''' </summary>
    Private Function getResourceImageIndex(ByVal str As String) As Integer

        str = str.ToLower
        Dim index As Integer

        If str = ".pdf" Then
            index = 3
        ElseIf str = ".doc" Then
            index = 4
        ElseIf str = ".docx" Then
            index = 4
        ElseIf str = ".xls" Then
            index = 5
        ElseIf str = ".xlsx" Then
            index = 5
        ElseIf str = ".ppt" Then
            index = 6
        ElseIf str = ".pptx" Then
            index = 6
        ElseIf str = ".exe" Then
            index = 7
        ElseIf str = ".swf" Then
            index = 8
        ElseIf str = ".txt" Then
            index = 9
        Else
            index = 10
        End If

        Return index

    End Function

    ''' <summary>
    ''' Saves the lesson in this order. First it checks the four fields. It copies the header into
    ''' LessonTable and the tree into ResourceTable, then writes both to an XML file in the ElvaRia
    ''' temp folder and reads them back. It then inserts or updates the CV_Lessons row, works out
    ''' the lesson ID, replaces the lesson's CV_LessonContent rows and deletes the XML file. The
    ''' file is also deleted when the CV_Lessons write fails.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveLessonButton.Click

        Dim FileDataset As New DataSet
        Dim ResourceTable As New DataTable
        Dim LessonTable As New DataTable
        Dim DataRow As DataRow = LessonTable.NewRow

        ' A field holding only spaces counts as empty. On failure nothing is saved and the form
        ' stays open; only the password box is trimmed in place.
        If lessonTitleTextBox.Text.Trim = "" Or lessonOwnerTextBox.Text.Trim = "" Or lessonMessageTextBox.Text.Trim = "" Or lessonPasswordTextBox.Text.Trim = "" Then

            MsgBox("Please enter a value in all of the required fields:" + Chr(13) + Chr(13) + " - Lesson Title" + Chr(13) + " - Lesson Owner" + Chr(13) + " - Password" + Chr(13) + " - Lesson Message", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "ElvaRia Publisher")
            lessonPasswordTextBox.Text = lessonPasswordTextBox.Text.Trim

        Else

            ' Column positions matter. buildLessonXml writes ContentID at position 0 and Type at
            ' position 1, and the lesson row below is filled by position, with ID at 4.
            ResourceTable.Columns.Add("ContentID")
            ResourceTable.Columns.Add("Type")

            LessonTable.Columns.Add("Name")
            LessonTable.Columns.Add("Owner")
            LessonTable.Columns.Add("Message")
            LessonTable.Columns.Add("Password")

            ' The root's Tag is the LessonID only when the lesson came from LoadLessonDetails. A
            ' new lesson's "My Lesson" root has Tag Nothing, so no ID column is added and the save
            ' becomes an INSERT.
            If Not lessonContentsTreeView.Nodes(0).Tag Is Nothing Then
                LessonTable.Columns.Add("ID")
                DataRow(4) = lessonContentsTreeView.Nodes(0).Tag
            End If

            DataRow(0) = lessonTitleTextBox.Text
            DataRow(1) = lessonOwnerTextBox.Text
            DataRow(2) = lessonMessageTextBox.Text
            ' The password is stored trimmed, while the title, owner and message keep any
            ' surrounding spaces.
            DataRow(3) = lessonPasswordTextBox.Text.Trim

            LessonTable.Rows.Add(DataRow)

            'Read the lesson contents tree node into a dataset
            buildLessonXml(lessonContentsTreeView.Nodes(0), ResourceTable, 0)

            ' A lesson tree holding only folders produces no rows, because buildLessonXml emits
            ' rows only for item nodes.
            If ResourceTable.Rows.Count = 0 Then

                MsgBox("Please add material to the lesson contents", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "ElvaRia Publisher")

                If Not (FileDataset Is Nothing) Then
                    FileDataset.Dispose()
                End If

            Else

                'add tables to dataset
                FileDataset.Tables.Add(ResourceTable)
                FileDataset.Tables.Add(LessonTable)
                ' These names are the ones looked up after ReadXml: "LessonContents" holds the
                ' items and "LessonDetails" holds the header.
                FileDataset.Tables(0).TableName = "LessonContents"
                FileDataset.Tables(1).TableName = "LessonDetails"

                Try
                    ' CreateDirectory does nothing when the folder already exists. A failure ends
                    ' the save before any database change.
                    Directory.CreateDirectory(Path.GetTempPath + "ElvaRia" + "\")
                Catch myexception As Exception
                    MsgBox("Could not create a ElvaRia folder in the user's TEMP directory.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
                    Return
                End Try

                'generate a random number for the file name
                Dim RandomNumber As Integer
                Dim FileNumber As String
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so the number runs from 1
                ' to 1000000. For example, Rnd 0.25 gives Int(250000 + 1) = 250001 and the file
                ' 250001.xml. Randomize seeds Rnd from the system timer.
                RandomNumber = Int((1000000 * Rnd()) + 1)
                FileNumber = RandomNumber.ToString

                'write data to Xml
                FileDataset.WriteXml(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml")
                ' After WriteXml the DataSet is dropped and the file is read back. Reading without
                ' a schema gives text columns, which is the form the queries below concatenate.
                FileDataset.Dispose()

                'Read lesson details Xml
                FileDataset = New DataSet
                FileDataset.ReadXml(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml")
                ' ResourceTable temporarily holds the header table here. It is set back to the
                ' contents table before the insert loop.
                ResourceTable = FileDataset.Tables("LessonDetails")
                DataRow = ResourceTable.Rows(0)

                Dim lessonID As String

                ' A missing ID column throws, and the exception is ignored. lessonID then stays
                ' Nothing, which selects the INSERT path below.
                Try
                    If Not lessonContentsTreeView.Nodes(0).Tag Is Nothing Then
                        lessonID = DataRow("ID")
                    End If
                Catch e2 As Exception
                    'ignore
                End Try

                'retrieve data into view areas of the library GUI
                Dim Myconnectionstring As OleDbConnection
                Dim query As String
                Dim sqlcommand As OleDbCommand
                Dim myDatabase As New Database
                Dim permissionValue As Integer

                Myconnectionstring = myDatabase.GetConnection

                If Not lessonID Is Nothing Then

                    ' UPDATE keeps the stored CategoryID and PermissionValue and rewrites the
                    ' date. Single quotes are doubled, so "it's" becomes "it''s" in the SQL. The
                    ' date is day/month/year without padding: day 5 of month 3 is written as 5/3/
                    ' followed by the year.
                    query = "UPDATE CV_Lessons SET Name='" & Replace(DataRow("Name").ToString, "'", "''") & "', DateCreated='" & Date.Today.Day & "/" & Date.Today.Month & "/" & Date.Today.Year & "', Owner='" & Replace(DataRow("Owner").ToString, "'", "''") & "', IPAddress=' ', Message='" & Replace(DataRow("Message").ToString, "'", "''") & "', [Password]='" & Replace(DataRow("Password").ToString, "'", "''") & "' WHERE LessonID = " & lessonID & ";"

                Else

                    ' This INSERT without PermissionValue is the fallback that remains when the
                    ' permission lookup below throws.
                    query = "INSERT INTO CV_Lessons (Name, Owner, DateCreated, IPAddress, Message, [Password], CategoryID) VALUES ('" & Replace(DataRow("Name").ToString, "'", "''") & "','" & Replace(DataRow("Owner").ToString, "'", "''") & "','" & Date.Today.Day & "/" & Date.Today.Month & "/" & Date.Today.Year & "','','" & Replace(DataRow("Message").ToString, "'", "''") & "','" & Replace(DataRow("Password").ToString, "'", "''") & "', " & categoryID & ");"

                    'get the permission value of the lessonCategory
                    Try
                        ' Under Option Strict Off, the Integer is compared with "0" by conversion,
                        ' so this is the test categoryID = 0. For category 0, the permission is
                        ' the bitwise OR of PermissionValue over all top-level lesson categories
                        ' and all lessons already in category 0. For example, values 1, 4 and 5
                        ' combine to 5.
                        If (categoryID = "0") Then
                            Dim sqlcommand3 As OleDbCommand
                            Dim reader3 As OleDbDataReader
                            Dim command As String

                            command = "SELECT * FROM CV_LessonCategories WHERE ParentID=0"
                            sqlcommand3 = New OleDbCommand(command, Myconnectionstring)
                            Myconnectionstring.Open()
                            reader3 = sqlcommand3.ExecuteReader()

                            If reader3.HasRows Then
                                Do While reader3.Read
                                    ' CInt of a null field throws. The exception jumps to the
                                    ' Catch, so the fallback query without PermissionValue is
                                    ' kept.
                                    permissionValue = CInt(reader3("PermissionValue")) Or permissionValue
                                Loop
                            End If

                            reader3.Close()

                            Dim sqlcommand2 As OleDbCommand
                            Dim reader2 As OleDbDataReader
                            Dim command2 As String

                            command2 = "SELECT * FROM CV_Lessons WHERE CategoryID=0"
                            sqlcommand2 = New OleDbCommand(command2, Myconnectionstring)
                            reader2 = sqlcommand2.ExecuteReader()

                            If reader2.HasRows Then
                                Do While reader2.Read
                                    permissionValue = CInt(reader2("PermissionValue")) Or permissionValue
                                Loop
                            End If
                            reader2.Close()

                            Myconnectionstring.Close()
                        Else

                            Myconnectionstring.Open()

                            Dim sqlcommand2 As OleDbCommand
                            Dim command As String
                            Dim result As Object

                            ' For a real category, only that category's own PermissionValue is
                            ' used. ExecuteScalar returns Nothing when no row matches and DBNull
                            ' for a null field; neither is Integer, so both give 0, as does a
                            ' value of another numeric type.
                            command = "SELECT PermissionValue FROM CV_LessonCategories WHERE ID=" & categoryID & ""
                            sqlcommand2 = New OleDbCommand(command, Myconnectionstring)
                            result = sqlcommand2.ExecuteScalar()

                            If TypeOf result Is Integer Then
                                permissionValue = CInt(result)
                            Else
                                permissionValue = 0
                            End If
                            Myconnectionstring.Close()
                        End If

                        ' Reached only when the lookup completed. It replaces the fallback with a
                        ' query that also stores the permission value.
                        query = "INSERT INTO CV_Lessons (Name, Owner, DateCreated, IPAddress, Message, [Password], CategoryID, PermissionValue) VALUES ('" & Replace(DataRow("Name").ToString, "'", "''") & "','" & Replace(DataRow("Owner").ToString, "'", "''") & "','" & Date.Today.Day & "/" & Date.Today.Month & "/" & Date.Today.Year & "','','" & Replace(DataRow("Message").ToString, "'", "''") & "','" & Replace(DataRow("Password").ToString, "'", "''") & "', " & categoryID & "," & permissionValue & ");"
                    Catch ex As Exception
                        ' The error goes to the console, the connection is closed (which also ends
                        ' any open reader), and the fallback INSERT is kept.
                        Console.WriteLine(ex.Message + ex.StackTrace)
                        ' Closing the connection also closes any reader still open on it.
                        Myconnectionstring.Close()
                    End Try

                End If

                ' The same query text serves both UPDATE and INSERT. A failure removes the temp
                ' file and returns, with the form still open and lessonChanged unchanged.
                sqlcommand = New OleDbCommand(query, Myconnectionstring)

                Try
                    sqlcommand.Connection.Open()
                    sqlcommand.ExecuteNonQuery()
                    sqlcommand.Connection.Close()
                    Myconnectionstring.Close()
                Catch exception As Exception
                    MsgBox("ElvaRia Publisher was unable to update ElvaRia database." & vbCrLf & vbCrLf & "Please ensure that the current user has the required network permissions to modify the file located at:" & vbCrLf & vbCrLf & LibraryDatabasePath, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
                    ' Resetting the attributes clears a read-only flag that would otherwise make
                    ' File.Delete fail.
                    File.SetAttributes(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml", FileAttributes.Normal)
                    File.Delete(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml")
                    Return
                End Try

                'query to get the new Lesson ID
                query = "SELECT MAX(LessonID) FROM CV_Lessons;"
                Dim maxIDCommand As OleDbCommand = New OleDbCommand(query, Myconnectionstring)
                maxIDCommand.CommandTimeout = 30
                Dim SQLDataAdapter As New OleDbDataAdapter
                SQLDataAdapter.SelectCommand = maxIDCommand
                Dim DataSet As New DataSet
                SQLDataAdapter.Fill(DataSet, "ID")
                maxIDCommand.Connection.Close()
                SQLDataAdapter.Dispose()

                ' First cell of the one-row result, as text. For example, a MAX of 42 gives "42".
                Dim IDString As String = DataSet.Tables(0).Rows(0)(0).ToString

                'get contents Datatable of the DataSet
                ResourceTable = FileDataset.Tables("LessonContents")

                'Delete table entries associated with lesson contents
                If Not lessonID Is Nothing Then
                    query = "DELETE FROM CV_LessonContent WHERE LessonID = " & lessonID & ";"
                    sqlcommand = New OleDbCommand(query, Myconnectionstring)
                    sqlcommand.Connection.Open()
                    sqlcommand.ExecuteNonQuery()
                    sqlcommand.Connection.Close()

                    query = "DELETE FROM CV_RemoteResources WHERE LessonID = " & lessonID & ";"
                    sqlcommand = New OleDbCommand(query, Myconnectionstring)
                    sqlcommand.Connection.Open()
                    sqlcommand.ExecuteNonQuery()
                    sqlcommand.Connection.Close()
                    Myconnectionstring.Close()
                Else
                    lessonID = IDString
                End If

                ' One INSERT per content row, in the order buildLessonXml walked the tree.
                ' LessonID, ContentID and Type are all written as quoted text, and the connection
                ' is opened and closed around each statement.
                For Each DataRow In ResourceTable.Select

                    'insert data to CV_LessonContent table
                    query = "INSERT INTO CV_LessonContent (LessonID, ContentID, Type) VALUES ('" & lessonID & "','" & DataRow("ContentID").ToString & "','" & DataRow("Type").ToString & "');"
                    sqlcommand = New OleDbCommand(query, Myconnectionstring)
                    sqlcommand.Connection.Open()
                    sqlcommand.ExecuteNonQuery()
                    sqlcommand.Connection.Close()
                    Myconnectionstring.Close()

                Next

                ' The temp file is removed once every content row has been written.
                File.SetAttributes(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml", FileAttributes.Normal)
                File.Delete(Path.GetTempPath + "ElvaRia" + "\" + FileNumber + ".xml")

                ' The flag is set before closing so the caller sees the change through
                ' LessonDetailsChanged.
                lessonChanged = True
                Me.Close()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the lesson tree depth first and appends one row per item node to dt. ContentID comes
    ''' from the node's Tag and Type from its image index: 2 gives 1, 3 to 10 give 2, 11 gives 3, 12
    ''' gives 4, 13 gives 5 and 14 gives 6. Folder nodes (index 1) and the root add no row. Each
    ''' child's subtree is written before the child itself.
    ''' </summary>
    Private Sub buildLessonXml(ByVal topnode As TreeNode, ByRef dt As DataTable, ByVal index As Integer)

        Dim mytreenode As TreeNode

        For Each mytreenode In topnode.Nodes

            'read the treeview recursion for sub nodes
            If Not mytreenode.Nodes Is Nothing Then
                buildLessonXml(mytreenode, dt, index)
            End If

            If mytreenode.ImageIndex = 2 Then 'chapter

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 1
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            ' The range 3 to 10 covers every value getResourceImageIndex can return, so every
            ' resource file becomes Type 2 whatever its extension.
            If mytreenode.ImageIndex >= 3 And mytreenode.ImageIndex <= 10 Then 'resource file

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 2
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            If mytreenode.ImageIndex = 11 Then 'Audio chapter

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 3
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            If mytreenode.ImageIndex = 12 Then 'Image chapter

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 4
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            If mytreenode.ImageIndex = 13 Then 'Learning object

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 5
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            If mytreenode.ImageIndex = 14 Then 'Podcast Episode

                'insert data to dataset
                Dim DataRow As DataRow = dt.NewRow
                DataRow(1) = 6
                DataRow(0) = mytreenode.Tag
                dt.Rows().Add(DataRow)

            End If

            index = index + 1

        Next

    End Sub

    ''' <summary>
    ''' Depth-first search below topnode for a node with the given Tag text and image index. It
    ''' returns the first match, or Nothing. The image index is part of the key because chapter,
    ''' file and resource IDs come from different tables and can be equal; for example, chapter 5
    ''' and resource 5 are told apart by index 2 versus 3 to 10.
    ''' </summary>
    Private Function FindTreeNode(ByVal topnode As TreeNode, ByVal tag As String, ByVal imageIndex As Integer) As TreeNode

        Dim mytreenode As TreeNode

        For Each mytreenode In topnode.Nodes
            ' Tag.ToString needs every searched node to carry a Tag. DragDrop and
            ' LoadLessonDetails set one on each node they put under the root.
            If mytreenode.Tag.ToString = tag And mytreenode.ImageIndex = imageIndex Then
                Return mytreenode
            ElseIf Not mytreenode.Nodes Is Nothing Then
                If Not FindTreeNode(mytreenode, tag, imageIndex) Is Nothing Then
                    Return FindTreeNode(mytreenode, tag, imageIndex)
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Adds the selected list items under a folder for the library item currently selected on the
    ''' left. The folder is created under the lesson root when findExistingFolder finds none. The
    ''' drop data itself is not read; the handler uses videoContentsListView.SelectedItems and
    ''' libraryTreeView.SelectedNode, which still describe the drag source.
    ''' </summary>
    Private Sub LessonContentsTreeView_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonContentsTreeView.DragDrop

        Dim newFolder As TreeNode
        Dim lvi As ListViewItem

        newFolder = findExistingFolder(lessonContentsTreeView.Nodes(0), libraryTreeView.SelectedNode)

        If newFolder Is Nothing Then

            newFolder = New TreeNode
            newFolder.Text = libraryTreeView.SelectedNode.Text
            ' The folder gets index 1 whatever the library item's kind. buildLessonXml skips index
            ' 1, and LoadLessonDetails uses it for every folder it rebuilds.
            newFolder.ImageIndex = 1
            newFolder.SelectedImageIndex = 1
            newFolder.Tag = libraryTreeView.SelectedNode.Tag
            AddLessonSubTreeNodes(lessonContentsTreeView.Nodes(0), newFolder)

        End If

        Dim tempnode As TreeNode

        For Each lvi In videoContentsListView.SelectedItems
            tempnode = New TreeNode
            tempnode.Text = lvi.Text
            ' An item with index 0 is given 1, the folder index, so buildLessonXml writes no row
            ' for it.
            If lvi.ImageIndex = 0 Then
                tempnode.ImageIndex = 1
                tempnode.SelectedImageIndex = 1
            Else
                tempnode.ImageIndex = lvi.ImageIndex
                tempnode.SelectedImageIndex = lvi.ImageIndex
            End If
            tempnode.Tag = lvi.Tag

            ' Duplicate guard. An item already anywhere in the lesson with the same Tag and index
            ' is skipped, so dragging the same chapter twice leaves one copy.
            If FindTreeNode(lessonContentsTreeView.Nodes(0), tempnode.Tag, tempnode.ImageIndex) Is Nothing Then
                newFolder.Nodes.Add(tempnode)
            End If
        Next

        ' Once anything has been dropped, the Remove button becomes available and the hint is
        ' hidden. ExpandAll shows the new items in their folder.
        removeContentButton.Visible = True
        RemoveLessonInstructionLabel()
        lessonContentsTreeView.ExpandAll()

    End Sub

    ''' <summary>
    ''' Looks among topnode's children for one whose Tag equals the library node's Tag. A match
    ''' counts only when the library node has index 1, 3, 4, 5 or 6. Tags are compared late bound
    ''' under Option Strict Off, so a numeric ID from the library equals the same ID held as text by
    ''' LoadLessonDetails.
    ''' </summary>
    Private Function findExistingFolder(ByVal topnode As TreeNode, ByVal node As TreeNode) As TreeNode

        Dim mytreenode As TreeNode

        For Each mytreenode In topnode.Nodes

            If mytreenode.Tag = node.Tag And node.ImageIndex = 1 Then
                Return mytreenode
            ElseIf mytreenode.Tag = node.Tag And node.ImageIndex = 3 Then
                Return mytreenode
            ElseIf mytreenode.Tag = node.Tag And node.ImageIndex = 4 Then
                Return mytreenode
            ElseIf mytreenode.Tag = node.Tag And node.ImageIndex = 5 Then
                Return mytreenode
            ElseIf mytreenode.Tag = node.Tag And node.ImageIndex = 6 Then
                Return mytreenode
            ElseIf Not node.Nodes Is Nothing Then
                findExistingFolder(mytreenode, node)
            End If

        Next

        Return Nothing

    End Function

    Private Sub AddLessonSubTreeNodes(ByVal topNode As TreeNode, ByVal subNode As TreeNode)

        topNode.Nodes.Add(subNode)

    End Sub

    Private Sub LessonTreeView_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonContentsTreeView.DragEnter

        ' Every drag entering the lesson tree is accepted as a copy, which is what lets DragDrop
        ' fire. The data format is not checked here.
        e.Effect = DragDropEffects.Copy

    End Sub

    Private Sub VideoContents_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles videoContentsListView.ItemDrag

        If videoContentsListView.SelectedItems.Count >= 0 Then
            ' DoDragDrop does not return until the drag ends, and LessonContentsTreeView_DragDrop
            ' runs during that time when the items are dropped on the lesson tree.
            videoContentsListView.DoDragDrop(videoContentsListView.SelectedItems, DragDropEffects.Copy)
        End If

    End Sub

    Private Sub LessonTreeView_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lessonContentsTreeView.KeyDown

        ' The Delete key goes through the same removal as the Remove button. Handled stops the key
        ' from being processed further.
        If e.KeyCode = Keys.Delete Then

            RemoveLessonNode(lessonContentsTreeView.SelectedNode)
            e.Handled = True

        End If

    End Sub

    Private Sub LessonTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lessonTitleTextBox.TextChanged

        Try
            ' Keeps the root's label in step with the title, which renames "My Lesson" for a new
            ' lesson. The Count check matters during LoadLessonDetails, which sets the title after
            ' clearing the tree and before adding the root.
            If (lessonContentsTreeView.Nodes.Count > 0) Then
                lessonContentsTreeView.Nodes(0).Text = lessonTitleTextBox.Text
            End If
        Catch myexception As Exception
            Console.WriteLine(myexception.ToString)
        End Try

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click

        ' Cancel reports no change through LessonDetailsChanged.
        lessonChanged = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Rebuilds an existing lesson in the form. One query per content kind joins CV_LessonContent
    ''' to that kind's parts table by Type code. Further queries fetch the CV_Videos rows that own
    ''' those parts, and the header fields come from CV_Lessons. The tree then gets the lesson root,
    ''' one folder per owning item, and under each folder its parts followed by its resources.
    ''' </summary>
    Private Sub LoadLessonDetails(ByVal lessonID As String)

        Dim database As New Database
        Dim Myconnectionstring As OleDbConnection
        Dim query As String
        Dim resourceSqlCommand As OleDbCommand
        Dim sqlcommand As OleDbCommand
        Dim sqlcommand2 As OleDbCommand
        Dim resourceDataAdapter As OleDbDataAdapter
        Dim dataadapter As OleDbDataAdapter
        Dim dataadapter2 As OleDbDataAdapter
        Dim dataset As DataSet

        Myconnectionstring = database.GetConnection

        'open a connection to the database
        Try
            ' Probe only. A failure shows a message, but the queries below still run, each Fill
            ' opening the connection itself.
            Myconnectionstring.Open()
        Catch ex As Exception
            MsgBox("Cannot open a connection to the video database", MsgBoxStyle.Critical, "ElvaRia Publisher")
        Finally
            Myconnectionstring.Close()
        End Try

        'populate resource dataset for PDF files
        query = "SELECT * FROM CV_LessonContent, CV_Resources WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_Resources.ID AND CV_LessonContent.Type = 2;"
        resourceSqlCommand = New OleDbCommand(query, Myconnectionstring)
        resourceSqlCommand.CommandTimeout = 30
        resourceDataAdapter = New OleDbDataAdapter
        resourceDataAdapter.SelectCommand = resourceSqlCommand
        dataset = New DataSet
        resourceDataAdapter.Fill(dataset, "Resources")

        'populate resource dataset for chapter details
        query = "SELECT * FROM CV_LessonContent, CV_VideoChapters WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_VideoChapters.ID AND CV_LessonContent.Type = 1;"
        sqlcommand2 = New OleDbCommand(query, Myconnectionstring)
        sqlcommand2.CommandTimeout = 30
        dataadapter2 = New OleDbDataAdapter
        dataadapter2.SelectCommand = sqlcommand2
        dataadapter2.Fill(dataset, "ChapterDetails")

        'populate resource dataset for audio chapter details
        query = "SELECT * FROM CV_LessonContent, CV_AudioChapters WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_AudioChapters.ID AND CV_LessonContent.Type = 3;"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        dataadapter = New OleDbDataAdapter
        dataadapter.SelectCommand = sqlcommand
        dataadapter.Fill(dataset, "AudioChapterDetails")

        'populate resource dataset for image chapter details
        query = "SELECT * FROM CV_LessonContent, CV_ImageFiles WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_ImageFiles.ID AND CV_LessonContent.Type = 4;"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        dataadapter = New OleDbDataAdapter
        dataadapter.SelectCommand = sqlcommand
        dataadapter.Fill(dataset, "ImageFileDetails")

        'populate resource dataset for learning object details
        query = "SELECT * FROM CV_LessonContent, CV_LearningObjectFiles WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_LearningObjectFiles.ID AND CV_LessonContent.Type = 5;"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        dataadapter = New OleDbDataAdapter
        dataadapter.SelectCommand = sqlcommand
        dataadapter.Fill(dataset, "LearningObjectFileDetails")

        'populate resource dataset for podcast details
        query = "SELECT * FROM CV_LessonContent, CV_PodcastEpisodes WHERE CV_LessonContent.LessonID =" + lessonID + " AND CV_LessonContent.ContentID = CV_PodcastEpisodes.ID AND CV_LessonContent.Type = 6;"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        dataadapter = New OleDbDataAdapter
        dataadapter.SelectCommand = sqlcommand
        dataadapter.Fill(dataset, "PodcastEpisodeDetails")

        'populate resource dataset for from video
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_Resources, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_Resources.ID AND CV_Resources.VideoID = CV_Videos.ID AND CV_Videos.ObjectTypeID=1 AND CV_LessonContent.Type = 2 AND CV_LessonContent.LessonID =" + lessonID + ";"
        ' Owner queries. Two queries per kind fill the same named table, because Fill appends rows
        ' to an existing table. VideoDetails first gets the videos of saved resources with
        ' ObjectTypeID 1, then the videos of saved chapters, so a video with both appears twice.
        ' The ArrayLists below keep one folder per ID.
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        ' Each owner Fill has its own Try, so one failing query shows its message and the rest
        ' still run.
        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "VideoDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from chapter
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_VideoChapters, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_VideoChapters.ID AND CV_VideoChapters.VideoID = CV_Videos.ID AND CV_LessonContent.Type = 1 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30
        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "VideoDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from audio resource
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_Resources, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_Resources.ID AND CV_Resources.VideoID = CV_Videos.ID AND CV_Videos.ObjectTypeID=3 AND CV_LessonContent.Type = 2 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "AudioDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from audio chapter
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_AudioChapters, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_AudioChapters.ID AND CV_AudioChapters.AudioID = CV_Videos.ID AND CV_LessonContent.Type = 3 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "AudioDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from podcast resource
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_Resources, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_Resources.ID AND CV_Resources.VideoID = CV_Videos.ID AND CV_Videos.ObjectTypeID=6 AND CV_LessonContent.Type = 2 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "PodcastDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from podcast episode
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_PodcastEpisodes, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_PodcastEpisodes.ID AND CV_PodcastEpisodes.VideoID = CV_Videos.ID AND CV_LessonContent.Type = 6 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "PodcastDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from image resource
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_Resources, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_Resources.ID AND CV_Resources.VideoID = CV_Videos.ID AND CV_Videos.ObjectTypeID=4 AND CV_LessonContent.Type = 2 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "ImageDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset for from image chapter
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_ImageFiles, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_ImageFiles.ID AND CV_ImageFiles.ImageID = CV_Videos.ID AND CV_LessonContent.Type = 4 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "ImageDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset from a learning object resource
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_Resources, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_Resources.ID AND CV_Resources.VideoID = CV_Videos.ID AND CV_Videos.ObjectTypeID=5 AND CV_LessonContent.Type = 2 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "LearningObjectDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'populate resource dataset from a learning object episode
        query = "SELECT CV_Videos.* FROM CV_Videos, CV_LearningObjectFiles, CV_LessonContent WHERE CV_LessonContent.ContentID = CV_LearningObjectFiles.ID AND CV_LearningObjectFiles.LearningObjectID = CV_Videos.ID AND CV_LessonContent.Type = 5 AND CV_LessonContent.LessonID =" + lessonID + ";"
        sqlcommand = New OleDbCommand(query, Myconnectionstring)
        sqlcommand.CommandTimeout = 30

        Try
            dataadapter = New OleDbDataAdapter
            dataadapter.SelectCommand = sqlcommand
            dataadapter.Fill(dataset, "LearningObjectDetails")
        Catch myexception As Exception
            MsgBox(myexception.Message, MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        'close connection to DB and clean up
        dataadapter.Dispose()
        sqlcommand.Connection.Close()
        resourceDataAdapter.Dispose()
        resourceSqlCommand.Connection.Close()
        dataadapter2.Dispose()
        sqlcommand2.Connection.Close()
        Myconnectionstring.Close()

        'datatables
        Dim VideoDeTable As DataTable
        Dim ChapterDeTable As DataTable
        Dim AudioDeTable As DataTable
        Dim AudioChapterDeTable As DataTable
        Dim PodcastDeTable As DataTable
        Dim PodcastEpisodeDeTable As DataTable
        Dim ImageDeTable As DataTable
        Dim ImageFileDeTable As DataTable
        Dim LearningObjectDeTable As DataTable
        Dim LearningObjectFileDeTable As DataTable
        Dim ResourcesTable As DataTable

        'datarows
        Dim VideoDeRow As DataRow
        Dim ChapterDeRow As DataRow
        Dim AudioDeRow As DataRow
        Dim AudioChapterDeRow As DataRow
        Dim PodcastDeRow As DataRow
        Dim PodcastEpisodeDeRow As DataRow
        Dim ImageDeRow As DataRow
        Dim ImageFileDeRow As DataRow
        Dim LearningObjectDeRow As DataRow
        Dim LearningObjectFileDeRow As DataRow
        Dim ResourceDeRow As DataRow

        'treenodes
        Dim videoRootNode
        Dim subTreeNode
        Dim audioTreeNode
        Dim podcastTreeNode
        Dim chapterTreeNode As TreeNode
        Dim resourceNode As TreeNode

        'ArrayLists
        Dim videoArrayList As New ArrayList
        Dim audioArrayList As New ArrayList
        Dim imageArrayList As New ArrayList
        Dim learningObjectsArrayList As New ArrayList
        Dim podcastsArrayList As New ArrayList

        VideoDeTable = dataset.Tables("VideoDetails")
        ChapterDeTable = dataset.Tables("ChapterDetails")
        AudioDeTable = dataset.Tables("AudioDetails")
        AudioChapterDeTable = dataset.Tables("AudioChapterDetails")
        PodcastDeTable = dataset.Tables("PodcastDetails")
        PodcastEpisodeDeTable = dataset.Tables("PodcastEpisodeDetails")
        ImageDeTable = dataset.Tables("ImageDetails")
        ImageFileDeTable = dataset.Tables("ImageFileDetails")
        LearningObjectDeTable = dataset.Tables("LearningObjectDetails")
        LearningObjectFileDeTable = dataset.Tables("LearningObjectFileDetails")
        ResourcesTable = dataset.Tables("Resources")

        ' The tree is emptied before BeginUpdate. Title changes made below find no root until the
        ' new one is added.
        lessonContentsTreeView.Nodes.Clear()
        lessonContentsTreeView.BeginUpdate()

        ' create nodes for toplevel treeview and add subtopics under hierachy
        videoRootNode = New System.Windows.Forms.TreeNode
        subTreeNode = New System.Windows.Forms.TreeNode
        audioTreeNode = New System.Windows.Forms.TreeNode
        podcastTreeNode = New System.Windows.Forms.TreeNode

        Try

            Dim lessonSqlCommand As OleDbCommand
            Dim SQLDataAdapter As OleDbDataAdapter
            Dim lessonDataSet As DataSet
            Dim LessonTable As DataTable
            Dim DataSetRow As DataRow

            lessonDataSet = New DataSet
            ' The header query reuses the same connection. With no matching row the loop does not
            ' run, and the text boxes keep whatever they held.
            query = "SELECT * from CV_Lessons WHERE LessonID=" + lessonID + ";"
            lessonSqlCommand = New OleDbCommand(query, Myconnectionstring)
            lessonSqlCommand.CommandTimeout = 30
            SQLDataAdapter = New OleDbDataAdapter
            SQLDataAdapter.SelectCommand = lessonSqlCommand
            SQLDataAdapter.Fill(lessonDataSet, "Lessons")
            lessonSqlCommand.Connection.Close()
            SQLDataAdapter.Dispose()

            LessonTable = lessonDataSet.Tables("Lessons")

            For Each DataSetRow In LessonTable.Select
                Try
                    ' Each field has its own Try, so a missing column blanks only that box.
                    ' Setting the title fires LessonTitle_TextChanged, which finds no root yet.
                    lessonTitleTextBox.Text = DataSetRow("Name").ToString
                Catch e As Exception
                    lessonTitleTextBox.Text = ""
                End Try
                Try
                    lessonMessageTextBox.Text = DataSetRow("Message").ToString
                Catch e As Exception
                    lessonMessageTextBox.Text = ""
                End Try
                Try
                    lessonOwnerTextBox.Text = DataSetRow("Owner").ToString
                Catch e As Exception
                    lessonOwnerTextBox.Text = ""
                End Try
                Try
                    lessonPasswordTextBox.Text = DataSetRow("Password").ToString
                Catch e As Exception
                    lessonPasswordTextBox.Text = ""
                End Try
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString)
        End Try

        With videoRootNode
            .Text = lessonTitleTextBox.Text
            .ImageIndex = 0
            .SelectedImageIndex = 0
            ' The root's Tag is the lessonID text. OK_Click copies it into the header's ID column
            ' and so chooses UPDATE for this lesson.
            .Tag = lessonID
        End With
        'call method to retrieve recursively the subnodes of the subtopic selected
        lessonContentsTreeView.Nodes.Add(videoRootNode)

        'add subtopics into the hierachy if dataset contains any subtopics under the selected subject
        Try
            For Each VideoDeRow In VideoDeTable.Select
                ' videoArrayList holds IDs already shown, because VideoDetails can list the same
                ' video once per matching query.
                If Not (videoArrayList.Contains(VideoDeRow("ID").ToString)) Then
                    subTreeNode = New System.Windows.Forms.TreeNode
                    With subTreeNode
                        .Text = VideoDeRow("VideoTitle").ToString
                        .tag = VideoDeRow("ID").ToString
                        .imageindex = 1
                        .selectedimageindex = 1
                    End With
                    videoRootNode.Nodes.Add(subTreeNode)
                    videoArrayList.Add(VideoDeRow("ID").ToString)

                    Try
                        ' Parts are matched to their folder by the owner ID held in the joined
                        ' rows. Resources are matched by VideoID in CV_Resources for every kind.
                        For Each ChapterDeRow In ChapterDeTable.Select("VideoID='" + VideoDeRow("ID").ToString + "'")
                            chapterTreeNode = New System.Windows.Forms.TreeNode
                            chapterTreeNode.Text = ChapterDeRow("ChapterTitle").ToString
                            chapterTreeNode.Tag = ChapterDeRow("ID").ToString
                            ' The indexes given to parts here, 2, 11, 12, 13 and 14, and 3 to 10
                            ' for resources, are the ones LibraryOnClick gives list items. A
                            ' reloaded lesson therefore saves with the same Type codes, and
                            ' DragDrop's duplicate check recognises items already present.
                            chapterTreeNode.ImageIndex = 2
                            chapterTreeNode.SelectedImageIndex = 2
                            subTreeNode.Nodes.Add(chapterTreeNode)
                        Next
                    Catch myexception As Exception
                    End Try

                    Try
                        For Each ResourceDeRow In ResourcesTable.Select("VideoID='" + VideoDeRow("ID").ToString + "'")
                            resourceNode = New System.Windows.Forms.TreeNode
                            resourceNode.Text = ResourceDeRow("ResourceTitle").ToString
                            resourceNode.Tag = ResourceDeRow("ID").ToString
                            Dim imageIndex As Integer = getResourceImageIndex(ResourceDeRow("Filename").ToString)
                            resourceNode.ImageIndex = imageIndex
                            resourceNode.SelectedImageIndex = imageIndex
                            subTreeNode.Nodes.Add(resourceNode)
                        Next
                    Catch myexception As Exception
                    End Try


                End If
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString, MsgBoxStyle.Information, "ElvaRia Publisher")
        End Try

        Try
            For Each AudioDeRow In AudioDeTable.Select
                ' Audio folders are recorded in audioArrayList. The image and learning object
                ' passes below check the same list.
                If Not (audioArrayList.Contains(AudioDeRow("ID").ToString)) Then
                    audioTreeNode = New System.Windows.Forms.TreeNode
                    With audioTreeNode
                        .Text = AudioDeRow("VideoTitle").ToString
                        .tag = AudioDeRow("ID").ToString
                        .imageindex = 1
                        .selectedimageindex = 1
                    End With
                    videoRootNode.Nodes.Add(audioTreeNode)
                    audioArrayList.Add(AudioDeRow("ID").ToString)

                    Try
                        For Each AudioChapterDeRow In AudioChapterDeTable.Select("AudioID='" + AudioDeRow("ID").ToString + "'")
                            chapterTreeNode = New System.Windows.Forms.TreeNode
                            chapterTreeNode.Text = AudioChapterDeRow("ChapterTitle").ToString
                            chapterTreeNode.Tag = AudioChapterDeRow("ID").ToString
                            chapterTreeNode.ImageIndex = 11
                            chapterTreeNode.SelectedImageIndex = 11
                            audioTreeNode.Nodes.Add(chapterTreeNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                    Try
                        For Each ResourceDeRow In ResourcesTable.Select("VideoID='" + AudioDeRow("ID").ToString + "'")
                            resourceNode = New System.Windows.Forms.TreeNode
                            resourceNode.Text = ResourceDeRow("ResourceTitle").ToString
                            resourceNode.Tag = ResourceDeRow("ID").ToString
                            Dim imageIndex As Integer = getResourceImageIndex(ResourceDeRow("Filename").ToString)
                            resourceNode.ImageIndex = imageIndex
                            resourceNode.SelectedImageIndex = imageIndex
                            audioTreeNode.Nodes.Add(resourceNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                End If
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString, MsgBoxStyle.Information, "ElvaRia Publisher")
        End Try

        'add a podcast to the hierarchy if collection contains any podcasts

        Try
            For Each PodcastDeRow In PodcastDeTable.Select
                ' Podcasts use a list of their own, so a podcast is never suppressed by an audio,
                ' image or learning object folder with the same ID.
                If Not (podcastsArrayList.Contains(PodcastDeRow("ID").ToString)) Then
                    podcastTreeNode = New System.Windows.Forms.TreeNode
                    With podcastTreeNode
                        .Text = PodcastDeRow("VideoTitle").ToString
                        .tag = PodcastDeRow("ID").ToString
                        .imageindex = 1
                        .selectedimageindex = 1
                    End With
                    videoRootNode.Nodes.Add(podcastTreeNode)
                    podcastsArrayList.Add(PodcastDeRow("ID").ToString)

                    Try
                        For Each PodcastEpisodeDeRow In PodcastEpisodeDeTable.Select("VideoID='" + PodcastDeRow("ID").ToString + "'")
                            chapterTreeNode = New System.Windows.Forms.TreeNode
                            chapterTreeNode.Text = PodcastEpisodeDeRow("Title").ToString
                            chapterTreeNode.Tag = PodcastEpisodeDeRow("ID").ToString
                            chapterTreeNode.ImageIndex = 14
                            chapterTreeNode.SelectedImageIndex = 14
                            podcastTreeNode.Nodes.Add(chapterTreeNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                    Try
                        For Each ResourceDeRow In ResourcesTable.Select("VideoID='" + PodcastDeRow("ID").ToString + "'")
                            resourceNode = New System.Windows.Forms.TreeNode
                            resourceNode.Text = ResourceDeRow("ResourceTitle").ToString
                            resourceNode.Tag = ResourceDeRow("ID").ToString
                            Dim imageIndex As Integer = getResourceImageIndex(ResourceDeRow("Filename").ToString)
                            resourceNode.ImageIndex = imageIndex
                            resourceNode.SelectedImageIndex = imageIndex
                            podcastTreeNode.Nodes.Add(resourceNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                End If
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString, MsgBoxStyle.Information, "ElvaRia Publisher")
        End Try

        'add image collections if any exist

        Try
            For Each ImageDeRow In ImageDeTable.Select
                ' Image collections and learning objects check and extend audioArrayList. An ID
                ' already added as an audio folder, or by an earlier image or learning object
                ' pass, gets no second folder.
                If Not (audioArrayList.Contains(ImageDeRow("ID").ToString)) Then
                    audioTreeNode = New System.Windows.Forms.TreeNode
                    With audioTreeNode
                        .Text = ImageDeRow("VideoTitle").ToString
                        .tag = ImageDeRow("ID").ToString
                        .imageindex = 1
                        .selectedimageindex = 1
                    End With
                    videoRootNode.Nodes.Add(audioTreeNode)
                    audioArrayList.Add(ImageDeRow("ID").ToString)

                    Try
                        For Each ImageFileDeRow In ImageFileDeTable.Select("ImageID='" + ImageDeRow("ID").ToString + "'")
                            chapterTreeNode = New System.Windows.Forms.TreeNode
                            chapterTreeNode.Text = ImageFileDeRow("ImageTitle").ToString
                            chapterTreeNode.Tag = ImageFileDeRow("ID").ToString
                            chapterTreeNode.ImageIndex = 12
                            chapterTreeNode.SelectedImageIndex = 12
                            audioTreeNode.Nodes.Add(chapterTreeNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                    Try
                        For Each ResourceDeRow In ResourcesTable.Select("VideoID='" + ImageDeRow("ID").ToString + "'")
                            resourceNode = New System.Windows.Forms.TreeNode
                            resourceNode.Text = ResourceDeRow("ResourceTitle").ToString
                            resourceNode.Tag = ResourceDeRow("ID").ToString
                            Dim imageIndex As Integer = getResourceImageIndex(ResourceDeRow("Filename").ToString)
                            resourceNode.ImageIndex = imageIndex
                            resourceNode.SelectedImageIndex = imageIndex
                            audioTreeNode.Nodes.Add(resourceNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                End If
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString, MsgBoxStyle.Information, "ElvaRia Publisher")
        End Try

        'add learning objects if any exist

        Try
            For Each LearningObjectDeRow In LearningObjectDeTable.Select
                If Not (audioArrayList.Contains(LearningObjectDeRow("ID").ToString)) Then
                    audioTreeNode = New System.Windows.Forms.TreeNode
                    With audioTreeNode
                        .Text = LearningObjectDeRow("VideoTitle").ToString
                        .tag = LearningObjectDeRow("ID").ToString
                        .imageindex = 1
                        .selectedimageindex = 1
                    End With
                    videoRootNode.Nodes.Add(audioTreeNode)
                    audioArrayList.Add(LearningObjectDeRow("ID").ToString)

                    Try
                        ' Learning object parts get the fixed text "Learning Object", matching how
                        ' LibraryOnClick lists them.
                        For Each LearningObjectFileDeRow In LearningObjectFileDeTable.Select("LearningObjectID='" + LearningObjectDeRow("ID").ToString + "'")
                            chapterTreeNode = New System.Windows.Forms.TreeNode
                            chapterTreeNode.Text = "Learning Object"
                            chapterTreeNode.Tag = LearningObjectFileDeRow("ID").ToString
                            chapterTreeNode.ImageIndex = 13
                            chapterTreeNode.SelectedImageIndex = 13
                            audioTreeNode.Nodes.Add(chapterTreeNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                    Try
                        For Each ResourceDeRow In ResourcesTable.Select("VideoID='" + LearningObjectDeRow("ID").ToString + "'")
                            resourceNode = New System.Windows.Forms.TreeNode
                            resourceNode.Text = ResourceDeRow("ResourceTitle").ToString
                            resourceNode.Tag = ResourceDeRow("ID").ToString
                            Dim imageIndex As Integer = getResourceImageIndex(ResourceDeRow("Filename").ToString)
                            resourceNode.ImageIndex = imageIndex
                            resourceNode.SelectedImageIndex = imageIndex
                            audioTreeNode.Nodes.Add(resourceNode)
                        Next
                    Catch myexception As Exception
                        Console.WriteLine(myexception.ToString)
                    End Try

                End If
            Next
        Catch myexception As Exception
            MsgBox(myexception.ToString, MsgBoxStyle.Information, "ElvaRia Publisher")
        End Try

        'expand the subnodes to make the images visible
        lessonContentsTreeView.ExpandAll()
        lessonContentsTreeView.EndUpdate()

        'reset dataset and clean up
        dataset.Clear()
        dataset.Dispose()

        ' More than one node at any depth means the lesson holds at least a folder, so the Remove
        ' button is offered.
        If lessonContentsTreeView.GetNodeCount(True) > 1 Then
            removeContentButton.Visible = True
        End If

        Me.Text = "ElvaRia - Edit Lesson"

    End Sub

    Private Sub LessonMessageTextBox_OnEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lessonMessageTextBox.Enter
        ' Removing the AcceptButton while the message box has focus keeps Enter there from
        ' pressing saveLessonButton. Leaving the box puts it back.
        Me.AcceptButton = Nothing
    End Sub

    Private Sub LessonMessageTextBox_OnLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lessonMessageTextBox.Leave
        Me.AcceptButton = saveLessonButton
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeContentButton.Click

        RemoveLessonNode(lessonContentsTreeView.SelectedNode)

    End Sub

    ''' <summary>
    ''' Removes the given node and its whole subtree unless it is the root. Or evaluates both sides,
    ''' so Focus is called even when node is Nothing. A False result, meaning the tree could not
    ''' take focus, is treated like having no selection. Once only the root remains, the hint
    ''' returns and the Remove button is hidden.
    ''' </summary>
    Private Sub RemoveLessonNode(ByVal node As TreeNode)

        If node Is Nothing Or Not lessonContentsTreeView.Focus Then
            MsgBox("Please select the file which you wish to remove from the lesson contents and then click the 'Remove' button", MsgBoxStyle.Information, "ElvaRia Publisher")
            lessonContentsTreeView.Focus()
        Else
            If Not node Is lessonContentsTreeView.Nodes(0) Then
                node.Remove()
            Else
                MsgBox("Please select the file which you wish to remove from the lesson contents and then click the 'Remove' button", MsgBoxStyle.Information, "ElvaRia Publisher")
            End If
        End If

        ' Runs after every attempt, successful or not, so the hint and button always reflect the
        ' current node count.
        If lessonContentsTreeView.GetNodeCount(True) <= 1 Then
            AddLessonInstructionLabel()
            removeContentButton.Visible = False
        End If

    End Sub

    Private Sub RemoveButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles removeContentButton.MouseDown

        ' Image 1 gives the pressed look while the mouse button is down, and image 0 restores the
        ' normal look on release.
        removeContentButton.Image = removeButtonImageList.Images(1)

    End Sub

    Private Sub RemoveButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles removeContentButton.MouseUp

        removeContentButton.Image = removeButtonImageList.Images(0)

    End Sub

    Private Sub LessonTreeView_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lessonContentsTreeView.LostFocus

        ' The tree's selection is dropped each time it loses focus. RemoveLessonNode reads
        ' SelectedNode, so it gets Nothing unless a node has been selected since the tree last
        ' regained focus.
        lessonContentsTreeView.SelectedNode = Nothing

    End Sub

    Private Sub videoContentsListView_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles videoContentsListView.KeyPress

        ' Char.IsLetter("a", 0) is always True, so any control character typed into the list, such
        ' as Ctrl+A, selects every item.
        If Char.IsControl(e.KeyChar) AndAlso Char.IsLetter("a", 0) Then
            Dim lvi As ListViewItem
            For Each lvi In videoContentsListView.Items
                lvi.Selected = True
            Next
        End If

    End Sub

    Private Sub libraryTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles libraryTreeView.BeforeCollapse

        ' Collapsing a category sets its icon to index 0. The library root keeps its index 2, so
        ' LibraryOnClick still treats it as the root.
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 0
            e.Node.SelectedImageIndex = 0
        End If

    End Sub

    Private Sub libraryTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles libraryTreeView.BeforeExpand

        ' Expanding a category sets its icon to index 7. Because LibraryOnClick branches on image
        ' index, a category stays outside the five content branches whether it is open (7) or
        ' closed (0).
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 7
            e.Node.SelectedImageIndex = 7
        End If

    End Sub

End Class 'LessonDetails
