Namespace OBLETRA
    Public Interface IProgressProvider

        ReadOnly Property ID() As Guid
        ReadOnly Property Name() As String
        ReadOnly Property Kind() As String
        ReadOnly Property MinValue() As Integer
        ReadOnly Property MaxValue() As Integer
        Property Value() As Integer
        Event Changed As System.EventHandler
        Event Disposed As System.EventHandler

    End Interface
End Namespace
