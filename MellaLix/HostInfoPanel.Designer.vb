<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HostInfoPanel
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
        Me.lblHostNameTitle = New System.Windows.Forms.Label()
        Me.lblHostName = New System.Windows.Forms.Label()
        Me.cmbHostIpList = New System.Windows.Forms.ComboBox()
        Me.lblHostIPTitle = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblHostNameTitle
        '
        Me.lblHostNameTitle.AutoSize = True
        Me.lblHostNameTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblHostNameTitle.Name = "lblHostNameTitle"
        Me.lblHostNameTitle.Size = New System.Drawing.Size(100, 13)
        Me.lblHostNameTitle.TabIndex = 0
        Me.lblHostNameTitle.Text = "Current Host Name:"
        '
        'lblHostName
        '
        Me.lblHostName.Location = New System.Drawing.Point(109, 0)
        Me.lblHostName.Name = "lblHostName"
        Me.lblHostName.Size = New System.Drawing.Size(148, 26)
        Me.lblHostName.TabIndex = 1
        '
        'cmbHostIpList
        '
        Me.cmbHostIpList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHostIpList.FormattingEnabled = True
        Me.cmbHostIpList.Location = New System.Drawing.Point(112, 29)
        Me.cmbHostIpList.Name = "cmbHostIpList"
        Me.cmbHostIpList.Size = New System.Drawing.Size(145, 21)
        Me.cmbHostIpList.TabIndex = 2
        '
        'lblHostIPTitle
        '
        Me.lblHostIPTitle.AutoSize = True
        Me.lblHostIPTitle.Location = New System.Drawing.Point(3, 32)
        Me.lblHostIPTitle.Name = "lblHostIPTitle"
        Me.lblHostIPTitle.Size = New System.Drawing.Size(64, 13)
        Me.lblHostIPTitle.TabIndex = 3
        Me.lblHostIPTitle.Text = "Host IP List:"
        '
        'HostInfoPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblHostIPTitle)
        Me.Controls.Add(Me.cmbHostIpList)
        Me.Controls.Add(Me.lblHostName)
        Me.Controls.Add(Me.lblHostNameTitle)
        Me.Name = "HostInfoPanel"
        Me.Size = New System.Drawing.Size(277, 61)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblHostNameTitle As System.Windows.Forms.Label
    Private WithEvents lblHostName As System.Windows.Forms.Label
    Private WithEvents cmbHostIpList As System.Windows.Forms.ComboBox
    Private WithEvents lblHostIPTitle As System.Windows.Forms.Label

End Class
