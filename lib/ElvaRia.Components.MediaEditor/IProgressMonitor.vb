Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' Receives the progress of a long job (a conversion) as a Value between Minimum and Maximum.
    ''' The job reads it from the services it is given.
    ''' </summary>
    Public Interface IProgressMonitor
        Property Minimum As Integer
        Property Maximum As Integer
        Property Value As Integer
    End Interface

End Namespace
