' Shows, as a tree, the library records that have missing attached files, grouped under their
' categories. BuildTree drives everything. It filters RecordData by the components selected in
' IncludedComponents and collects the categories those records use, plus every ancestor up to the
' root held at key 0 of CategoryData. It then builds the category nodes from the root down and
' hangs each record, with its missing cover image, chapter, subtitle and resource nodes, under its
' category node. categoryNodeList is the shared state linking the category pass to the record
' pass, so category nodes must be built first.
Imports FenviNor

Namespace DataManagement
Friend Class RenvoVelTree
    ''' <summary>
    ''' Maps each category shown to its tree node. InitializeCategoryNodes rebuilds it on each
    ''' BuildTree, and AddRecordNodesToTree reads it to find where a record belongs.
    ''' </summary>
    Private categoryNodeList As Dictionary(Of CvCategory, TreeNode)

#Region "Properties"
    Private _IncludedComponents As Integer
    ''' <summary>
    ''' Bit set of RecordComponent values. Each kind is tested with And, so kinds combine. A
    ''' change shows only after the next BuildTree.
    ''' </summary>
    Public Property IncludedComponents As Integer
        Get
            Return _IncludedComponents
        End Get
        Set(value As Integer)
            _IncludedComponents = value
        End Set
    End Property

    ''' <summary>
    ''' Category lookup by integer ID. Key 0 must hold the root category; otherwise BuildTree shows
    ''' no category and therefore no record nodes.
    ''' </summary>
    Private _CategoryData As Dictionary(Of Integer, CvCategory)
    Public Property CategoryData As Dictionary(Of Integer, CvCategory)
        Get
            Return _CategoryData
        End Get
        Set(value As Dictionary(Of Integer, CvCategory))
            _CategoryData = value
        End Set
    End Property

    ''' <summary>
    ''' Records to check. This must be set before BuildTree, because GetFilteredRecordList loops
    ''' over it without a Nothing check.
    ''' </summary>
    Private _RecordData As List(Of CvdvRecord)
    Public Property RecordData As List(Of CvdvRecord)
        Get
            Return _RecordData
        End Get
        Set(value As List(Of CvdvRecord))
            _RecordData = value
        End Set
    End Property
#End Region

