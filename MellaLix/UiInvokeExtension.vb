''' <summary>
''' Runs a callback synchronously on BaseForm's UI thread, skipping it when unavailable.
''' </summary>
Module UiInvokeExtension

    Property BaseForm As Form

    Public Sub Dispatch(ByVal callback As Action)
        ' With no form or window handle yet, the callback is silently dropped.
        If BaseForm Is Nothing = False AndAlso BaseForm.IsHandleCreated Then
            BaseForm.Invoke(callback)
        End If
    End Sub

End Module
