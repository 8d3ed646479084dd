' Button that paints its own caption while disabled, using the ForeColor from CalbeVex instead of
' the grayed system text, and swaps between two background images by enabled state. TextToDraw
' holds the caption. OnEnabledChanged and OnPaint blank the base Text while disabled so the base
' painting draws no caption.
Imports System.Drawing.Drawing2D
Imports CalbeVex

Public Class DVRButton
    Inherits Button


    Public Property TextToDraw As String
    Public Property BackgroundImageEnabled As Image
    Public Property BackgroundImageDisabled As Image

    ''' <summary>
    '''   Hides focus rectangle only if 'ShowFocusCues' property doesn't work
    ''' </summary>
    ''' <value><c>false</c></value>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        ' Copied before InitializeComponent runs, so it takes the Text held at this moment; later
        ' changes to Text do not update it.
        TextToDraw = MyBase.Text

		InitializeComponent()

		' UserPaint with double buffering lets OnPaint draw the whole button without flicker.
		SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        If Not Enabled Then
            ' Text is cleared before the base handler runs, so the state change is processed with
            ' no caption to gray out.
            MyBase.Text = String.Empty : Refresh()
        End If

        MyBase.OnEnabledChanged(e)

        ' This check runs in both states, so a disabled button gets its Text back here; OnPaint
        ' blanks it again before drawing.
        If MyBase.Text.Equals(String.Empty) Then
            MyBase.Text = TextToDraw
        End If

        SetButtonColors()
	End Sub

	Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaint(pevent)

		If Not Enabled Then

			Dim brush As New SolidBrush(ForeColor)
			Dim sf As StringFormat = CalbeVex.Instance().ConvertContentAlignmentToStringFormat(Me.TextAlign)
			MyBase.Text = String.Empty
			' Draws the stored caption in the current ForeColor over the client area, aligned to
			' match TextAlign.
			pevent.Graphics.DrawString(TextToDraw, Font, brush, ClientRectangle, sf)
			brush.Dispose()
			sf.Dispose()
		End If

	End Sub


    Public Sub SetButtonColors()
        ' Both choices depend on Enabled, so this must run after each enabled change, as
        ' OnEnabledChanged does.
        ForeColor = If(Enabled, CalbeVex.Instance().GetGUIForeColorEnabled(), CalbeVex.Instance().GetGUIForeColorDisabled())
        BackgroundImage = If(Enabled, BackgroundImageEnabled, BackgroundImageDisabled)
    End Sub

End Class
