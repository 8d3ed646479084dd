' Dialog that asks for a name for a merged virtual chapter and rejects a name that is empty or
' already used by a selected chapter. The constructor stores the chapters to check against, and
' the OK handler cleans the text and keeps the dialog open on any rejection.
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Res
Imports System.Text.RegularExpressions
Public Class VirtualChapterName
    Public Property NewChapterName As String

    Private selectedChapters As MediaChapterCollection

    Public Sub New(selection As MediaChapterCollection)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        selectedChapters = selection

    End Sub

    Private Sub pbOK_Click(sender As Object, e As EventArgs) Handles pbOK.Click
        ' Trims the text, then removes every character outside printable ASCII (space to tilde),
        ' so a name made only of such characters becomes empty.
        NewChapterName = Regex.Replace(txtChapterName.Text.Trim(), "[^\u0020-\u007E]", "")

        If String.IsNullOrEmpty(NewChapterName) Then
            MsgBox("Please enter a new chapter name to continue to merge non-continuous audio chapters.",
                    MsgBoxStyle.Information, Me.Text)
            ' Setting DialogResult to None keeps the form open so the user can try again.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        If Not String.IsNullOrEmpty(NewChapterName) Then
            For Each selectedChapter As MediaChapter In selectedChapters
                If selectedChapter.IsVirtualChapter() AndAlso selectedChapter.VirtualChapter.Equals(NewChapterName, StringComparison.InvariantCultureIgnoreCase) Then
                    MsgBox("The chapter name you entered already exists in current chapters. Please enter a new chapter name to continue to merge non-continuous audio chapters.",
                    MsgBoxStyle.Information, Me.Text)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Return
                End If
            Next
        End If
    End Sub

    Private Sub VirtualChapterName_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.txtChapterName.Focus()
    End Sub
End Class
