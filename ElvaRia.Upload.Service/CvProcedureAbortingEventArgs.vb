''' <summary>
''' Event data with a Cancelled flag that handlers may set; the flag starts out False.
''' </summary>
Friend Class CvProcedureAbortingEventArgs
    Inherits FenviNor.CvEventArgs

    Public Property Cancelled As Boolean

    Public Sub New()
        Me.Cancelled = False
    End Sub
End Class
