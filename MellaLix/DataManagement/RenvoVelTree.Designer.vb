Namespace DataManagement
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenvoVelTree
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tvLibraryMissingRecords = New System.Windows.Forms.TreeView()
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tvLibrary
        '
        Me.tvLibraryMissingRecords.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvLibraryMissingRecords.Location = New System.Drawing.Point(0, 0)
        Me.tvLibraryMissingRecords.Name = "tvLibrary"
        Me.tvLibraryMissingRecords.Size = New System.Drawing.Size(347, 371)
        Me.tvLibraryMissingRecords.TabIndex = 0
        '
        'imgTree
        '
        Me.imgTree.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgTree.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgTree.TransparentColor = System.Drawing.Color.Transparent
        '
        'RenvoVelTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tvLibraryMissingRecords)
        Me.Name = "RenvoVelTree"
        Me.Size = New System.Drawing.Size(347, 371)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents tvLibraryMissingRecords As System.Windows.Forms.TreeView
    Private WithEvents imgTree As System.Windows.Forms.ImageList

End Class
End Namespace
