Namespace DataOrganization

    ''' <summary>
    ''' Raised after a record or category was copied, moved or updated: Data is the item as it is
    ''' now, Source and Destination the categories it came from and went to.
    ''' </summary>
    Public Class DataStateChangedEventArgs
        Inherits EventArgs

        Public Property Data As Object
        Public Property Source As Object
        Public Property Destination As Object
    End Class

End Namespace
