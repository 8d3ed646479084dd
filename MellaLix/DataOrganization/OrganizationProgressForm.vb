' Shows progress for a long-running procedure and closes itself when the procedure ends. Once a
' ProcedureController is assigned, its aborted and finished events are wired to close the form,
' and FormClosing removes those handlers again. As a fallback, a thread-pool timer polls every
' five seconds and closes the form when no controller is set or it is no longer running. Message
' and Progress go through CvUiUtil helpers, and HasProgressValue switches the bar between
' continuous and marquee styles.
Imports MellaLix.DataOrganization

Namespace DataOrganization
Friend Class OrganizationProgressForm
    Implements IProgressDisplayer

    ''' <summary>
    ''' Polling timer, created in Load and disposed in FormClosing so its callback stops firing once
    ''' the form is closing.
    ''' </summary>
    Private closeTimer As System.Threading.Timer

#Region "* Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "* Initialization Methods"

    Private Sub OrganizationProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Due time and period are both 5 * 1000 = 5000 ms, so the first check runs five seconds
        ' after loading and then every five seconds.
        Me.closeTimer = New System.Threading.Timer(AddressOf TimerCallback, New Object, 5 * 1000, 5 * 1000)

    End Sub

#End Region

    Private Sub OrganizationProgressForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Detaching the handlers drops the controller's delegate references to this form, so later
        ' events no longer try to close it.
        If Not Me.hdlController Is Nothing Then

            RemoveHandler Me.hdlController.ProcedureAborted, AddressOf hdlController_ProcedureAborted
            RemoveHandler Me.hdlController.ProcedureFinished, AddressOf hdlController_ProcedureFinished

        End If

        Try
            ' Any exception from disposing is only written to the console, so it does not escape
            ' the closing handler.
            If Me.closeTimer IsNot Nothing Then Me.closeTimer.Dispose()

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Try
            If Me.ProcedureController Is Nothing Then

                Me.Close()

            ElseIf Me.ProcedureController.Running Then

                ' Button2 makes No the default, so pressing Enter does not abort. A Yes only
                ' requests the abort; the form stays open until ProcedureAborted or the timer
                ' closes it.
                If MessageBox.Show(Me, "Cancelling the progress may result in data loss. Do you want to continue?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                    Me.ProcedureController.Abort()

                End If

            Else

                ' The procedure is no longer running, so there is nothing to abort and the form
                ' simply closes.
                Me.Close()

            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread and asks CvUiUtil.PerformAction to run Close, rather than
    ''' touching the form directly.
    ''' </summary>
    Private Sub TimerCallback(ByVal state As Object)
        If Me.ProcedureController Is Nothing OrElse False = Me.ProcedureController.Running Then
            CvUiUtil.PerformAction(Me, "Close")

        End If
    End Sub

#Region "* IProgressDisplayer"

    Private hdlController As ProcedureControllerBase

    Public Property HasProgressValue As Boolean

        Get
            ' Marquee means indeterminate progress; any other style counts as showing a numeric
            ' value.
            Return Me.prgProgress.Style <> ProgressBarStyle.Marquee

        End Get

        Set(ByVal value As Boolean)

            If value Then
                Me.prgProgress.Style = ProgressBarStyle.Continuous
            Else
                Me.prgProgress.Style = ProgressBarStyle.Marquee
            End If


        End Set

    End Property

    Public Property ProcedureController As ProcedureControllerBase

        Get
            Return hdlController

        End Get

        Set(ByVal value As ProcedureControllerBase)
            ' Subscribing both end events lets the form close as soon as the procedure finishes or
            ' is aborted, without waiting for the next timer tick.
            hdlController = value
            AddHandler hdlController.ProcedureAborted, AddressOf hdlController_ProcedureAborted
            AddHandler hdlController.ProcedureFinished, AddressOf hdlController_ProcedureFinished

        End Set

    End Property

    Private Sub hdlController_ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs)

        CvUiUtil.PerformAction(Me, "Close")

    End Sub

    Private Sub hdlController_ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs)

        CvUiUtil.PerformAction(Me, "Close")

    End Sub

    Public Property Message As String Implements IProgressDisplayer.Message

        Get
            Return CvUiUtil.GetControlText(Me.lblMessage)

        End Get

        Set(ByVal value As String)

            CvUiUtil.UpdateControlText(Me.lblMessage, value)

        End Set

    End Property

    Public Property Progress As Integer Implements IProgressDisplayer.Progress

        Get
            Return CvUiUtil.GetControlValue(Me.prgProgress)

        End Get

        Set(ByVal value As Integer)

            CvUiUtil.UpdateControlValue(Me.prgProgress, value)

        End Set

    End Property

#End Region

End Class
End Namespace
