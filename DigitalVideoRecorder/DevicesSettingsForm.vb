' Dialog that shows one checkbox and one tuner icon per device, where a checked box means the
' tuner is enabled. Disabled tuners are stored as a ";"-separated list of IDs of the form
' TunerDisplayName_TunerFriendlyID. The constructor checks each box against that stored list. Each
' change recounts the checked boxes, swaps the icons and rebuilds the list, and OK is enabled only
' when the count is within the configured maximum and the list differs from the stored one. On OK,
' the user confirms a restart and the rebuilt list is written back to the configuration.
Imports System.Drawing.Image
Imports OBLETRA

Public Class DevicesSettingsForm

	Private Property TunerCheckBoxList() As IList(Of CheckBox)

	Private Property TunerCheckBoxImageList() As IList(Of PictureBox)

	''' <summary>
	''' Snapshot of the stored list, read once when the form is built; later changes compare against
	''' it.
	''' </summary>
	Private _oldDisabledString As String
	Public Sub New(ByVal devices As IList(Of XmlDVRTunerAction))

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		TunerCheckBoxList = New List(Of CheckBox)(devices.Count)
		TunerCheckBoxImageList = New List(Of PictureBox)(devices.Count)

		' The group box's designer text acts as a format string, with the configured maximum tuner
		' count filling its placeholder.
		GroupBox1.Text = String.Format(GroupBox1.Text, ElvaRia.Components.Configuration.CConfig.DVR.MaxTunersCount)

		InitializeDevices(devices)

	End Sub

	Private Sub InitializeDevices(ByVal devices As IList(Of XmlDVRTunerAction))

		_oldDisabledString = ElvaRia.Components.Configuration.CConfig.DVR.DisabledTuners
		' An empty setting splits into one empty element, which matches no device ID, so every box
		' starts checked.
		Dim splitDisabled As String() = _oldDisabledString.Split(New Char() {";"c})

		For i As Integer = 0 To devices.Count - 1

			If i >= devices.Count Then
				Continue For
			End If

			Dim cb As New CheckBox()
			cb.FlatStyle = FlatStyle.System

			cb.Size = New Size(180, 20)
			' Rows are 30 pixels apart (height 20 plus 10), so row i = 2 sits at y = 85.
			cb.Location = New Point(22, 25 + i * (cb.Size.Height + 10))
			cb.Name = "CheckBox" + (i + 1).ToString
			cb.TabIndex = i
			cb.Text = GetDeviceDisplayName(devices.Item(i))
			GroupBox1.Controls.Add(cb)
			Dim uniqueID As String = GetDeviceUniqueID(devices.Item(i))
			' A box is checked unless its ID appears in the stored list exactly, compared
			' case-sensitively.
			cb.Checked = Array.IndexOf(splitDisabled, uniqueID) < 0
			' The ID is kept in Tag so GetDisabledString can rebuild the list from the boxes.
			cb.Tag = uniqueID
			AddHandler cb.CheckedChanged, AddressOf CheckBoxCheckedChanged

			TunerCheckBoxList.Add(cb)

			Dim pb As New PictureBox()
			pb.Name = "PictureBox" + (i + 1).ToString
			pb.Size = New Size(20, 20)
			pb.TabStop = False
			' The icon sits 8 pixels right of its checkbox: 22 + 180 + 8 = 210.
			pb.Location = New Point(cb.Location.X + cb.Width + 8, 25 + i * (cb.Size.Height + 10))
			' The icon number is the row position i + 1, not the device's friendly ID; rows beyond
			' six get no image.
			pb.Image = GetTunerIcon(i + 1, cb.Checked)
			GroupBox1.Controls.Add(pb)
			TunerCheckBoxImageList.Add(pb)
		Next

		If devices.Count > 0 Then
			' The group is sized to end 14 pixels below the last checkbox, and the buttons and
			' client area follow at 10-pixel gaps; with no devices the designer layout is kept.
			GroupBox1.Height = TunerCheckBoxList(devices.Count - 1).Location.Y + TunerCheckBoxList(devices.Count - 1).Height + 14
			OKBtn.Location = New Point(OKBtn.Location.X, GroupBox1.Location.Y + GroupBox1.Height + 10)
			cancelBtn.Location = New Point(cancelBtn.Location.X, GroupBox1.Location.Y + GroupBox1.Height + 10)
			ClientSize = New Size(ClientSize.Width, OKBtn.Location.Y + OKBtn.Height + 10)
		End If

	End Sub

	Public Shared Function GetDeviceDisplayName(ByVal device As XmlDVRTunerAction) As String

		' Enum.Parse throws ArgumentException when TunerDisplayName is not a CV_TUNER member name;
		' the two leading spaces pad the text away from the box.
		Return ("  " + CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetTunerDisplayName(CType([Enum].Parse(GetType(CaptureAndConvert.CV_TUNER), device.TunerDisplayName), CaptureAndConvert.CV_TUNER)))
	End Function

	Public Shared Function GetDeviceUniqueID(ByVal device As XmlDVRTunerAction) As String
		' For example, name "X" with friendly ID 2 gives "X_2", the form used in the stored list.
		Return device.TunerDisplayName & "_" & device.TunerFriendlyID.ToString
	End Function

	Private Sub CheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Dim checkedCount As Integer = 0

		For Each checkBox As CheckBox In TunerCheckBoxList
			If checkBox.Checked Then
				checkedCount += 1
			End If
		Next

		' All icons are rebuilt, not only the one for the changed box.
		For i As Integer = 0 To TunerCheckBoxImageList.Count - 1
			TunerCheckBoxImageList(i).Image = GetTunerIcon(i + 1, TunerCheckBoxList(i).Checked)
			TunerCheckBoxImageList(i).Refresh()
		Next

		' OK stays disabled when too many tuners are checked or when nothing differs from the
		' stored setting. Stored IDs keep their order and new ones follow, so the comparison is order-sensitive.
		Me.OKBtn.Enabled = (checkedCount <= ElvaRia.Components.Configuration.CConfig.DVR.MaxTunersCount AndAlso Not Equals(GetDisabledString(), _oldDisabledString))
		
	End Sub

	''' <summary>
	''' Example: stored "A;Z", with A unchecked, B checked and C unchecked, gives "A;Z;C": A stays
	''' because it is still unchecked, Z has no box and is kept, and C is appended as a new ID.
	''' </summary>
	Private Function GetDisabledString() As String

		Dim sb As New Text.StringBuilder()
		Dim currentIDs As New List(Of String)(TunerCheckBoxList.Count)
		For Each checkBox As CheckBox In TunerCheckBoxList
			currentIDs.Add(CStr(checkBox.Tag))
		Next

		' Stored IDs keep their order; IDs of tuners not shown here are kept as they are.
		Dim oldIDs As String() = _oldDisabledString.Split(New Char() {";"c})
		For Each oldID As String In oldIDs
			If oldID.Length = 0 Then Continue For
			Dim index As Integer = currentIDs.IndexOf(oldID)
			' An old ID is dropped when its box is hidden or checked; it is kept when it has no
			' box or its box is visible and unchecked.
			If index >= 0 AndAlso Not (TunerCheckBoxList(index).Visible AndAlso Not TunerCheckBoxList(index).Checked) Then Continue For
			If sb.Length > 0 Then
				sb.Append(";")
			End If
			sb.Append(oldID)
		Next

		For Each checkBox As CheckBox In TunerCheckBoxList
			' Only visible, unchecked boxes whose IDs are not already in the old list are
			' appended, which avoids duplicates.
			If checkBox.Visible AndAlso Not checkBox.Checked AndAlso Array.IndexOf(oldIDs, CStr(checkBox.Tag)) < 0 Then
				If sb.Length > 0 Then
					sb.Append(";")
				End If
				sb.Append(checkBox.Tag)
			End If
		Next
		Return sb.ToString()

	End Function

	Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click

		' Answering No leaves the dialog open and saves nothing.
		If MsgBox("The ElvaRia Digital Video Recorder will now restart. Do you want to continue to change Tuner Settings?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "ElvaRia Digital Video Recorder") = MsgBoxResult.No Then Return

		ElvaRia.Components.Configuration.CConfig.DVR.DisabledTuners = GetDisabledString()

		' The caller reads OK to know the setting changed.
		DialogResult = System.Windows.Forms.DialogResult.OK

		Me.Close()

	End Sub

	''' <summary>
	''' Icons exist only for positions 1 to 6; any other value returns Nothing.
	''' </summary>
	Private Function GetTunerIcon(ByVal tunerFriendlyID As Byte, ByVal enabled As Boolean) As Image

		Select Case tunerFriendlyID

			Case 1
				Return If(enabled, My.Resources.Resources.T1__enabled, My.Resources.Resources.T1__default)
			Case 2
				Return If(enabled, My.Resources.Resources.T2__enabled, My.Resources.Resources.T2__default)
			Case 3
				Return If(enabled, My.Resources.Resources.T3__enabled, My.Resources.Resources.T3__default)
			Case 4
				Return If(enabled, My.Resources.Resources.T4__enabled, My.Resources.Resources.T4__default)
			Case 5
				Return If(enabled, My.Resources.Resources.T5__enabled, My.Resources.Resources.T5__default)
			Case 6
				Return If(enabled, My.Resources.Resources.T6__enabled, My.Resources.Resources.T6__default)
			Case Else
				Return Nothing

		End Select

	End Function

End Class
