' The product's own addition to its Lucene build (not a Lucene class): the hits of a search in an
' order the caller's comparison gives.
Namespace Global.Lucene.Net.Search

    Public Class CustomOrderedHits
        ''' <summary>Compares hits x and y (ranks in the search result) like IComparer.Compare.</summary>
        Public Delegate Function CustomSortHandle(ByVal hits As Hits, ByVal x As Integer, ByVal y As Integer) As Integer

        Private ReadOnly _hits As Hits
        Private ReadOnly _order As Integer()

        Public Sub New(ByVal hits As Hits, ByVal sortHandle As CustomSortHandle)
            _hits = hits
            Dim list As New List(Of Integer)()
            For i As Integer = 0 To hits.Length() - 1
                list.Add(i)
            Next
            If sortHandle IsNot Nothing Then
                ' A stable sort: hits the handler calls equal keep their rank order.
                list.Sort(Function(x, y)
                              Dim c As Integer = sortHandle(hits, x, y)
                              Return If(c <> 0, c, x.CompareTo(y))
                          End Function)
            End If
            _order = list.ToArray()
        End Sub

        Public Function Length() As Integer
            Return _order.Length
        End Function

        Public Function Doc(ByVal n As Integer) As Lucene.Net.Documents.Document
            Return _hits.Doc(_order(n))
        End Function

        Public Function Score(ByVal n As Integer) As Single
            Return _hits.Score(_order(n))
        End Function
    End Class

End Namespace
