' An options panel shows one checkbox per media type and stores each choice as a 1 or 0 value
' under one HKEY_LOCAL_MACHINE key. LoadParameters places the boxes and fills them from the
' registry before the base class runs its own load. SaveChanges writes all four boxes back before
' calling the base. Reads and writes share one key path and the REG_ names, so a saved flag is
' read back under the same name.
Imports Microsoft.Win32

Partial Friend Class MediaTypeSelectionPanel
  Inherits ElvaRia.Options.OptionPanelTemplate

  ''' <summary>
  ''' Registry value names. Renaming one makes reads of the new name return False until the panel is
  ''' saved again.
  ''' </summary>
  Private Const REG_AUDIO As String = "supportAudio"
  Private Const REG_IMAGE As String = "supportImageCollections"
  Private Const REG_LO As String = "supportLearningObjects"
  Private Const REG_PODCAST As String = "supportPodcasts"

  Private stcControlStartLocation As New Drawing.Point(20, 46)
  Private intControlVerticalGap As Integer = 6

  ''' <summary>
  ''' Stacks the checkboxes from stcControlStartLocation, each one its height plus intControlVerticalGap
  ''' below the last. With 17-pixel boxes the tops are 46, 69, 92 and 115. A hidden learning-object
  ''' box takes no slot, so podcasts moves up.
  ''' </summary>
  Public Overrides Sub LoadParameters(ByVal parameters As System.Collections.Generic.Dictionary(Of String, String))
    Dim x As Integer = stcControlStartLocation.X
    Dim y As Integer = stcControlStartLocation.Y

    chkAudio.Left = x
    chkAudio.Top = y
    y += chkAudio.Height + intControlVerticalGap
    chkAudio.Checked = GetSupportStatus(REG_AUDIO)

    chkImageCollection.Left = x
    chkImageCollection.Top = y
    y += chkImageCollection.Height + intControlVerticalGap
    chkImageCollection.Checked = GetSupportStatus(REG_IMAGE)

    If ElvaRia.Settings.Default.EnableLearningObject = True Then
      chkLearningObject.Left = x
      chkLearningObject.Top = y
      y += chkLearningObject.Height + intControlVerticalGap
      chkLearningObject.Visible = True
      chkLearningObject.Checked = GetSupportStatus(REG_LO)
    Else
      chkLearningObject.Visible = False
      ' Unchecking matters because SaveChanges always writes this box, so with the feature off it
      ' stores 0.
      chkLearningObject.Checked = False
    End If

    chkPodcast.Left = x
    chkPodcast.Top = y
    y += chkPodcast.Height + intControlVerticalGap
    chkPodcast.Checked = GetSupportStatus(REG_PODCAST)

    ' The base class runs after every box has its position and state.
    MyBase.LoadParameters(parameters)
  End Sub

  Public Overrides Sub SaveChanges()
    SetSupportStatus(REG_AUDIO, chkAudio.Checked)
    SetSupportStatus(REG_IMAGE, chkImageCollection.Checked)
    SetSupportStatus(REG_LO, chkLearningObject.Checked)
    SetSupportStatus(REG_PODCAST, chkPodcast.Checked)

    MyBase.SaveChanges()
  End Sub

  Private Sub SetSupportStatus(ByVal regName As String, ByVal supported As Boolean)
    ' CreateSubKey opens the key for writing, or creates it if it is missing.
    Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
      If (key IsNot Nothing) Then
        If supported = True Then
          ' An Integer argument is stored as a DWORD, which GetSupportStatus parses back.
          key.SetValue(regName, 1)
        Else
          key.SetValue(regName, 0)
        End If
      End If
    End Using
  End Sub

  Private Function GetSupportStatus(ByVal regName As String) As Boolean
    ' The key is opened read-only. A missing key gives Nothing and falls through to False.
    Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
      Dim value As Object = Nothing
      Dim intValue As Integer = -1
      If (key IsNot Nothing) Then
        value = key.GetValue(regName)
        ' Only a positive integer counts as supported. 1 gives True. 0 or -3 gives False. "abc"
        ' fails IsNumeric. 1.5 passes IsNumeric but fails Integer.TryParse, so it is also False.
        If ((value IsNot Nothing) AndAlso IsNumeric(value) AndAlso Integer.TryParse(CStr(value), intValue)) AndAlso (intValue > 0) Then
          Return True
        End If
      End If
    End Using
    Return False
  End Function
End Class
