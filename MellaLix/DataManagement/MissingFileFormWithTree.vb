' Shows a tree of records with missing files. The caller passes categories, records and a
' component selection to SetData, which hands them to tvLibrary and builds the tree. The Select
' More dialog lets the user change the selection, and the tree is rebuilt only when that selection
' differs from the current one.
Imports ElvaRia.Library.Components.Client
Imports System.Collections.Generic
Imports ElvaRia.PublisherLite.Component.Contract
Imports ElvaRia.Library.Utilities.Contracts.Dto

Namespace DataManagement
Friend Class MissingFileFormWithTree

    ''' <summary>
    ''' All three inputs are assigned before BuildTree, which runs once at the end so the build sees
    ''' the categories, records and components together.
    ''' </summary>
    Public Sub SetData(ByVal categoryList As Dictionary(Of Integer, FenviNor.CvCategory), ByVal recordList As List(Of CvdvRecord), ByVal includedComponents As RecordComponent)
        tvLibrary.CategoryData = categoryList
        tvLibrary.RecordData = recordList
        tvLibrary.IncludedComponents = includedComponents
        tvLibrary.BuildTree()
    End Sub

    Private Sub MissingFileFormWithTree_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        btnRestore.Visible = False
        btnExport.Visible = False
    End Sub

    Private Sub btnSelectMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectMore.Click
        Using frm As New MissingRecordDisplayOptions()
            ' The dialog is seeded with the current components so that the comparison below reacts
            ' only to a real change.
            frm.IncludedComponents = tvLibrary.IncludedComponents
            frm.StartPosition = FormStartPosition.CenterParent
            frm.ShowDialog(Me)

            ' The comparison runs however the dialog was closed, since its result is not checked,
            ' and it skips a rebuild when the selection is unchanged.
            If frm.IncludedComponents <> tvLibrary.IncludedComponents Then
                tvLibrary.IncludedComponents = frm.IncludedComponents
                tvLibrary.BuildTree()
            End If
        End Using
    End Sub

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click

    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
End Namespace
