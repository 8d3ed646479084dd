''' <summary>
''' Label that keeps its width and grows or shrinks its height to fit word-wrapped text, measuring
''' again after text, font or size changes.
''' </summary>
Public Class WrapLabel
	Inherits Label

	Private _resizing As Boolean = False

	Public Sub New()
		AutoSize = False
	End Sub

	<System.ComponentModel.Browsable(False)> _
	Public Overrides Property AutoSize() As Boolean
		Get
			Return MyBase.AutoSize
		End Get
		Set(ByVal value As Boolean)
			MyBase.AutoSize = value
		End Set
	End Property

	Private Sub ResizeLabel()
		If Not _resizing Then
			' The guard flag stops re-entry, because setting Height raises OnSizeChanged, which
			' would call ResizeLabel again.
			_resizing = True
			Try
				' The height is unbounded, so the measurement reflects only wrapping at the
				' current width.
				Dim sizeProposed As New Size(Me.Width, Integer.MaxValue)
				sizeProposed = TextRenderer.MeasureText(Me.Text, Me.Font, sizeProposed, TextFormatFlags.WordBreak)
				Me.Height = sizeProposed.Height
			Finally
				_resizing = False
			End Try
		End If
	End Sub

	Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
		MyBase.OnTextChanged(e)
		ResizeLabel()
	End Sub

	Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
		MyBase.OnFontChanged(e)
		ResizeLabel()
	End Sub

	Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
		MyBase.OnSizeChanged(e)
		ResizeLabel()
	End Sub
End Class
