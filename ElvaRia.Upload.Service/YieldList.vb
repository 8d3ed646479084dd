''' <summary>
''' Hands out the items of an array snapshot one at a time, in order, to any number of threads,
''' through a shared cursor guarded by a lock. Reset rewinds the cursor, and assigning Items
''' replaces the snapshot and rewinds. At the end, or with no snapshot, GetNextItem returns Nothing,
''' the default of T; for value types this cannot be told apart from a stored default.
''' </summary>
Class YieldList(Of T)
    Private accessLock As Object = New Object
    Private lastIndex As Integer = 0
    Private dataList As T() = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ByVal existingDataList As IEnumerable(Of T))
        Me.Items = existingDataList
    End Sub

    Public Function GetNextItem() As T
        SyncLock accessLock
            If dataList Is Nothing Then
                Return Nothing
            End If

            If lastIndex >= dataList.Length Then
                Return Nothing
            End If

            ' Returns on the first pass, handing out the item at the cursor and moving the cursor
            ' on by one.
            For iIndex As Integer = lastIndex To dataList.Length - 1
                Dim returnItem As T = dataList(iIndex)
                lastIndex += 1
                Return returnItem
            Next

            Return Nothing
        End SyncLock
    End Function

    Public Sub Reset()
        SyncLock accessLock
            lastIndex = 0
        End SyncLock
    End Sub

    Public Property Items As IEnumerable(Of T)
        Get
            Return Me.dataList
        End Get
        Set(ByVal value As IEnumerable(Of T))
            SyncLock accessLock
                Me.lastIndex = 0
                Me.dataList = value.ToArray
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the array directly, without moving the cursor.
    ''' </summary>
    Public Property Items(ByVal index As Integer) As T
        Get
            Return Me.dataList(index)
        End Get
        Set(ByVal value As T)
            Me.dataList(index) = value
        End Set
    End Property

End Class
