<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerLoggingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.chkLogServerEvents = New System.Windows.Forms.CheckBox
        Me.btnClearEventLog = New System.Windows.Forms.Button
        Me.btnClearRequestLog = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(265, 25)
        Me.lblTitle.TabIndex = 9
        Me.lblTitle.Text = "Server Logging Settings"
        '
        'chkLogServerEvents
        '
        Me.chkLogServerEvents.AutoSize = True
        Me.chkLogServerEvents.Location = New System.Drawing.Point(20, 46)
        Me.chkLogServerEvents.Name = "chkLogServerEvents"
        Me.chkLogServerEvents.Size = New System.Drawing.Size(114, 17)
        Me.chkLogServerEvents.TabIndex = 10
        Me.chkLogServerEvents.Text = "Log Server Events"
        Me.chkLogServerEvents.UseVisualStyleBackColor = True
        '
        'btnClearEventLog
        '
        Me.btnClearEventLog.Location = New System.Drawing.Point(20, 69)
        Me.btnClearEventLog.Name = "btnClearEventLog"
        Me.btnClearEventLog.Size = New System.Drawing.Size(121, 23)
        Me.btnClearEventLog.TabIndex = 11
        Me.btnClearEventLog.Text = "Clear Event History"
        Me.btnClearEventLog.UseVisualStyleBackColor = True
        '
        'btnClearRequestLog
        '
        Me.btnClearRequestLog.Location = New System.Drawing.Point(147, 69)
        Me.btnClearRequestLog.Name = "btnClearRequestLog"
        Me.btnClearRequestLog.Size = New System.Drawing.Size(121, 23)
        Me.btnClearRequestLog.TabIndex = 12
        Me.btnClearRequestLog.Text = "Clear Usage History"
        Me.btnClearRequestLog.UseVisualStyleBackColor = True
        '
        'ServerLoggingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.btnClearRequestLog)
        Me.Controls.Add(Me.btnClearEventLog)
        Me.Controls.Add(Me.chkLogServerEvents)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "ServerLoggingPanel"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblTitle As System.Windows.Forms.Label
    Private WithEvents chkLogServerEvents As System.Windows.Forms.CheckBox
    Private WithEvents btnClearEventLog As System.Windows.Forms.Button
    Private WithEvents btnClearRequestLog As System.Windows.Forms.Button
End Class
