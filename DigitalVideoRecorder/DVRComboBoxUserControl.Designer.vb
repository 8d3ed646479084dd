<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DVRComboBoxUserControl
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
        Me.dropDownButton = New DigitalVideoRecorder.DVRButton()
        Me.tunerInputComboBox = New DigitalVideoRecorder.DVRComboBox()
        Me.SuspendLayout()
        '
        'dropDownButton
        '
        Me.dropDownButton.BackgroundImage = My.Resources.button_with_arrow
        Me.dropDownButton.BackgroundImageDisabled = Nothing
        Me.dropDownButton.BackgroundImageEnabled = Nothing
        Me.dropDownButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.dropDownButton.FlatAppearance.BorderSize = 0
        Me.dropDownButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.dropDownButton.Location = New System.Drawing.Point(385, 0)
        Me.dropDownButton.Name = "dropDownButton"
        Me.dropDownButton.Size = New System.Drawing.Size(24, 24)
        Me.dropDownButton.TabIndex = 2
        Me.dropDownButton.TabStop = False
        Me.dropDownButton.TextToDraw = ""
        Me.dropDownButton.UseVisualStyleBackColor = True
        '
        'tunerInputComboBox
        '
        Me.tunerInputComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.tunerInputComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.tunerInputComboBox.DropDownHeight = 324
        Me.tunerInputComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tunerInputComboBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tunerInputComboBox.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tunerInputComboBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.tunerInputComboBox.FormattingEnabled = True
        Me.tunerInputComboBox.IntegralHeight = False
        Me.tunerInputComboBox.ItemHeight = 16
        Me.tunerInputComboBox.LastAcceptedSelectedIndex = -1
        Me.tunerInputComboBox.Location = New System.Drawing.Point(1, 1)
        Me.tunerInputComboBox.Margin = New System.Windows.Forms.Padding(0)
        Me.tunerInputComboBox.MaxDropDownItems = 21
        Me.tunerInputComboBox.Name = "tunerInputComboBox"
        Me.tunerInputComboBox.Size = New System.Drawing.Size(409, 22)
        Me.tunerInputComboBox.TabIndex = 0
        Me.tunerInputComboBox.TabStop = False
        Me.tunerInputComboBox.TunerFriendlyID = CType(0, Byte)
        Me.tunerInputComboBox.TunerSwitchState = DigitalVideoRecorder.TunerInputStates.Idle
        '
        'DVRComboBoxUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.BackgroundImage = My.Resources.white_drop_down_area
        Me.Controls.Add(Me.dropDownButton)
        Me.Controls.Add(Me.tunerInputComboBox)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.Name = "DVRComboBoxUserControl"
        Me.Size = New System.Drawing.Size(409, 23)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tunerInputComboBox As DigitalVideoRecorder.DVRComboBox
    Friend WithEvents dropDownButton As DigitalVideoRecorder.DVRButton
End Class
