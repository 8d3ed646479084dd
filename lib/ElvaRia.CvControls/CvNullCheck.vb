Namespace ElvaRia.CvControls

    ''' <summary>
    ''' Null-safe predicate for queries: False for a missing item, otherwise the condition.
    ''' </summary>
    Public NotInheritable Class CvNullCheck(Of T As Class)
        Private Sub New()
        End Sub

        Public Shared Function NullCheckOR(ByVal item As T, ByVal condition As Boolean) As Boolean
            Return item IsNot Nothing AndAlso condition
        End Function
    End Class

End Namespace
