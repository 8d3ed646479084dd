' Serializable record of one disk's letter, total space and current space, with a multi-line text
' form for display.
Namespace CalbeVex
<Serializable()> _
Public Class HardDriveSpace
	Public diskLetter As String
	Public totalDiskSpace As Long
	Public currentDiskSpace As Long

	Public Sub New()
	End Sub

	Public Sub New(ByVal diskLetter As String, ByVal totalDiskSize As Long, ByVal diskSize As Long)
		Me.diskLetter = diskLetter
		Me.totalDiskSpace = totalDiskSize
		Me.currentDiskSpace = diskSize
	End Sub

	''' <summary>
	''' Shadows rather than overrides Object.ToString, so this text appears only when called through
	''' a HardDriveSpace reference.
	''' </summary>
	Public Shadows Function ToString() As String
		Dim returnValue As String = ""
		returnValue &= "Disk Letter: " & Me.diskLetter
		returnValue &= ControlChars.NewLine & "Total Space: " & CType(Me.totalDiskSpace, String)
		returnValue &= ControlChars.NewLine & "Current Space: " & CType(Me.currentDiskSpace, String)
		Return returnValue
	End Function
End Class
End Namespace
