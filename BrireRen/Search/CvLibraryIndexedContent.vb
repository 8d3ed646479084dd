' Keeps a keyword's positions across content items and, once committed, indexes each item's run
' within the sorted position list by its start index and length, so an item's positions can be
' read as one contiguous slice.
Namespace Search
    Friend Class CvLibraryIndexedContent
        Public Class ContentPosition
            Public Property ID As Integer
            Public Property Position As Long
        End Class

        Public Class ContentOccurrenceInfo
            Public Property StartIndex As Integer
            Public Property Length As Integer
        End Class

        Public Property Keyword As String = Nothing
        Public Property Positions As List(Of ContentPosition) = New List(Of ContentPosition)()
        Public Property OccurrenceInfo As Dictionary(Of Integer, ContentOccurrenceInfo)
        Public Sub CommitPositions()
            ' Ordering by ID first makes each ID's positions contiguous, which the run-counting
            ' loop below relies on; Position orders entries within a run.
            Positions = (From contentOccurrence In Positions Order By contentOccurrence.ID, contentOccurrence.Position Select contentOccurrence).ToList()
            OccurrenceInfo = New Dictionary(Of Integer, ContentOccurrenceInfo)()
            Dim prevId As Integer = -1
            Dim position As ContentOccurrenceInfo = Nothing
            For I = 0 To Positions.Count - 1
                Dim occurrence = Positions(I)
                ' Same ID as the previous entry extends the current run; for example, sorted IDs
                ' 3, 3, 7 give 3 → (StartIndex 0, Length 2) and 7 → (2, 1).
                If prevId = occurrence.ID Then
                    position.Length += 1
                Else
                    prevId = occurrence.ID
                    position = New ContentOccurrenceInfo() With {
                                .StartIndex = I,
                                .Length = 1
                    }
                    ' Runs are contiguous after sorting, so each ID reaches this Add only once.
                    OccurrenceInfo.Add(prevId, position)
                End If
            Next
        End Sub

    End Class
End Namespace
