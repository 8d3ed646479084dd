''' <summary>
''' Runs callbacks synchronously on the thread that owns BaseForm.
''' </summary>
Module UiInvokeExtension
    Public Property BaseForm As System.Windows.Forms.Form

    Public Sub Dispatch(callback As System.Action)
        ' Invoke needs a created handle, so until then the callback is skipped.
        If BaseForm IsNot Nothing AndAlso BaseForm.IsHandleCreated Then
            BaseForm.Invoke(callback)
        End If
    End Sub
End Module
