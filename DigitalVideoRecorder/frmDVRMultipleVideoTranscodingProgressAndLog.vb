''' <summary>
''' Progress window for a batch of video transcoding and import jobs. Worker code reports through
''' WriteToLog, SetTitle and IncrementProgress; each builds an Action and runs it on the UI thread,
''' through Invoke when called from another thread. The progress bar counts from 0 up to the file
''' count given to the constructor, and reaching that count swaps Cancel for Close. Cancelling, by
''' button or by closing the window, sets HasCancelledAllImports and raises TranscodingCancelled at
''' most once, and only while files remain.
''' </summary>
Public Class frmDVRMultipleVideoTranscodingProgressAndLog
    Public Event TranscodingCancelled As EventHandler
    Public Property HasCancelledAllImports As Boolean = False

    Private _totalFiles As Integer
    Public Sub New(totalFiles As Integer)
        _totalFiles = totalFiles

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lblVideoTitle.Text = String.Empty
        lblImportProgress.Text = "0 of " & totalFiles.ToString & " files"
        ' With a totalFiles of 0 the bar starts full, so CancelAllImports never raises its event.
        prgProgress.Maximum = totalFiles
        prgProgress.Minimum = 0
        prgProgress.Value = 0

        btnClose.Visible = False
        btnCancel.Visible = True
    End Sub

    ''' <summary>
    ''' The form stays open after cancelling; only Close dismisses it.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        btnCancel.Visible = False
        btnClose.Visible = True
        CancelAllImports()
    End Sub

    Public Sub WriteToLog(text As String)
        'Write to the log from another thread
        Dim a As New Action(
            Sub()
                txtLog.Text += text + Environment.NewLine
            End Sub
        )

        ' Invoke is synchronous, so the worker thread waits until the UI thread has appended the
        ' text.
        If InvokeRequired Then
            Invoke(a)
        Else
            a.Invoke()
        End If
    End Sub

    Public Sub SetTitle(text As String)
        'Set the current title from another thread
        Dim a As New Action(
            Sub()
                lblVideoTitle.Text = text
                tooltipVideoTitle.SetToolTip(lblVideoTitle, text)
            End Sub
        )

        If InvokeRequired Then
            Invoke(a)
        Else
            a.Invoke()
        End If
    End Sub

    Public Sub IncrementProgress()
        'Increment the progress from another thread
        Dim a As New Action(
            Sub()
                ' Math.Min keeps Value within range, so extra calls are harmless: with 3 files, a
                ' fourth call leaves it at 3 instead of throwing.
                prgProgress.Value = Math.Min(prgProgress.Value + 1, prgProgress.Maximum)
                lblImportProgress.Text = Convert.ToInt32(prgProgress.Value).ToString & " of " & Convert.ToInt32(prgProgress.Maximum).ToString & " files"
                If prgProgress.Value >= prgProgress.Maximum Then
                    btnCancel.Visible = False
                    btnClose.Visible = True
                End If
                ' DoEvents lets pending messages run, so the bar and label repaint during the
                ' batch.
                Application.DoEvents()
            End Sub
        )

        If InvokeRequired Then
            Invoke(a)
        Else
            a.Invoke()
        End If
    End Sub

    Private Sub CancelAllImports()
        ' The guard stops a second event, and stops any event once every file is done (3 of 3).
        If Not HasCancelledAllImports AndAlso prgProgress.Value < prgProgress.Maximum Then
            prgProgress.Enabled = False
            HasCancelledAllImports = True
            RaiseEvent TranscodingCancelled(Me, Nothing)
        End If
    End Sub

    Public Function HasAllImportsCompletedOrCancelled() As Boolean
        Return HasCancelledAllImports Or prgProgress.Value = prgProgress.Maximum
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmDVRMultipleVideoTranscodingProgressAndLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes are confirmed; closes from code or system shutdown go
        ' straight to cancellation.
        If e.CloseReason = CloseReason.UserClosing And Not HasAllImportsCompletedOrCancelled() Then
            Dim result = MessageBox.Show("There are videos being transcoded and imported. Are you sure you want to cancel?", "Transcoding and Importing Cancellation", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

            If result = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Reached after Yes or without a prompt; the guard in CancelAllImports makes this a no-op
        ' when already cancelled or complete.
        CancelAllImports()
    End Sub

    Dim _detailsExpanded As Boolean = False
    ''' <summary>
    ''' The picture and the label share this handler, toggling between 534 and 188 pixel heights.
    ''' </summary>
    Private Sub picShowHideDetails_Click(sender As Object, e As EventArgs) Handles picShowHideDetails.Click, lblShowHideDetails.Click
        _detailsExpanded = Not _detailsExpanded

        If _detailsExpanded Then
            Me.Height = 534
            lblShowHideDetails.Text = "Hide Details"
            picShowHideDetails.Image = My.Resources.up_button
        Else
            Me.Height = 188
            lblShowHideDetails.Text = "Show Details"
            picShowHideDetails.Image = My.Resources.down_button
        End If
    End Sub
End Class
