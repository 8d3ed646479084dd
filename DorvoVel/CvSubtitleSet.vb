' Keeps subtitle item rows consistent by reacting to the table's own change events. A StartTime or
' EndTime change refills the matching string column from the tick value. An added or modified row
' whose StartTime is after its EndTime has its changes rolled back, and any error there is only
' printed to the console.
Imports CvConverter = elvaria.core.Convert

Partial Class CvSubtitleSet

    Partial Public Class CvSubtitleItemDataTable

        Private Sub CvSubtitleItemDataTable_ColumnChanged(ByVal sender As System.Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles Me.ColumnChanged
            Dim row As CvSubtitleItemRow = Nothing

            If e.Column.ColumnName = Me.StartTimeColumn.ColumnName Then
                If TypeOf e.Row Is CvSubtitleItemRow Then
                    row = CType(e.Row, CvSubtitleItemRow)
                    ' StartTime holds ticks, so 10,000,000 becomes one second before formatting;
                    ' writing the string column re-raises ColumnChanged, but neither branch
                    ' matches it, so nothing loops.
                    row.StartTimeString = CvConverter.ConvertToTimeString(New TimeSpan(row.StartTime))
                End If
            ElseIf e.Column.ColumnName = Me.EndTimeColumn.ColumnName Then
                If TypeOf e.Row Is CvSubtitleItemRow Then
                    row = CType(e.Row, CvSubtitleItemRow)
                    row.EndTimeString = CvConverter.ConvertToTimeString(New TimeSpan(row.EndTime))
                End If
            End If
        End Sub

        'prevent a new CvSubtitleItem inserted where its StartTime is greater than its EndTime
        Private Sub CvSubtitleItemDataTable_CvSubtitleItemRowChanged(ByVal sender As Object, ByVal e As CvSubtitleItemRowChangeEvent) Handles Me.CvSubtitleItemRowChanged
            Try
                If (e.Row.RowState = DataRowState.Added Or e.Row.RowState = DataRowState.Modified) Then
                    If e.Row.StartTime > e.Row.EndTime Then
                        ' On an Added row this removes the row from the table; on a Modified row
                        ' it restores the last accepted values.
                        e.Row.RejectChanges()
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

    End Class

End Class
