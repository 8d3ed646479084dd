Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' Receives the progress of a long job (a conversion) as a Value between Minimum and Maximum,
    ''' its messages and the title of the video it works on; the chapter merge also lets the job
    ''' enable and show its start and stop buttons. The job reads it from the services it is given.
    ''' </summary>
    Public Interface IProgressMonitor
        Property Minimum As Integer
        Property Maximum As Integer
        Property Value As Integer
        Sub UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing)
        Sub UpdateVideoTitle(ByVal title As String)
        Sub EnableStartMergeControl(ByVal toEnable As Boolean)
        Sub EnableStopMergeControl(ByVal toEnable As Boolean)
        Sub ShowStartMergeControl()
        Sub ShowStopMergeControl()
    End Interface

End Namespace
