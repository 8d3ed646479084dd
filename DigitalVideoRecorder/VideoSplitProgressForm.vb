' Shows a video split job's progress in a window and serves as the IProgressMonitor the splitter
' reports to. Progress arrives either through the Value setter, which also records the percent, or
' through the UpdateProgress overloads, which only repaint the bar, caption and label.
' UpdateMessage stores text that the three-argument overload reuses in the caption. The title and
' merge callbacks do nothing here.
Imports ElvaRia.Components.MediaEditor
Imports CaptureAndConvert.LogUtil


''' <summary>
''' A progress form that shows the status of a video split job.
''' </summary>
''' <remarks></remarks>
Public Class VideoSplitProgressForm
    Implements ElvaRia.Components.MediaEditor.IProgressMonitor

    ''' <summary>
    ''' Backing store for Value; only the Value setter writes it, so the UpdateProgress overloads
    ''' leave it unchanged.
    ''' </summary>
    Private conversionProgress As Integer = 0

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        With CType(Me, IProgressMonitor)
            ' These bounds are only stored on the monitor and are not copied to prgProgress.
            .Minimum = 0
            .Maximum = 100
        End With

    End Sub

    ''' <summary>
    ''' Uses the text as the stored Message, the caption suffix and the label, and leaves Minimum
    ''' and Maximum at 0.
    ''' </summary>
    Public Sub New(ByVal textValue As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Message = textValue
        Me.Text = "ElvaRia " & textValue
        Me.lblMessage.Text = textValue

    End Sub

#Region "IProgressMonitor Implementation"

    Public Property Maximum() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Maximum
    Public Property Minimum() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Minimum
    Public Property Value() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Value
        Get
            Return conversionProgress
        End Get
        Set(ByVal value As Integer)
            conversionProgress = value
            Text = String.Format("ElvaRia Video Splitter - {0}%", conversionProgress)
            prgProgress.Value = conversionProgress
            ' DoEvents lets the caption and bar repaint while the caller keeps the UI thread busy.
            System.Windows.Forms.Application.DoEvents()
        End Set

    End Property

    ' The video title and the merge buttons belong to the chapter merge: this form shows the message only.
    Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
        ' Forwards only the text and drops the exception argument.
        UpdateMessage(msg)
    End Sub
    Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
    End Sub
    Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
    End Sub
    Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
    End Sub
    Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
    End Sub
    Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
    End Sub
#End Region

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Forces a repaint on each tick, once Load has started the timer.
        Refresh()

    End Sub

    Private Sub VideoSplitProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Timer1.Start()

    End Sub

    Public Sub UpdateProgress(ByVal val As Double)
        With Me
            ' CInt rounds half to even, so 42.5 gives 42 and 43.5 gives 44, and the bar throws if
            ' the result is outside its range.
            Dim currentPercent As Integer = CInt(val)
            .prgProgress.Value = CInt(val)
            .Text = String.Format("ElvaRia Video Splitter - {0}%", currentPercent)
            .Refresh()
        End With
    End Sub

    Public Sub UpdateProgress(ByVal val As Double, ByVal title As String, ByVal textValue As String)
        With Me
            .prgProgress.Value = CInt(val)
            ' The caption starts from the stored Message, so a Message of "Splitting" with val
            ' 57.4 gives "Splitting - 57%".
            .Text = Message & " - " & CInt(val) & "%"
            .lblMessage.Text = (textValue & " - " & CInt(val) & "%")
            .Refresh()
        End With
    End Sub

    Public Sub UpdateMessage(ByVal msg As String)
        With Me
            ' Kept for the caption built by the three-argument UpdateProgress.
            Message = msg
            .lblMessage.Text = msg
            Application.DoEvents()
        End With
    End Sub

#Region "Properties"

    Protected Property Message() As String

#End Region

End Class