#Region "Constructor and Form Event Handlers"
    ''' <summary>
    ''' Registers icons before anything is drawn and selects RecordComponent.All by default, so a
    ''' first BuildTree needs no further component setup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        InitializeImageList()
        IncludedComponents = RecordComponent.All
    End Sub

    Private Sub RenvoVelTree_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
#End Region

#Region "Initialization Methods"
    ''' <summary>
    ''' A plain key is the icon for a file that exists, and the same key plus "bw" is the icon for a
    ''' missing one. Chapter keys are the ObjectType name plus "chapter", e.g. Video gives
    ''' "Videochapter" and "Videochapterbw". Record keys are the bare ObjectType name. File-type
    ''' keys start with a dot, so AddResourceNodes finds them only when FileExtension includes the
    ''' dot, e.g. ".pdf" gives ".pdfbw".
    ''' </summary>
    Private Sub InitializeImageList()
        Dim objTypeImageKey As String = Nothing

        ' Clearing first keeps a repeated call from adding a second image under each key.
        imgTree.Images.Clear()

        objTypeImageKey = ClkPackage.ObjectType.Audio.ToString()
        imgTree.Images.Add(objTypeImageKey & "chapter", My.Resources.LibraryContentImages.AudioChapter)
        imgTree.Images.Add(objTypeImageKey & "chapterbw", My.Resources.LibraryContentImages.AudioChapterBw)
        imgTree.Images.Add(objTypeImageKey, My.Resources.LibraryContentImages.AudioIcon)

        imgTree.Images.Add("chapterfolder", My.Resources.LibraryContentImages.ChapterFolder)

        imgTree.Images.Add("coverimage", My.Resources.LibraryContentImages.CoverImage)
        imgTree.Images.Add("coverimagebw", My.Resources.LibraryContentImages.CoverImageBw)

        imgTree.Images.Add(".doc", My.Resources.LibraryContentImages.DocIcon)
        imgTree.Images.Add(".docbw", My.Resources.LibraryContentImages.DocIconBw)
        imgTree.Images.Add(".docx", My.Resources.LibraryContentImages.DocIcon)
        imgTree.Images.Add(".docxbw", My.Resources.LibraryContentImages.DocIconBw)

        imgTree.Images.Add(".exe", My.Resources.LibraryContentImages.ExeIcon)
        imgTree.Images.Add(".exebw", My.Resources.LibraryContentImages.ExeIconBw)

        objTypeImageKey = ClkPackage.ObjectType.ImageCollection.ToString()
        imgTree.Images.Add(objTypeImageKey & "chapter", My.Resources.LibraryContentImages.ImageCollectionChapter)
        imgTree.Images.Add(objTypeImageKey & "chapterbw", My.Resources.LibraryContentImages.ImageCollectionChapterBw)
        imgTree.Images.Add(objTypeImageKey, My.Resources.LibraryContentImages.ImageIcon)

        objTypeImageKey = ClkPackage.ObjectType.LearningObject.ToString()
        imgTree.Images.Add(objTypeImageKey & "chapter", My.Resources.LibraryContentImages.LearningObjectChapter)
        imgTree.Images.Add(objTypeImageKey & "chapterbw", My.Resources.LibraryContentImages.LearningObjectChapterBw)
        imgTree.Images.Add(objTypeImageKey, My.Resources.LibraryContentImages.LearningObjectIcon)

        imgTree.Images.Add("root", My.Resources.LibraryContentImages.LibraryIcon)

        imgTree.Images.Add(".pdf", My.Resources.LibraryContentImages.PdfIcon)
        imgTree.Images.Add(".pdfbw", My.Resources.LibraryContentImages.PdfIconBw)

        imgTree.Images.Add(ClkPackage.ObjectType.Podcast.ToString(), My.Resources.LibraryContentImages.PodcastIcon)

        imgTree.Images.Add(".ppt", My.Resources.LibraryContentImages.PptIcon)
        imgTree.Images.Add(".pptbw", My.Resources.LibraryContentImages.PptIconBw)

        imgTree.Images.Add(".pptx", My.Resources.LibraryContentImages.PptIcon)
        imgTree.Images.Add(".pptxbw", My.Resources.LibraryContentImages.PptIconBw)

        imgTree.Images.Add("resourcefolder", My.Resources.LibraryContentImages.ResourceFolder)

        imgTree.Images.Add("resource", My.Resources.LibraryContentImages.ResourceIcon)
        imgTree.Images.Add("resourcebw", My.Resources.LibraryContentImages.ResourceIconBw)

        imgTree.Images.Add("category", My.Resources.LibraryContentImages.SubjectIcon)

        imgTree.Images.Add("subtitle", My.Resources.LibraryContentImages.Subtitle)
        imgTree.Images.Add("subtitlebw", My.Resources.LibraryContentImages.SubtitleBw)

        imgTree.Images.Add(".swf", My.Resources.LibraryContentImages.SwfIcon)
        imgTree.Images.Add(".swfbw", My.Resources.LibraryContentImages.SwfIconBw)

        objTypeImageKey = ClkPackage.ObjectType.Video.ToString()
        imgTree.Images.Add(objTypeImageKey & "chapter", My.Resources.LibraryContentImages.VideoChapter)
        imgTree.Images.Add(objTypeImageKey & "chapterbw", My.Resources.LibraryContentImages.VideoChapterBw)
        imgTree.Images.Add(objTypeImageKey, My.Resources.LibraryContentImages.VideoIcon)

        imgTree.Images.Add(".xls", My.Resources.LibraryContentImages.XlsIcon)
        imgTree.Images.Add(".xlsbw", My.Resources.LibraryContentImages.XlsIconBw)

        imgTree.Images.Add(".xlsx", My.Resources.LibraryContentImages.XlsIcon)
        imgTree.Images.Add(".xlsxbw", My.Resources.LibraryContentImages.XlsIconBw)

        Me.tvLibraryMissingRecords.ImageList = Me.imgTree
    End Sub
