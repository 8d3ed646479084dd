<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PredictiveTextBoxControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ListBox As System.Windows.Forms.ListBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TextBox As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox = New System.Windows.Forms.TextBox
        Me.ListBox = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'TextBox
        '
        Me.TextBox.Location = New System.Drawing.Point(0, 0)
        Me.TextBox.MaxLength = 255
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Size = New System.Drawing.Size(232, 20)
        Me.TextBox.TabIndex = 0
        Me.TextBox.Text = ""
        '
        'ListBox
        '
        Me.ListBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox.Location = New System.Drawing.Point(0, 18)
        Me.ListBox.Name = "ListBox"
        Me.ListBox.Size = New System.Drawing.Size(232, 184)
        Me.ListBox.TabIndex = 1
        Me.ListBox.TabStop = False
        Me.ListBox.Visible = False
        '
        'PredictiveTextBoxControl
        '
        Me.Controls.Add(Me.ListBox)
        Me.Controls.Add(Me.TextBox)
        Me.Name = "PredictiveTextBoxControl"
        Me.Size = New System.Drawing.Size(232, 208)
        Me.ResumeLayout(False)

    End Sub

End Class
