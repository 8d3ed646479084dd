''' <summary>
''' Models one node of a category tree, linked to its parent and holding a list of children.
''' MetaValue calls GetMetaValue, which passes the string from GetMetaValueSeed to
''' CvCalculator.Md5CalcStr to get a value used for etags. Overriding GetMetaValue changes the
''' hashing but keeps the seed. ParentID and Name are read-only views over Parent and Title.
''' </summary>
Public Class CvCategory
    Implements ICvCategory

    ''' <summary>
    ''' ID of the parent category; -1 for the root, which has none.
    ''' </summary>
    Public ReadOnly Property ParentID() As Integer
        Get
            Return If(Parent Is Nothing, -1, Parent.ID)
        End Get
    End Property

    Public Property Parent() As ICvCategory Implements ICvCategory.Parent
    Public Property ID() As Integer Implements ICvCategory.ID
    ''' <summary>
    ''' Mirrors Title and has no backing value of its own.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Title
        End Get
    End Property

    Public Property Title() As String Implements ICvCategory.Title
    Public Property HomeStatus() As Integer Implements ICvCategory.HomeStatus
    Public Property PermissionValue() As Integer Implements ICvCategory.PermissionValue
    Public Property Children() As List(Of ICvCategory) Implements ICvCategory.Children
    ''' <summary>
    ''' Recomputed on every read, so a change to Title, ID or any ancestor shows up at once.
    ''' </summary>
    Public ReadOnly Property MetaValue() As String
        Get
            Return GetMetaValue()
        End Get
    End Property

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

        ID = 0
        Parent = Nothing
        ' Children starts as an empty list rather than Nothing, so callers can add to it straight
        ' away.
        Children = New List(Of ICvCategory)
        Title = String.Empty
        PermissionValue = 0
        HomeStatus = 0

    End Sub

    ''' <summary>
    ''' For generating etag.
    ''' </summary>
    Protected Overridable Function GetMetaValue() As String

        Dim strMd5 As String = Nothing
        Using myCalculator = New CvCalculator
            strMd5 = myCalculator.Md5CalcStr(GetMetaValueSeed())
        End Using
        Return strMd5
    End Function

    ''' <summary>
    ''' For generating etag.
    ''' </summary>
    Public Function GetMetaValueSeed() As String

        Dim strSeed As String = String.Empty
        ' This variable is typed as CvCategory, so stepping to a Parent that is some other
        ' ICvCategory implementation fails the implicit cast at runtime.
        Dim categoryItem As CvCategory = Me

        ' Walks upward from this node. A node with ID 0 or below ends the walk, so a freshly
        ' constructed category yields an empty seed.
        While categoryItem IsNot Nothing AndAlso categoryItem.ID > 0
            ' Prepends, so the root-most ancestor comes first: ID 5 titled B under ID 2 titled A
            ' gives 2A5B. An untitled node adds nothing, but the walk continues past it.
            If Not String.IsNullOrEmpty(categoryItem.Title) Then strSeed = String.Format("{0}{1}{2}", categoryItem.ID, categoryItem.Title, strSeed)
            If categoryItem.Parent IsNot Nothing AndAlso categoryItem.Parent.ID > 0 Then
                ' Stops at a node whose parent has its own ID, which would otherwise repeat the
                ' same step forever.
                If categoryItem.ID = categoryItem.Parent.ID Then Exit While
                categoryItem = categoryItem.Parent
            Else
                categoryItem = categoryItem.Parent
            End If
        End While

        Return strSeed
    End Function

End Class