#End Region

#Region "Main Methods"
    ''' <summary>
    ''' Rebuilds the whole tree from the current RecordData, CategoryData and IncludedComponents;
    ''' call it again after changing any of them.
    ''' </summary>
    Public Sub BuildTree()
        Try
            ' BeginUpdate stops redraws while nodes are added. EndUpdate sits in Finally so that
            ' drawing resumes even when building throws.
            tvLibraryMissingRecords.BeginUpdate()
            tvLibraryMissingRecords.Nodes.Clear()

            Dim filteredRecordList As List(Of CvdvRecord) = GetFilteredRecordList()
            ' Category nodes must exist before record nodes, since records attach only to nodes
            ' that this call registers in categoryNodeList.
            InitializeCategoryNodes(filteredRecordList)
            InitializeRecordNodes(filteredRecordList)

            ' Scrolls to and opens the root node. With no root category the tree stays empty and
            ' this step is skipped.
            If tvLibraryMissingRecords.Nodes.Count > 0 Then
                tvLibraryMissingRecords.TopNode = tvLibraryMissingRecords.Nodes(0)
                tvLibraryMissingRecords.TopNode.Expand()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            tvLibraryMissingRecords.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a record only if at least one selected component has a missing file. Each check runs
    ''' only while nothing has been found yet, so the first hit skips the rest. For example, with
    ''' Chapter and Resource selected but not CoverImage, a record whose only missing file is its
    ''' cover image is left out.
    ''' </summary>
    Private Function GetFilteredRecordList() As List(Of CvdvRecord)
        Dim filteredRecordList As List(Of CvdvRecord) = New List(Of CvdvRecord)()

        For Each ObjRecord As CvdvRecord In Me.RecordData
            Dim hasMissingFiles As Boolean = False

            If Not hasMissingFiles AndAlso (IncludedComponents And RecordComponent.Chapter) > 0 AndAlso ObjRecord.Chapters IsNot Nothing AndAlso ObjRecord.Chapters.Count > 0 Then
                For Each ChapterKeyPairValue As KeyValuePair(Of Integer, CvdvAttachedFile) In ObjRecord.Chapters
                    If Not ChapterKeyPairValue.Value.Exists Then
                        hasMissingFiles = True
                        Exit For
                    End If
                Next
            End If

            ' A record without a cover image counts as having nothing missing here.
            If Not hasMissingFiles AndAlso (IncludedComponents And RecordComponent.CoverImage) > 0 AndAlso ObjRecord.CoverImage IsNot Nothing AndAlso ObjRecord.CoverImage.Exists = False Then
                hasMissingFiles = True
            End If

            If Not hasMissingFiles AndAlso (IncludedComponents And RecordComponent.Resource) > 0 AndAlso ObjRecord.Resources IsNot Nothing AndAlso ObjRecord.Resources.Count > 0 Then
                For Each ResourceKeyPairValue As KeyValuePair(Of Integer, CvdvAttachedFile) In ObjRecord.Resources
                    If Not ResourceKeyPairValue.Value.Exists Then
                        hasMissingFiles = True
                        Exit For
                    End If
                Next
            End If

            ' Subtitles are checked only on Video records. Each chapter value is converted to
            ' CvdvVideoChapter, so a Video record's chapters need that type for the conversion to
            ' succeed.
            If Not hasMissingFiles AndAlso (IncludedComponents And RecordComponent.Subtitle) > 0 AndAlso ObjRecord.ObjectType = ClkPackage.ObjectType.Video AndAlso ObjRecord.Chapters IsNot Nothing AndAlso ObjRecord.Chapters.Count > 0 Then
                For Each SubtitleKeyPairValue As KeyValuePair(Of Integer, CvdvAttachedFile) In ObjRecord.Chapters
                    Dim videoChapter As CvdvVideoChapter = SubtitleKeyPairValue.Value
                    If videoChapter.Subtitle IsNot Nothing AndAlso videoChapter.Subtitle.Exists = False Then
                        hasMissingFiles = True
                        Exit For
                    End If
                Next
            End If

            If hasMissingFiles Then
                filteredRecordList.Add(ObjRecord)
            End If
        Next

        Return filteredRecordList
    End Function

    ''' <summary>
    ''' Returns the categories of the filtered records plus every ancestor on their path to the
    ''' root, so the tree can connect each used category to the root. It is called only after
    ''' InitializeCategoryNodes has checked that key 0 exists.
    ''' </summary>
    Private Function GetFilteredCategoryList(filteredRecordList As List(Of CvdvRecord)) As List(Of CvCategory)
        Dim categoryList As List(Of CvCategory) = New List(Of CvCategory)()

        'Add categories used by the records
        For Each ObjRecord As CvdvRecord In filteredRecordList
            If ObjRecord.Category IsNot Nothing AndAlso categoryList.Contains(ObjRecord.Category) = False Then
                categoryList.Add(ObjRecord.Category)
            End If
        Next

        'Add missing path to the categories list
        Dim rootCategory As CvCategory = Me.CategoryData(0)
        ' Loops over a copy because AddMissingPathToCategoryList appends to categoryList, and
        ' changing a list while enumerating it throws.
        Dim cvCategoryList As List(Of CvCategory) = New List(Of CvCategory)(categoryList)
        For Each usedCategory As CvCategory In cvCategoryList
            AddMissingPathToCategoryList(usedCategory, rootCategory, categoryList)
        Next

        Return categoryList
    End Function

    ''' <summary>
    ''' Walks up Parent links from sourceCategory, adding each category not yet in the list. It
    ''' stops after adding destinationCategory or when a parent is Nothing. For example, a used
    ''' category C whose parent is B, whose parent is the root, adds B and the root; a later
    ''' category that shares B adds nothing new. IsNot compares references, so the walk stops only
    ''' at that exact root object.
    ''' </summary>
    Private Sub AddMissingPathToCategoryList(sourceCategory As CvCategory, destinationCategory As CvCategory, involvedCategoryList As List(Of CvCategory))
        If sourceCategory Is Nothing Then
            Return
        End If

        If involvedCategoryList.Contains(sourceCategory) = False Then
            involvedCategoryList.Add(sourceCategory)
        End If

        'process the parent category recursively till Root Category (i.e. Category with ID = 0 as parent
        If sourceCategory IsNot destinationCategory Then
            AddMissingPathToCategoryList(sourceCategory.Parent, destinationCategory, involvedCategoryList)
        End If
    End Sub

    ''' <summary>
    ''' Starts a fresh node map on each build, so nodes from a previous tree are never reused.
    ''' </summary>
    Private Sub InitializeCategoryNodes(filteredRecordList As List(Of CvdvRecord))
        categoryNodeList = New Dictionary(Of CvCategory, TreeNode)()

        If CategoryData IsNot Nothing AndAlso CategoryData.ContainsKey(0) Then
            Dim rootCategory As CvCategory = Me.CategoryData(0)
            Dim filteredCategoryList As List(Of CvCategory) = GetFilteredCategoryList(filteredRecordList)
            AddCategoryNodesToTree(Nothing, rootCategory, filteredCategoryList)
        End If
    End Sub

    ''' <summary>
    ''' Creates a node for the category under parentNode, or as the top node "My Library" when
    ''' parentNode is Nothing. It then recurses only into children present in the involved list, so
    ''' branches without missing files are left out. A category already in categoryNodeList is not
    ''' added again; its existing node is returned instead.
    ''' </summary>
    Private Function AddCategoryNodesToTree(ByVal parentNode As TreeNode, ByVal category As CvCategory, involvedCategoryList As List(Of CvCategory)) As TreeNode
        If category Is Nothing Then
            Return Nothing
        End If

        Dim categoryNode As TreeNode = Nothing
        If categoryNodeList.ContainsKey(category) = False Then
            If parentNode Is Nothing Then
                categoryNode = (New TreeNode() With {.Text = "My Library", .Tag = category, .ImageKey = "root", .SelectedImageKey = "root"})

                categoryNodeList.Add(category, categoryNode)
                Me.tvLibraryMissingRecords.Nodes.Add(categoryNode)
            Else
                categoryNode = (New TreeNode() With {.Text = category.Title, .Tag = category, .ImageKey = "category", .SelectedImageKey = "category"})

                categoryNodeList.Add(category, categoryNode)
                parentNode.Nodes.Add(categoryNode)
            End If

            If categoryNode IsNot Nothing AndAlso category.Children IsNot Nothing AndAlso category.Children.Count > 0 Then
                For Each childCategory As CvCategory In category.Children
                    If involvedCategoryList.Contains(childCategory) Then
                        AddCategoryNodesToTree(categoryNode, childCategory, involvedCategoryList)
                    End If
                Next
            End If
        Else
            categoryNode = categoryNodeList(category)
        End If

        Return categoryNode
    End Function

    Private Sub InitializeRecordNodes(filteredRecordList As List(Of CvdvRecord))
        For Each ObjRecord As CvdvRecord In filteredRecordList
            AddRecordNodesToTree(ObjRecord)
        Next
    End Sub

    ''' <summary>
    ''' Adds the record under its category's node with its record icon, then the missing cover
    ''' image, the chapter group and the resource group, in that order. It returns Nothing, adding
    ''' nothing, when the record has no category or its category got no node.
    ''' </summary>
    Private Function AddRecordNodesToTree(record As CvdvRecord) As TreeNode
        Dim recordNode As TreeNode = Nothing

        If record.Category IsNot Nothing AndAlso categoryNodeList.ContainsKey(record.Category) Then
            Dim categoryNode As TreeNode = categoryNodeList(record.Category)

            'Create Record node
            recordNode = (New TreeNode() With {.Text = record.Title, .Tag = record, .ImageKey = record.ObjectType.ToString(), .SelectedImageKey = record.ObjectType.ToString()})

            categoryNode.Nodes.Add(recordNode)

            'Add Cover Image node and chapter nodes to Record node
            AddCoverImageNode(recordNode, record)
            AddChapterNodes(recordNode, record)
            AddResourceNodes(recordNode, record)
        End If

        Return recordNode
    End Function

    ''' <summary>
    ''' Checks no IncludedComponents flag, so a record kept for any component also shows its missing
    ''' cover image. Returns Nothing when nothing was added.
    ''' </summary>
    Private Function AddCoverImageNode(recordNode As TreeNode, record As CvdvRecord) As TreeNode
        Dim coverImageNode As TreeNode = Nothing

        If record.CoverImage IsNot Nothing AndAlso record.CoverImage.Exists = False Then
            coverImageNode = New TreeNode() With {.Text = "Cover image", .Tag = record.CoverImage, .ImageKey = "coverimagebw", .SelectedImageKey = "coverimagebw"}
            recordNode.Nodes.Add(coverImageNode)
        End If

        Return coverImageNode
    End Function

    ''' <summary>
    ''' A chapter node is shown when the chapter is missing and Chapter is selected, or when
    ''' Subtitle is selected and it is a video chapter whose subtitle is missing. The icon tracks
    ''' the chapter itself: with Chapter off and Subtitle on, a present video chapter with a missing
    ''' subtitle appears with the colour "chapter" icon and one "subtitle file" child. Returns
    ''' Nothing when the record has no chapters; otherwise it returns the list of added nodes, which
    ''' may be empty.
    ''' </summary>
    Private Function AddChapterNodes(recordNode As TreeNode, record As CvdvRecord) As List(Of TreeNode)
        Dim chapterNodeList As List(Of TreeNode) = Nothing

        If record.Chapters IsNot Nothing AndAlso record.Chapters.Count > 0 Then
            chapterNodeList = New List(Of TreeNode)()
            Dim imgKey As String = Nothing

            For Each chapterKeyPairVal As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Chapters
                Dim isValidItem As Boolean = False
                Dim hasSubtitle As Boolean = False

                Dim chapter As CvdvAttachedFile = chapterKeyPairVal.Value
                If chapter.Exists = False Then
                    isValidItem = True
                    imgKey = record.ObjectType.ToString() & "chapterbw"
                Else
                    imgKey = record.ObjectType.ToString() & "chapter"
                End If

                ' Clearing the flag after the existence test means a missing chapter still picks
                ' the bw icon, which matters when its subtitle then makes it visible.
                If (IncludedComponents And RecordComponent.Chapter) = 0 Then
                    isValidItem = False
                End If

                If (IncludedComponents And RecordComponent.Subtitle) > 0 AndAlso TypeOf chapter Is CvdvVideoChapter Then
                    Dim videoChapter As CvdvVideoChapter = chapter

                    If videoChapter.Subtitle IsNot Nothing AndAlso videoChapter.Subtitle.Exists = False Then
                        isValidItem = True
                        hasSubtitle = True
                    End If
                End If

                If isValidItem Then
                    Dim chapterNode As TreeNode = New TreeNode() With {.Text = chapter.Title, .Tag = chapter, .ImageKey = imgKey, .SelectedImageKey = imgKey}
                    'add subtitle file under corresponding video chapter
                    If hasSubtitle Then
                        Dim subtitleNode As TreeNode = New TreeNode() With {.Text = "subtitle file", .Tag = DirectCast(chapter, CvdvVideoChapter).Subtitle, .ImageKey = "subtitlebw", .SelectedImageKey = "subtitlebw"}
                        chapterNode.Nodes.Add(subtitleNode)
                    End If

                    chapterNodeList.Add(chapterNode)
                End If
            Next

            ' The "Chapter" group node is added only when at least one chapter qualified, so a
            ' record never gets an empty group.
            If chapterNodeList.Count > 0 Then
                'Add missing Chapters title node 
                Dim chapterTitleNode As TreeNode = New TreeNode() With {.Text = "Chapter", .ImageKey = "chapterfolder", .SelectedImageKey = "chapterfolder"}
                chapterTitleNode.Nodes.AddRange(chapterNodeList.ToArray())

                recordNode.Nodes.Add(chapterTitleNode)
            End If
        End If

        Return chapterNodeList
    End Function

    ''' <summary>
    ''' Lists only missing resources, each under one "Resource" group node, without checking
    ''' IncludedComponents. Returns Nothing when the record has no resources; otherwise it returns
    ''' the list of added nodes, which may be empty.
    ''' </summary>
    Private Function AddResourceNodes(recordNode As TreeNode, record As CvdvRecord) As List(Of TreeNode)
        Dim resourceNodeList As List(Of TreeNode) = Nothing

        If record.Resources IsNot Nothing AndAlso record.Resources.Count > 0 Then
            resourceNodeList = New List(Of TreeNode)()

            For Each resourceKeyPairVal As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Resources
                Dim imgKey As String = Nothing
                Dim resource As CvdvAttachedFile = resourceKeyPairVal.Value
                If resource.Exists = False Then
                    ' Picks the file-type icon for the extension, e.g. ".docx" gives ".docxbw". An
                    ' extension without a registered icon, such as ".txt", falls back to the
                    ' generic resourcebw icon.
                    imgKey = resource.FileExtension & "bw"

                    If imgTree.Images.ContainsKey(imgKey) = False Then
                        imgKey = "resourcebw"
                    End If

                    Dim resourceNode As TreeNode = New TreeNode() With {.Text = resource.Title, .Tag = resource, .ImageKey = imgKey, .SelectedImageKey = imgKey}
                    resourceNodeList.Add(resourceNode)
                End If
            Next

            If resourceNodeList.Count > 0 Then
                Dim resourceTitleNode As TreeNode = New TreeNode() With {.Text = "Resource", .ImageKey = "resourcefolder", .SelectedImageKey = "resourcefolder"}
                resourceTitleNode.Nodes.AddRange(resourceNodeList.ToArray())
                recordNode.Nodes.Add(resourceTitleNode)
            End If
        End If

        Return resourceNodeList
    End Function
#End Region
End Class
End Namespace
