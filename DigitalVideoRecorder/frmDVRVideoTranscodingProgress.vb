' A Windows Forms dialog that reports transcoding progress through IProgressMonitor. It turns
' Cancel and Ok clicks, and closing the window, into TranscodingCancelled and ImportCompleted
' events. Callers set HasImportStarted, HasImportCompleted and TranscodeErrored, because this
' class never sets them. These flags decide whether closing is blocked, which event a close raises
' and whether the form minimizes when it loses focus. Progress and message updates call
' Application.DoEvents so the form repaints during long work on the UI thread.
Imports ElvaRia.Components.MediaEditor

''' <summary>
''' <para>This class is a wrapper that implements the interface 
''' <see cref="ElvaRia.Components.MediaEditor.IProgressMonitor">IProgressMonitor</see> 
''' for video transcoding. It captures the user cancellation event as well and 
''' allows it to be read asynchronously.</para>
''' </summary>
''' <remarks></remarks>
Public Class frmDVRVideoTranscodingProgress
    Implements IProgressMonitor

    Private conversionProgress As Integer = 0
    Public Event TranscodingCancelled As EventHandler
    Public Event ImportCompleted As EventHandler
    Public Property HasImportCompleted() As Boolean = False
    Public Property HasImportStarted() As Boolean = False
    Public Property TranscodeErrored() As Boolean = False
    ''' <summary>
    ''' When False, Activated and Deactivate leave the window state alone.
    ''' </summary>
    Private _enableAutoMinimize As Boolean = True

    Public Sub New()
        Me.InitializeComponent()

        Dim progressMonitor As IProgressMonitor = Me

        ' This only stores the range in the auto-properties; the progress bar's own Minimum and
        ' Maximum stay unchanged.
        progressMonitor.Minimum = 0
        progressMonitor.Maximum = 100
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one leaves Minimum and Maximum at 0 and sets the
    ''' caption and the title tooltip instead.
    ''' </summary>
    Public Sub New(ByVal videoTitle As String, ByVal enableAutoMinimize As Boolean)
        _enableAutoMinimize = enableAutoMinimize

        Me.InitializeComponent()

        Me.Text = "ElvaRia Publisher"

        lblVideoTitle.Text = videoTitle
        tlpVideoTitle.SetToolTip(lblVideoTitle, videoTitle)
    End Sub

    Public Sub UpdateMessage(ByVal msg As String)
        lblMessage.Text = msg
        ' DoEvents lets the label repaint during long work on the UI thread; it also lets queued
        ' clicks, such as Cancel, run inside this call.
        Application.DoEvents()
    End Sub

    Public Sub UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
        lblVideoTitle.Text = title
        tlpVideoTitle.SetToolTip(lblVideoTitle, title)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Puts the form back in its transcoding state for the optimisation pass of an edited video,
    ''' after UpdateVideoTitle has set the new title: progress 0 and Cancel available, Ok hidden.
    ''' </summary>
    Public Sub InitializeVideoTitleForVideoEditing()
        Me.Text = "ElvaRia Publisher"
        lblMessage.Text = "Transcoding video..."
        prgProgress.Value = 0
        btnOk.Visible = False
        btnCancel.Visible = True
        btnCancel.Enabled = True
    End Sub

    ''' <summary>
    ''' Only enables Ok and leaves its visibility alone, so it has a visible effect only after
    ''' ResetUIControls has shown the button.
    ''' </summary>
    Public Sub UpdateUIControls()
        btnOk.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns progress to 0 and locks the buttons. With user interaction, Ok replaces Cancel but
    ''' stays disabled until UpdateUIControls or UnlockUIControls; otherwise Cancel stays visible
    ''' but disabled.
    ''' </summary>
    Public Sub ResetUIControls(Optional ByVal requireUserInteraction As Boolean = True)
        Me.Text = "ElvaRia Publisher"
        prgProgress.Value = 0

        If requireUserInteraction Then
            btnOk.Visible = True
            btnOk.Enabled = False

            btnCancel.Visible = False
            btnCancel.Enabled = False
        Else
            btnCancel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Undoes ResetUIControls so the user can dismiss the form: with user interaction Ok shows
    ''' enabled in Cancel's place, otherwise Cancel is enabled again.
    ''' </summary>
    Public Sub UnlockUIControls(ByVal requireUserInteraction As Boolean)
        If requireUserInteraction Then
            btnCancel.Visible = False
            btnOk.Visible = True
            btnOk.Enabled = True
        Else
            btnCancel.Enabled = True
        End If
    End Sub

    Public Sub SetCancellationUIControl(ByVal requireCancellationEnabled As Boolean)
        If requireCancellationEnabled Then
            btnCancel.Enabled = True
        Else
            btnCancel.Enabled = False
        End If
    End Sub


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' The button is disabled first, so a second click cannot raise the event again while
        ' handlers run.
        btnCancel.Enabled = False
        RaiseEvent TranscodingCancelled(Me, EventArgs.Empty)
    End Sub
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        btnOk.Enabled = False
        RaiseEvent ImportCompleted(Me, EventArgs.Empty)
    End Sub

#Region "IProgressMonitor Members"
    Public Property Maximum() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Maximum
    Public Property Minimum() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Minimum
    ''' <summary>
    ''' The field and caption are updated before the bar, so a value outside the bar's range throws
    ''' from the ProgressBar after Value has already changed. Example: 42 gives the caption "ElvaRia
    ''' Publisher - 42%".
    ''' </summary>
    Public Property Value() As Integer Implements ElvaRia.Components.MediaEditor.IProgressMonitor.Value
        Set(ByVal value As Integer)
            conversionProgress = value
            Me.Text = String.Format("ElvaRia Publisher - {0}%", conversionProgress)
            prgProgress.Value = conversionProgress
            Application.DoEvents()
        End Set
        Get
            Return conversionProgress
        End Get
    End Property

    ' The merge buttons belong to the chapter merge: this form has none.
    Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
        ' The exception argument is ignored; only the text is shown.
        UpdateMessage(msg)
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

    ''' <summary>
    ''' Restores a window that Deactivate minimized once the user brings it back.
    ''' </summary>
    Private Sub frmDVRVideoTranscodingProgress_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _enableAutoMinimize Then
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    Private Sub frmDVRVideoTranscodingProgress_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If _enableAutoMinimize Then
            'If user decides to perform a recording operation during an ongoing transcoding,
            'send this process to the background when out of focus
            If (Not TranscodeErrored AndAlso Not HasImportCompleted) Then
                ' Reached only while neither TranscodeErrored nor HasImportCompleted is set; after
                ' either, losing focus leaves the window as it is.
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing counts as a user choice: before the import started it raises TranscodingCancelled,
    ''' and after it completed it raises ImportCompleted. An errored run raises nothing, and so does
    ''' a started but unfinished import.
    ''' </summary>
    Private Sub frmDVRVideoTranscodingProgress_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If TranscodeErrored Then
            btnCancel.Enabled = False
        ElseIf Not HasImportStarted Then
            btnCancel.Enabled = False

            RaiseEvent TranscodingCancelled(Me, EventArgs.Empty)
        ElseIf HasImportCompleted Then
            btnOk.Enabled = False

            RaiseEvent ImportCompleted(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub frmDVRVideoTranscodingProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Blocks title-bar closes and Close calls while an import is under way; set
        ' HasImportCompleted before closing the form from code.
        If HasImportStarted And Not HasImportCompleted Then
            e.Cancel = True
        End If
    End Sub
End Class
