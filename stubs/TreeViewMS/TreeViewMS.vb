' Stand-in for the third-party multi-select tree view TreeViewMS.TreeViewMS: a TreeView whose
' SelectedNodes holds every selected node (Ctrl+click adds or removes one, Shift+click takes the
' visible range from the last clicked node, a plain click selects one). Only the members the
' product calls.
Imports System.Collections
Imports System.Drawing
Imports System.Windows.Forms

Namespace TreeViewMS

    Public Class TreeViewMS
        Inherits TreeView

        Private _selectedNodes As New ArrayList()
        Private _firstNode As TreeNode

        ''' <summary>
        ''' The selected nodes, in the order they were selected. Setting it repaints the old and
        ''' the new selection; Nothing clears it.
        ''' </summary>
        Public Property SelectedNodes As ArrayList
            Get
                Return _selectedNodes
            End Get
            Set(ByVal value As ArrayList)
                UnpaintNodes(_selectedNodes)
                _selectedNodes = If(value, New ArrayList())
                PaintNodes(_selectedNodes)
            End Set
        End Property

        Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
            MyBase.OnBeforeSelect(e)
            Dim control = (ModifierKeys And Keys.Control) = Keys.Control
            ' A Ctrl+click on a selected node deselects it, and the tree's own selection stays put.
            If control AndAlso _selectedNodes.Contains(e.Node) Then
                e.Cancel = True
                UnpaintNode(e.Node)
                _selectedNodes.Remove(e.Node)
                Return
            End If
            If (ModifierKeys And Keys.Shift) <> Keys.Shift Then _firstNode = e.Node
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            Dim control = (ModifierKeys And Keys.Control) = Keys.Control
            Dim shift = (ModifierKeys And Keys.Shift) = Keys.Shift
            If control Then
                If Not _selectedNodes.Contains(e.Node) Then _selectedNodes.Add(e.Node)
            ElseIf shift AndAlso _firstNode IsNot Nothing Then
                Dim range As New ArrayList()
                Dim topNode = _firstNode
                Dim bottomNode = e.Node
                If bottomNode.Bounds.Y < topNode.Bounds.Y Then
                    topNode = e.Node
                    bottomNode = _firstNode
                End If
                Dim node = topNode
                While node IsNot Nothing
                    range.Add(node)
                    If node Is bottomNode Then Exit While
                    node = node.NextVisibleNode
                End While
                UnpaintNodes(_selectedNodes)
                _selectedNodes = range
            Else
                UnpaintNodes(_selectedNodes)
                _selectedNodes = New ArrayList() From {e.Node}
            End If
            PaintNodes(_selectedNodes)
            MyBase.OnAfterSelect(e)
        End Sub

        Private Sub PaintNodes(ByVal nodes As ArrayList)
            For Each node As TreeNode In nodes
                node.BackColor = SystemColors.Highlight
                node.ForeColor = SystemColors.HighlightText
            Next
        End Sub

        Private Sub UnpaintNodes(ByVal nodes As ArrayList)
            For Each node As TreeNode In nodes
                UnpaintNode(node)
            Next
        End Sub

        Private Sub UnpaintNode(ByVal node As TreeNode)
            node.BackColor = BackColor
            node.ForeColor = ForeColor
        End Sub

    End Class

End Namespace
