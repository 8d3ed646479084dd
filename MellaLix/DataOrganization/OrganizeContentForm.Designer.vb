Namespace DataOrganization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrganizeContentForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Me.hdlCtrlDataUpdater IsNot Nothing Then
                Me.hdlCtrlDataUpdater.Dispose()
            End If
            If Me.hdlCtrlDataCopier IsNot Nothing Then
                Me.hdlCtrlDataCopier.Dispose()
            End If
            If Me.hdlCtrlDataMover IsNot Nothing Then
                Me.hdlCtrlDataMover.Dispose()
            End If
            If Me.hdlCtrlDataLoader IsNot Nothing Then
                Me.hdlCtrlDataLoader.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OrganizeContentForm))
        Me.grpLibrary = New System.Windows.Forms.GroupBox()
        Me.btnMerge = New System.Windows.Forms.Button()
        Me.tvDestCategory = New System.Windows.Forms.TreeView()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnMove = New System.Windows.Forms.Button()
        Me.tvSourceContent = New TreeViewMS.TreeViewMS()
        Me.lblDestinationPath = New System.Windows.Forms.Label()
        Me.lblDestinationCategoryTitle = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tipMgr = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnContentTypeSelection = New System.Windows.Forms.Button()
        Me.grpLibrary.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLibrary
        '
        Me.grpLibrary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLibrary.Controls.Add(Me.btnMerge)
        Me.grpLibrary.Controls.Add(Me.tvDestCategory)
        Me.grpLibrary.Controls.Add(Me.btnCopy)
        Me.grpLibrary.Controls.Add(Me.btnMove)
        Me.grpLibrary.Controls.Add(Me.tvSourceContent)
        Me.grpLibrary.Controls.Add(Me.lblDestinationPath)
        Me.grpLibrary.Controls.Add(Me.lblDestinationCategoryTitle)
        Me.grpLibrary.Location = New System.Drawing.Point(12, 12)
        Me.grpLibrary.Name = "grpLibrary"
        Me.grpLibrary.Size = New System.Drawing.Size(869, 514)
        Me.grpLibrary.TabIndex = 0
        Me.grpLibrary.TabStop = False
        Me.grpLibrary.Text = "ElvaRia Publisher"
        '
        'btnMerge
        '
        Me.btnMerge.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnMerge.Location = New System.Drawing.Point(397, 317)
        Me.btnMerge.Name = "btnMerge"
        Me.btnMerge.Size = New System.Drawing.Size(75, 23)
        Me.btnMerge.TabIndex = 3
        Me.btnMerge.Text = "Merge - >"
        Me.btnMerge.UseVisualStyleBackColor = True
        '
        'tvDestCategory
        '
        Me.tvDestCategory.AllowDrop = True
        Me.tvDestCategory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvDestCategory.HideSelection = False
        Me.tvDestCategory.LabelEdit = True
        Me.tvDestCategory.Location = New System.Drawing.Point(478, 32)
        Me.tvDestCategory.Name = "tvDestCategory"
        Me.tvDestCategory.Size = New System.Drawing.Size(385, 476)
        Me.tvDestCategory.TabIndex = 6
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCopy.Location = New System.Drawing.Point(397, 259)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(75, 23)
        Me.btnCopy.TabIndex = 2
        Me.btnCopy.Text = "Copy - >"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnMove
        '
        Me.btnMove.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnMove.Location = New System.Drawing.Point(397, 201)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Size = New System.Drawing.Size(75, 23)
        Me.btnMove.TabIndex = 1
        Me.btnMove.Text = "Move ->"
        Me.btnMove.UseVisualStyleBackColor = True
        '
        'tvSourceContent
        '
        Me.tvSourceContent.AllowDrop = True
        Me.tvSourceContent.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvSourceContent.HideSelection = False
        Me.tvSourceContent.LabelEdit = True
        Me.tvSourceContent.Location = New System.Drawing.Point(6, 32)
        Me.tvSourceContent.Name = "tvSourceContent"
        Me.tvSourceContent.SelectedNodes = CType(resources.GetObject("tvSourceContent.SelectedNodes"), System.Collections.ArrayList)
        Me.tvSourceContent.Size = New System.Drawing.Size(385, 477)
        Me.tvSourceContent.TabIndex = 0
        '
        'lblDestinationPath
        '
        Me.lblDestinationPath.AutoEllipsis = True
        Me.lblDestinationPath.Location = New System.Drawing.Point(544, 11)
        Me.lblDestinationPath.Name = "lblDestinationPath"
        Me.lblDestinationPath.Size = New System.Drawing.Size(319, 23)
        Me.lblDestinationPath.TabIndex = 5
        Me.lblDestinationPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDestinationCategoryTitle
        '
        Me.lblDestinationCategoryTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDestinationCategoryTitle.AutoSize = True
        Me.lblDestinationCategoryTitle.Location = New System.Drawing.Point(475, 16)
        Me.lblDestinationCategoryTitle.Name = "lblDestinationCategoryTitle"
        Me.lblDestinationCategoryTitle.Size = New System.Drawing.Size(63, 13)
        Me.lblDestinationCategoryTitle.TabIndex = 4
        Me.lblDestinationCategoryTitle.Text = "Destination:"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(806, 532)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnContentTypeSelection
        '
        Me.btnContentTypeSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnContentTypeSelection.Location = New System.Drawing.Point(18, 532)
        Me.btnContentTypeSelection.Name = "btnContentTypeSelection"
        Me.btnContentTypeSelection.Size = New System.Drawing.Size(75, 23)
        Me.btnContentTypeSelection.TabIndex = 1
        Me.btnContentTypeSelection.Text = "Filter..."
        Me.btnContentTypeSelection.UseVisualStyleBackColor = True
        '
        'OrganizeContentForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(893, 567)
        Me.Controls.Add(Me.btnContentTypeSelection)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.grpLibrary)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(909, 605)
        Me.Name = "OrganizeContentForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Organise ElvaRia content"
        Me.grpLibrary.ResumeLayout(False)
        Me.grpLibrary.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Private WithEvents grpLibrary As System.Windows.Forms.GroupBox
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents btnCopy As System.Windows.Forms.Button
    Private WithEvents btnMove As System.Windows.Forms.Button
    Private WithEvents tvDestCategory As System.Windows.Forms.TreeView
    Private WithEvents tvSourceContent As TreeViewMS.TreeViewMS
    Private WithEvents lblDestinationCategoryTitle As System.Windows.Forms.Label
    Private WithEvents lblDestinationPath As System.Windows.Forms.Label
    Private WithEvents tipMgr As System.Windows.Forms.ToolTip
    Friend WithEvents btnContentTypeSelection As System.Windows.Forms.Button
    Private WithEvents btnMerge As System.Windows.Forms.Button

End Class
End Namespace
