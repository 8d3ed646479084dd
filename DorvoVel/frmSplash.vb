''' <summary>
''' Mirrors a main form's progress onto this form: after BindMainFormEvents subscribes to the form's
''' StateChanged and ProcessProgressChanged events, each event reads State or ProcessProgress from
''' the sender and shows it in lblMessage or prgProcess. The events may be raised on a worker
''' thread, so both update helpers check InvokeRequired and re-queue themselves onto the control's
''' thread with BeginInvoke before touching the control. Exceptions other than ThreadAbortException
''' are passed to CvLog.RecordMessage instead of propagating.
''' </summary>
Friend Class frmSplash
#Region " Stub functions "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region


#Region " Event handlers for main form"

    ''' <summary>
    ''' A Nothing form is ignored. Handlers are only added here, never removed, so binding the same
    ''' form twice makes every event update the controls twice.
    ''' </summary>
    Friend Sub BindMainFormEvents(ByVal lpFrmMain As ElvaRiaSubtitleEditForm)
        Try
            If Not lpFrmMain Is Nothing Then
                'Add event handlers
                AddHandler lpFrmMain.StateChanged, AddressOf OnMainFormStateChanged
                AddHandler lpFrmMain.ProcessProgressChanged, AddressOf OnMainFormProgressChanged
            End If

        Catch ex As Threading.ThreadAbortException
            ' Rethrown so a thread abort is not swallowed by the general handler below.
            Throw ex

        Catch ex As Exception
            CvLog.RecordMessage(ex, _
                "Error occurred while binding data.", _
                "{768C0065-5A33-4e76-84E0-7B42285B4372}")
        End Try
    End Sub
    ''' <summary>
    ''' The event args are not used; the state is read from the sender, and senders of any other
    ''' type are ignored without logging.
    ''' </summary>
    Private Sub OnMainFormStateChanged(ByVal sender As Object, ByVal e As FenviNor.CvEventArgs)
        Dim lpMainForm As ElvaRiaSubtitleEditForm = Nothing

        Try
            If sender Is Nothing Then
                Return
            End If

            ' State is passed on as an Object, and UpdateControlText applies it only if it is a
            ' String.
            If TypeOf sender Is ElvaRiaSubtitleEditForm Then
                lpMainForm = CType(sender, ElvaRiaSubtitleEditForm)

                'Update control with new program state.
                UpdateControlText(lblMessage, lpMainForm.State)
            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex

        Catch ex As Exception
            CvLog.RecordMessage(ex, _
                "Error occurred while handling main form StateChagned event.", _
                "{8B43DED4-DDF0-4dbd-8422-EFC9DCAC2730}")
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the state handler, but ProcessProgress reaches the bar only if it is a boxed
    ''' Integer.
    ''' </summary>
    Private Sub OnMainFormProgressChanged(ByVal sender As Object, ByVal e As FenviNor.CvEventArgs)
        Dim lpMainForm As ElvaRiaSubtitleEditForm = Nothing

        Try
            If sender Is Nothing Then
                Return
            End If

            If TypeOf sender Is ElvaRiaSubtitleEditForm Then
                lpMainForm = CType(sender, ElvaRiaSubtitleEditForm)

                'Update control with new progress value.
                UpdateProgress(prgProcess, lpMainForm.ProcessProgress)
            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex

        Catch ex As Exception
            CvLog.RecordMessage(ex, _
                "Error occurred while handling main form ProgressChanged event.", _
                "{773CA390-0AB1-4192-91FC-B1CE5C0252EB}")
        End Try
    End Sub
#End Region

#Region " Thread-safety functions "
    ''' <summary>
    ''' Its signature matches both UpdateControlText and UpdateProgress, so one delegate type
    ''' marshals either of them.
    ''' </summary>
    Private Delegate Sub UpdateControlDelegate(ByVal sender As Windows.Forms.Control, ByVal e As Object)

    ''' <summary>
    ''' Safe to call from any thread: off the control's thread the method queues a second call of
    ''' itself and returns at once, and that second call runs with InvokeRequired false and sets the
    ''' text.
    ''' </summary>
    Private Sub UpdateControlText(ByVal lpCtrl As Windows.Forms.Control, ByVal e As Object)
        If lpCtrl Is Nothing Or e Is Nothing Then
            Return
        End If

        Dim lpDelegateCallArgs() As Object
        Dim lpNewText As String
        ' The args array elements become the delegate's two parameters in order, control first.
        If (lpCtrl.InvokeRequired) Then
            'Set misc.
            ReDim lpDelegateCallArgs(1)
            'Prepare args for delegate
            lpDelegateCallArgs(0) = lpCtrl
            lpDelegateCallArgs(1) = e
            'Begin method again on main thread
            lpCtrl.BeginInvoke(New UpdateControlDelegate(AddressOf UpdateControlText), lpDelegateCallArgs)

        Else
            'Set misc.
            lpNewText = String.Empty

            Try
                'Get text from object
                If (TypeOf e Is String) Then
                    lpNewText = CStr(e)

                    'Update control
                    If lpCtrl.Text <> lpNewText Then
                        lpCtrl.Text = lpNewText
                    End If
                End If

            Catch ex As Threading.ThreadAbortException
                Throw ex

            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while updating control text." + vbNewLine + _
                    "Control: " + lpCtrl.Name + vbNewLine + _
                    "Text: " + CStr(e), _
                    "{59EBB10F-4806-4095-80D0-614119DCC988}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same two-pass marshalling as UpdateControlText, but the value is applied only
    ''' when the control is a ProgressBar and the value is a boxed Integer.
    ''' </summary>
    Private Sub UpdateProgress(ByVal lpCtrl As Windows.Forms.Control, ByVal e As Object)
        If lpCtrl Is Nothing Or e Is Nothing Then
            Return
        End If

        Dim lpDelegateCallArgs() As Object
        Dim lpProgressBar As Windows.Forms.ProgressBar
        Dim lpNewValue As Integer
        If (lpCtrl.InvokeRequired) Then
            'Set misc.
            ReDim lpDelegateCallArgs(1)
            'Prepare args for delegate
            lpDelegateCallArgs(0) = lpCtrl
            lpDelegateCallArgs(1) = e
            'Begin method again on main thread
            lpCtrl.BeginInvoke(New UpdateControlDelegate(AddressOf UpdateProgress), lpDelegateCallArgs)

        Else
            'Set misc.
            lpNewValue = Nothing
            lpProgressBar = Nothing

            Try
                'Get value to be set.
                If (TypeOf lpCtrl Is Windows.Forms.ProgressBar And TypeOf e Is Integer) Then
                    lpProgressBar = CType(lpCtrl, Windows.Forms.ProgressBar)
                    lpNewValue = CInt(e)

                    ' Out-of-range values are dropped, not clamped: with Minimum 0 and Maximum
                    ' 100, a value of 150 leaves the bar unchanged, whereas assigning it to Value
                    ' would throw.
                    If (lpNewValue >= lpProgressBar.Minimum And lpNewValue <= lpProgressBar.Maximum) Then
                        lpProgressBar.Value = lpNewValue
                    End If
                End If

            Catch ex As Threading.ThreadAbortException
                Throw ex

            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while updating progress bar value." + vbNewLine + _
                    "Value: " + CStr(CInt(e)), _
                    "{F1A4BDF2-BABD-42e4-BE4B-00115043A09D}")
            End Try
        End If
    End Sub
#End Region


End Class
