' Window showing a progress bar and caption while video is split, repainted on every tick of a
' timer started on load. UpdateProgress puts the Double value into the bar, which throws if the
' value lies outside the bar's range, and shows the rounded percent. The three-argument overload
' titles the window with the text stored by the constructor and labels it with the text passed in.
Partial Public Class VideoSplitProgressForm : Inherits System.Windows.Forms.Form
    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Private textValue As String = ""
    Sub New(ByVal textValue As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.textValue = textValue
        Me.Text = "ElvaRia " + textValue
        Me.Label1.Text = textValue
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Refresh()
    End Sub

    Private Sub VideoSplitProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Start()
    End Sub
    Public Sub UpdateProgress(ByVal val As Double)
        Me.ProgressBar2.Value = val
        Me.Text = "ElvaRia Video Splitter - " & CInt(val) & "%"
        Me.Refresh()
    End Sub
    Public Sub UpdateProgress(ByVal val As Double, ByVal title As String, ByVal textValue As String)
        Me.ProgressBar2.Value = val
        Me.Text = Me.textValue + " - " + CStr(CInt(val)) + "%"
        Me.Label1.Text = textValue + " - " + CStr(CInt(val)) + "%"
        Me.Refresh()
    End Sub
End Class
