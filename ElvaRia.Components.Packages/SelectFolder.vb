Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class SelectFolder

    Public folderID As Integer

    Private db As Database

    Public Sub New()
        MyBase.New()

        Me.db = New Database()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    Public Sub New(ByVal dbPath As String)

        MyBase.New()

        Me.db = New Database(dbPath)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Private Sub SelectFolder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' connect to database
        Dim cn As OleDbConnection = db.GetConnection
        If cn Is Nothing Then
            Me.Close()
            Exit Sub
        End If

        cn.Open()

        Try
            folderTreeView.BeginUpdate()
            Dim nodeCategory As Object = New TreeNode

            ' add library root node
            With nodeCategory
                .ImageIndex = 2
                .SelectedImageIndex = 2
                .Text = "Video Library"
                .Tag = 0
            End With
            folderTreeView.Nodes.Add(nodeCategory)
            AddSubFolder(nodeCategory, 0, cn)
            folderTreeView.Nodes(0).Expand()
            folderTreeView.EndUpdate()

        Finally
            cn.Close()
            cn.Dispose()
        End Try

    End Sub

    Public Sub AddSubFolder(ByVal catParentNode As Object, ByVal parentID As Object, ByVal cn As Object)

        ' create new command and set properties
        Dim selectCatsCmd As String = "SELECT * FROM CV_Categories WHERE ParentID=@ParentID ORDER BY CategoryTitle;"
        Dim Command As New OleDbCommand(selectCatsCmd, cn)
        Command.Parameters.Add(New OleDbParameter("@ParentID", OleDbType.Integer))
        Command.Parameters("@ParentID").Value = parentID
        Command.CommandTimeout = 30

        ' create new data adapter and data set
        Dim da As New OleDbDataAdapter
        da.SelectCommand = Command

        Dim ds As New DataSet

        ' fill dataset with the data gathered in the adapter
        da.Fill(ds, "SubCategories")

        ' link dataset to datatable
        Dim subCategories As DataTable = ds.Tables("SubCategories")
        Dim Row As DataRow

        If Not subCategories Is Nothing Then
            For Each Row In subCategories.Rows
                Dim node As Object = New System.Windows.Forms.TreeNode

                With node
                    .ImageIndex = 1
                    .SelectedImageIndex = 1
                    .Text = Row("CategoryTitle")
                    .Tag = Row("ID")
                End With

                catParentNode.Nodes.Add(node)

                AddSubFolder(node, Row("ID"), cn)
            Next

        End If

    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Try
            ' set folder variable
            folderID = setFolder()
            If folderID = 0 Then
                Exit Sub
            Else
                ' close dialog
                Me.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Function setFolder() As Integer

        Dim newFolderID As Integer

        ' check if a folder is selected
        If Not Me.folderTreeView.SelectedNode Is Nothing AndAlso Me.folderTreeView.SelectedNode.ImageIndex = "1" Then

            'set folder selected

            Try
                newFolderID = Me.folderTreeView.SelectedNode.Tag
            Catch ex As Exception

            End Try

        Else
            MsgBox("Please select a folder and then try again.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
            Return Nothing
        End If

        Return newFolderID
    End Function

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    Public Property DescriptionLabelText() As String
        Get
            Return descriptionLabel.Text
        End Get

        Set(ByVal Value As String)
            descriptionLabel.Text = Value
        End Set
    End Property

    Public Property Database() As Database
        Get
            Return db
        End Get
        Set(ByVal Value As Database)
            db = Value
        End Set
    End Property
End Class
