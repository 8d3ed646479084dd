Namespace OBLETRA
    ''' <summary>
    ''' A read-only integer value, with Changed and Disposed notifications for observers.
    ''' </summary>
    Public Interface IProgressListener

        ReadOnly Property Value() As Integer
        Event Changed As System.EventHandler
        Event Disposed As System.EventHandler

    End Interface
End Namespace
