Public Class MergeChaptersProgressForm
  Dim total As Double = 100
  Dim vidconvert As DESConverter.VideoConverter
  Dim ids As ArrayList = New ArrayList()

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ' Simple method to update the progress bar
  Public Sub UpdateProgress(ByVal progress As Long)
    Try
      If progress > total Then progress = CLng(total)
      ' Progress is capped at total, 100. The image grows to 334 pixels, so 65 gives a width of
      ' 217 and "65% Complete".
      Me.progressBarImage.Size = New System.Drawing.Size(CInt((progress / total) * 334), 46)
      Me.Text = " Merging - " & CInt((progress / total) * 100).ToString + "% Complete"
      Me.Refresh()
    Catch ex As Exception
      Console.WriteLine(ex.ToString())
    End Try
  End Sub

  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    ' Closes on the first tick when setVideoConverter was never called.
    If vidconvert Is Nothing Then
      Me.Close()
    Else
      'Map the 30% - 100% of progress bar range to progress of the actual media conversion
      Me.UpdateProgress(CLng(vidconvert.ConvertProgress * 100 * 0.7 + 30))
    End If

  End Sub

  Public Sub setVideoConverter(ByVal vc As DESConverter.VideoConverter)
    vidconvert = vc
  End Sub

  Public Sub addChapterID(ByVal id As String)
    ids.Add(id)
  End Sub

  Public Function getChapterIDs() As String()
    Return CType(ids.ToArray(GetType(String)), String())
  End Function
End Class
