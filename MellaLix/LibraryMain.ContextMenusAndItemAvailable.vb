' Reports whether a library item, described as a list of object details, is currently loaded in
' this form. The objects' type flags are combined, then a category or series is looked up by key
' in contentNodeList. When both a series and a chapter are given, the answer instead comes from
' scanning chaptersListView for the chapter's id. The conditional imports choose one of two client
' namespaces at compile time.
#If USE_LIBRARY_API_SERVICE Then
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Api.Client.Factory
#Else
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.Components.Client.Factory
#End If

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
#Region "ContextMenu Handlers"
    ''' <summary>
    ''' WithEvents lets the context menus and their items below bind event handlers through Handles
    ''' clauses elsewhere in the class.
    ''' </summary>
    Friend WithEvents chaptersListViewContextMenu As ContextMenuStrip
    Friend WithEvents PlayChapterMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents AddChapterMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteChapterMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents RenameChapterMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents EditSubtitlesMenuItem As ToolStripMenuItem
    Friend WithEvents ResourceListViewContextMenu As ContextMenuStrip
    Friend WithEvents OpenResourceMenuItem As ToolStripMenuItem
    Friend WithEvents SaveResourceMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents AddResourceMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteResourceMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents RenameResurceMenuItem As ToolStripMenuItem
    Friend WithEvents CLKContextMenuStrip As ContextMenuStrip
    Friend WithEvents MoveCLKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RefreshCLKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteCLKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditCLKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RenameCLKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents updateCheckerMenuItem As MenuItem
    Friend WithEvents pnlNotificationBar As System.Windows.Forms.Panel
    Friend WithEvents MergeChaptersMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLocalCacheManager As System.Windows.Forms.MenuItem
    Friend WithEvents lblSeries As System.Windows.Forms.Label
    Friend WithEvents txtSeriesName As System.Windows.Forms.TextBox
    Friend WithEvents MergeCLKToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Public Function LibraryItemAvailable(ByVal objList As System.Collections.Generic.List(Of ElvaRia.CvControls.Interfaces.LibraryObjectDetails)) As Boolean Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView.LibraryItemAvailable
        ' The object types are summed and the total is then tested bit by bit as a set of flags.
        ' objList must not be Nothing.
        Dim objType As Integer = objList.Sum(Function(o) o.ObjectType)
        Dim objectFound As Boolean = False
        Dim strKey As String = Nothing

        ' Check for Category and Series
        If (objType And ElvaRia.CvControls.Interfaces.LibraryObjectTypes.Category) > 0 Then
            ' Category is checked before series, so a list holding both is looked up by its
            ' category. For example, id 7 gives the key "Category_7".
            Dim objCategoryDetail = objList.FirstOrDefault(Function(o) o.ObjectType = CvControls.Interfaces.LibraryObjectTypes.Category)
            strKey = String.Format("Category_{0}", objCategoryDetail.ObjectId)
        ElseIf (objType And ElvaRia.CvControls.Interfaces.LibraryObjectTypes.Series) > 0 Then
            Dim objSeriesDetail = objList.FirstOrDefault(Function(o) o.ObjectType = CvControls.Interfaces.LibraryObjectTypes.Series)
            ' A series is keyed by the CLK_PRESENTATION object type joined to the series id with
            ' an underscore.
            strKey = String.Format("{0}_{1}", FenviNor.ClkPackage.ObjectType.CLK_PRESENTATION, objSeriesDetail.ObjectId)
        End If

        ' strKey stays Nothing when neither flag is set, so the result remains False.
        If Not String.IsNullOrEmpty(strKey) AndAlso contentNodeList.ContainsKey(strKey) Then
            objectFound = True
        End If

        ' if there is series and chapter
        If (objType And ElvaRia.CvControls.Interfaces.LibraryObjectTypes.Series) > 0 AndAlso (objType And ElvaRia.CvControls.Interfaces.LibraryObjectTypes.Chapter) > 0 Then
            ' A series plus chapter pair discards the key lookup above. Only the chapter scan
            ' decides the result.
            objectFound = False

            ' find chapter
            Dim objChapterDetail = objList.FirstOrDefault(Function(o) o.ObjectType = CvControls.Interfaces.LibraryObjectTypes.Chapter)
            For Each chapterItem As ListViewItem In chaptersListView.Items
                Try
                    ' Each item's Tag holds a chapter id. A Tag that cannot convert to Integer
                    ' throws, and the empty Catch skips that item so the scan continues.
                    If CType(chapterItem.Tag, Integer) = objChapterDetail.ObjectId Then
                        objectFound = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        ' The result is False unless the key lookup or the chapter scan succeeded.
        Return objectFound
    End Function

#End Region

End Class
