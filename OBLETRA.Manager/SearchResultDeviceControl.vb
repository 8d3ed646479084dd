' Builds a row of device buttons, one per device, placed to the right of PictureBox2. The
' constructor checks the count, reserves one list slot per device, then calls ResizeControl, which
' creates each button and fills its slot by index. All buttons start disabled until a caller
' enables them by index. Clicks on any button are forwarded through the single DeviceButtonClicked
' event.
Option Strict On
Option Explicit On
Option Infer On

Partial Public Class SearchResultDeviceControl
    Inherits UserControl

#Region " Properties "
    ''' <summary>
    ''' Set once in the constructor; it decides how many buttons are built and which layout is used.
    ''' </summary>
    Public Property TotalDeviceNumber As Integer = 0
    Public Property DeviceButtonList As List(Of Button) = New List(Of Button)

#End Region

#Region " Events "
    Public Event DeviceButtonClicked As EventHandler

#End Region

#Region " Methods "
    Public Sub New(numberOfDevices As Integer)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        TotalDeviceNumber = numberOfDevices
        ' Zero, one or negative counts throw before any button exists, so a built control always
        ' holds at least two buttons.
        If TotalDeviceNumber < 2 Then
            Throw (New Exception("Detected less than " & TotalDeviceNumber.ToString() & " 24-7 devices."))
        Else
            ' The Nothing placeholders let ResizeControl assign each button by index, keeping one
            ' slot per device in device order.
            For i = 0 To TotalDeviceNumber - 1
                DeviceButtonList.Add(Nothing)
            Next
        End If
        ResizeControl()
    End Sub

    ''' <summary>
    ''' Resize the control width, create required buttons.
    ''' </summary>
    Private Sub ResizeControl()
        Dim count As Integer = 0
        Dim leftMargin As Integer = 20
        Dim buttonWidth As Integer = 138
        ' Three or more devices use narrower buttons and tighter spacing, and shrink PictureBox2
        ' by 30 pixels first, so the smaller width feeds the positions below.
        If TotalDeviceNumber >= 3 Then
            leftMargin = 4
            buttonWidth = 106
            PictureBox2.Width -= 30
        End If

        For i = 0 To TotalDeviceNumber - 1
            Dim deviceButton As New CV247Button() With {.Enabled = False}
            deviceButton.Anchor = System.Windows.Forms.AnchorStyles.Right
            deviceButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            deviceButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
            deviceButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
            deviceButton.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
            deviceButton.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
            deviceButton.Size = New System.Drawing.Size(buttonWidth, 26)
            ' Each button starts 10 pixels past PictureBox2's right edge, shifted by one button
            ' width plus margin per earlier button. With two devices, the second starts 10 + 138 +
            ' 20 = 168 pixels past that edge.
            deviceButton.Location = New Point(PictureBox2.Location.X + PictureBox2.Width + 10 + (count * deviceButton.Width) + (count * leftMargin), 0)
            deviceButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
            deviceButton.Name = "btnDevice" & (i + 1).ToString()
            deviceButton.TabIndex = i
            deviceButton.Text = "24-7 Device " & (i + 1).ToString()
            AddHandler deviceButton.Click, AddressOf btnDevice_Click
            Controls.Add(deviceButton)
            DeviceButtonList(i) = deviceButton
            count += 1
        Next
    End Sub

    ''' <summary>
    ''' Raise the DeviceButtonClicked event.
    ''' </summary>
    Private Sub btnDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The clicked button is passed as sender, so subscribers can tell devices apart by its
        ' Name or TabIndex.
        RaiseEvent DeviceButtonClicked(sender, e)
    End Sub

    Public Sub EnableSearchDeviceButton(ByVal btnIndex As Integer, ByVal enable As Boolean)
        ' btnIndex is zero-based; a value outside 0 to TotalDeviceNumber - 1 makes the list
        ' indexer throw.
        DeviceButtonList(btnIndex).Enabled = enable
    End Sub

    Public Sub SetSearchDeviceTooltip(ByVal tt As ToolTip, ByVal btnIndex As Integer, ByVal ttValue As String)
        tt.SetToolTip(DeviceButtonList(btnIndex), ttValue)
    End Sub
#End Region

End Class
