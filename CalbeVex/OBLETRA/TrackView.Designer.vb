Namespace OBLETRA
    Partial Public Class TrackView
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents ListView As System.Windows.Forms.ListView
        Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
        Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
        Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
        Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
        Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
        Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.ListView = New System.Windows.Forms.ListView()
            Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
            Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
            Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
            Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
            Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
            Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
            Me.SuspendLayout()
            '
            'ListView
            '
            Me.ListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
            Me.ListView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ListView.Location = New System.Drawing.Point(0, 0)
            Me.ListView.Name = "ListView"
            Me.ListView.Size = New System.Drawing.Size(712, 488)
            Me.ListView.TabIndex = 0
            Me.ListView.View = System.Windows.Forms.View.Details
            '
            'ColumnHeader1
            '
            Me.ColumnHeader1.Text = "Name"
            Me.ColumnHeader1.Width = 300
            '
            'ColumnHeader2
            '
            Me.ColumnHeader2.Text = "Category"
            '
            'ColumnHeader3
            '
            Me.ColumnHeader3.Text = "Progress"
            Me.ColumnHeader3.Width = 68
            '
            'ColumnHeader4
            '
            Me.ColumnHeader4.Text = "Status"
            '
            'ColumnHeader5
            '
            Me.ColumnHeader5.Text = "StartTime"
            Me.ColumnHeader5.Width = 96
            '
            'ColumnHeader6
            '
            Me.ColumnHeader6.Text = "Duration"
            Me.ColumnHeader6.Width = 83
            '
            'TrackView
            '
            Me.Controls.Add(Me.ListView)
            Me.Name = "TrackView"
            Me.Size = New System.Drawing.Size(712, 488)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
