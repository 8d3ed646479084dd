Namespace OBLETRA
    ''' <summary>
    ''' A read-only view of one tracked item: identity, value range and value, timing, status text
    ''' and URI, with events for value changes, status changes and disposal.
    ''' </summary>
    Public Interface ITrackListener

        ReadOnly Property ID() As Guid
        ReadOnly Property Name() As String
        ''' <summary>
        ''' Track supplies this from its Kind property.
        ''' </summary>
        ReadOnly Property Category() As String
        ReadOnly Property MinValue() As Integer
        ReadOnly Property MaxValue() As Integer
        ReadOnly Property Value() As Integer
        ReadOnly Property StartTime() As Date
        ReadOnly Property Duration() As TimeSpan
        ReadOnly Property Status() As String
        ReadOnly Property Uri() As String
        Event Changed As System.EventHandler
        Event Disposed As System.EventHandler
        Event StatusChanged As System.EventHandler

    End Interface
End Namespace
