Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LearningObjectPreviewPanel
    Inherits System.Windows.Forms.UserControl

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

    Friend WithEvents LOPreviewAxWebBrowser As AxSHDocVw.AxWebBrowser

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LearningObjectPreviewPanel))
        Me.LOPreviewAxWebBrowser = New AxSHDocVw.AxWebBrowser
        CType(Me.LOPreviewAxWebBrowser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LOPreviewAxWebBrowser
        '
        Me.LOPreviewAxWebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LOPreviewAxWebBrowser.Enabled = True
        Me.LOPreviewAxWebBrowser.Location = New System.Drawing.Point(0, 0)
        Me.LOPreviewAxWebBrowser.OcxState = CType(resources.GetObject("LOPreviewAxWebBrowser.OcxState"), System.Windows.Forms.AxHost.State)
        Me.LOPreviewAxWebBrowser.Size = New System.Drawing.Size(328, 272)
        Me.LOPreviewAxWebBrowser.TabIndex = 0
        '
        'LearningObjectPreviewPanel
        '
        Me.Controls.Add(Me.LOPreviewAxWebBrowser)
        Me.Name = "LearningObjectPreviewPanel"
        Me.Size = New System.Drawing.Size(328, 272)
        CType(Me.LOPreviewAxWebBrowser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
