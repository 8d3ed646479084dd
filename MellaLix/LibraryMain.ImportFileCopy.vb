' Finishes asynchronous package imports for the library form and chains the next one. When an
' importer reports completion, the handler moves onto the tree view's thread, selects the parent
' node, then adds and selects the new record node, refreshes record content and status, and stores
' the node in contentNodeList. Both the completion and abort handlers clear the form's current
' importer and then try to start the next file in the finished importer's patch list, so a list of
' packages is imported one after another. A shared helper moves cached data from a package file
' into the library cache, and a key handler routes the Delete key by the selected node's tag.
#Region " Imports "


Imports System.Management

Imports ElvaRia
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Components.CommonFolder

Imports FenviNor
Imports ElvaRia.Upload.Components
Imports System.Data.SqlClient
Imports ElvaRia.Api.Client

#End Region

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView
    Implements System.IServiceProvider

#Region " Member Variables "

#Region " Package Import Support "

#End Region

#End Region

#Region "Cache"

    ''' <summary>
    ''' Reads the package at lpSrcClkPkgPath and hands it to a cache writer built on the library
    ''' database and data paths. Any failure is logged and swallowed, so callers get no signal that
    ''' caching failed.
    ''' </summary>
    Public Shared Sub UpdateRecordCacheData(ByVal intRecordId As Integer, ByVal lpSrcClkPkgPath As String)
        ' source clk package
        Dim objSrcClkPkg As FenviNor.ClkPackage = Nothing
        Try
            ' read source clk package
            objSrcClkPkg = New FenviNor.ClkPackage()
            objSrcClkPkg.ReadClk(lpSrcClkPkgPath, False)

            ' copy all cached data from temp clk package to library data folder
            Using objCacheWriter As CvCache.CvdbCacheWriter = New CvCache.CvdbCacheWriter(LibraryDatabasePath, DataPath) With {
                    .LocalCacheDataPath = LocalCachePath
                }

                objCacheWriter.MoveCachedData(objSrcClkPkg)
            End Using
        Catch ex As Exception
            ' an exception occured in UpdateRecordCacheData, ignored
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{22FE90FB-7FA8-4e45-885A-02B098978F57}")
        Finally
            ' removing temp clk package if there is no longer used
            If objSrcClkPkg IsNot Nothing Then
                ' Dispose runs in Finally, so the package is released whether reading or moving
                ' succeeded or threw; it stays Nothing only if the constructor itself failed.
                objSrcClkPkg.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region "Package Import Support"

    ''' <summary>
    ''' Runs on the tree view's thread through Invoke from OnFileCopyCompleteAsync, after the
    ''' importer's parent node has been selected.
    ''' </summary>
    Private Sub FinishFileCopyAsync()
        Try
            Me.txtSelectedRecordId.Text = Me.packageImporterAsync.NewRecordID.ToString
            ' The node is added under the current selection before SelectedNode is reassigned, so
            ' it attaches to the parent chosen by the completion handler and is then the node that
            ' gets expanded.
            Me.libraryTreeView.SelectedNode.Nodes.Add(Me.packageImporterAsync.GetNewNode)
            Me.libraryTreeView.SelectedNode = Me.packageImporterAsync.GetNewNode
            Me.node = Me.packageImporterAsync.GetNewNode()
            Me.libraryTreeView.SelectedNode.Expand()
            Me.Cursor = Cursors.Default

            Me.GetService(Of DirectLibraryDataSource)().LoadRecordBriefContent()

            CountSyncAudioVideosAndUpdateStatusLabel(True)
            Try
                Dim newNode = Me.packageImporterAsync.GetNewNode()
                ' The key joins the content object type and the new record id; for record 42 it
                ' comes out as "Content_42".
                Dim newKey = String.Format("{0}_{1}", ClkPackage.ObjectType.Content, Me.packageImporterAsync.NewRecordID)
                ' An existing entry with the same key is replaced instead of raising a
                ' duplicate-key error, and any failure here is silently ignored so it cannot
                ' trigger the import error message.
                If Not contentNodeList.ContainsKey(newKey) Then
                    contentNodeList.Add(newKey, newNode)
                Else
                    ' override it
                    contentNodeList(newKey) = newNode
                End If
            Catch
            End Try
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(String.Format("An error has occurred while importing, please restart ElvaRia Publisher. If the problem persists, contact technical support. Error: -1061{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Critical, Me.Text)
        End Try
        ' Cleared whether or not the steps above succeeded.
        Me.packageImporterAsync = Nothing
    End Sub

    ''' <summary>
    ''' The local variable shadows the field and keeps the finished importer, so its file name and
    ''' patch list are still available after the field is cleared.
    ''' </summary>
    Private Sub OnFileCopyCompleteAsync(ByVal sender As Object, ByVal e As CVPackageImporterAsync.ImportCompletedEventArgs)
        Dim packageImporterAsync As CVPackageImporterAsync
        packageImporterAsync = CType(sender, CVPackageImporterAsync)
        Try
            Dim d As New FinishFileCopyDelegate(AddressOf Me.FinishFileCopyAsync)
            ' The parent is selected first so that FinishFileCopyAsync adds the new node under the
            ' importer's target, not under whatever happens to be selected now.
            Me.libraryTreeView.Invoke(New MethodInvoker(Sub() Me.libraryTreeView.SelectedNode = e.ParentNode))
            Me.libraryTreeView.Invoke(d)
            ' Cleared before TryToStartAnotherImport, which may store the next importer in this
            ' field; clearing it afterwards would drop the new job.
            Me.packageImporterAsync = Nothing
            Me.TryToStartAnotherImport(packageImporterAsync)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B1B77BDD-1660-41AF-88B7-4976FCBEF9DF}")
            Me.Cursor = Cursors.Default
            MsgBox(String.Format("An error has occurred while importing, please restart ElvaRia Publisher. If the problem persists, contact technical support. Error:-1062{0}" & vbCrLf & "Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Critical, Me.Text)
            Me.packageImporterAsync = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' After logging and showing the error, the chain still continues with the next file in the
    ''' patch list, so one failed package does not stop the remaining ones.
    ''' </summary>
    Private Sub OnFileCopyAbortedAsync(ByVal sender As Object, ByVal e As ProcessAbortedEventArgs)
        Dim packageImporterAsync As CVPackageImporterAsync
        packageImporterAsync = CType(sender, CVPackageImporterAsync)
        Try
            Log.LoggerManager(Of GeneralLogger).RecordMessage(e.Exception, String.Format("error occurred while importing package {0}", packageImporterAsync.FileName), "{BEB12D13-AB71-4652-A661-8EBB56F132D7}")
            MessageBox.Show(Me, String.Format("error occurred while importing package {0}. error: {1}", packageImporterAsync.FileName, e.Exception.Message), "{D6E6A0F6-430F-4874-9835-9279501992F2}")
            Me.packageImporterAsync = Nothing
            Me.TryToStartAnotherImport(packageImporterAsync)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{70E447AE-250A-4EA2-A164-8E742D906AF6}")
            Me.packageImporterAsync = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a new importer was created and started. It finds the finished file in
    ''' its patch list and walks forward; with [a, b, c] and a finished, b is tried, and if
    ''' CreatePackageFileImporter returns Nothing for b, c is tried next. It returns False when
    ''' there is no list, when the file is not in it, or when it was the last entry.
    ''' </summary>
    Private Function TryToStartAnotherImport(ByVal finishedImporter As CVPackageImporterAsync) As Boolean
        Dim isStartedNewJob As Boolean
        Dim lpFileName As String
        Dim objSelNode As TreeNode
        Dim objPatchFileList As List(Of String)

        lpFileName = finishedImporter.FileName
        objSelNode = finishedImporter.SelectedNode
        objPatchFileList = finishedImporter.PatchFileList

        If objPatchFileList Is Nothing Then
            Return False
        End If

        Dim idx As Integer

        idx = objPatchFileList.IndexOf(lpFileName)
        If idx < 0 Then
            Return False
        End If

        If idx + 1 >= objPatchFileList.Count Then
            ' no more package to import
            Return False
        End If

        ' try to start import next package
        For i As Int32 = idx + 1 To objPatchFileList.Count - 1

            Dim lpPatchFilePath As String = objPatchFileList(i)

            Dim newImporter As CVPackageImporterAsync
            newImporter = Me.CreatePackageFileImporter(lpPatchFilePath, objSelNode, objPatchFileList)


            If newImporter IsNot Nothing Then
                ' The new importer carries the same list and node, so its own completion or abort
                ' continues the chain.
                newImporter.CopyElvaRiaFilesAsync()
                packageImporterAsync = newImporter
                Return True
            End If
        Next

        Return False
    End Function

#End Region

    Private Sub treeviewkeyactions(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles libraryTreeView.KeyDown

        If e.KeyCode <> Keys.Delete Then
            Exit Sub
        End If

        ' Handled is set before the checks, so Delete on a folder, the root or an empty selection
        ' is consumed without any action.
        e.Handled = True

        Dim selectedNode = libraryTreeView.SelectedNode

        If selectedNode Is Nothing OrElse TypeOf (selectedNode.Tag) Is IFolder OrElse selectedNode.Tag Is RootFolder.Instance Then
            Return
        End If

        ' CLK-tagged nodes go to DeleteWorkingFolderItem; any other tag is removed through
        ' RemoveNodeItem using the form's DirectLibraryDataSource service.
        If TypeOf (selectedNode.Tag) Is CLK Then
            DeleteWorkingFolderItem()
            Return
        End If

        RemoveNodeItem(Me.GetService(Of DirectLibraryDataSource))

    End Sub

End Class
