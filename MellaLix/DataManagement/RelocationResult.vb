' Records the outcome of a relocation: whether data was moved, how many files there were and how
' many have been processed.
Namespace DataManagement
Friend Class RelocationResult
    Private _DataRelocated As Boolean
    Private _TotalNumberOfFiles As Integer
    ''' <summary>
    ''' Nothing here keeps this count at or below TotalNumberOfFiles; callers set both freely.
    ''' </summary>
    Private _TotalNumberOfFilesProcessed As Integer


    Public Property DataRelocated As Boolean
        Get
            Return _DataRelocated
        End Get
        Set(value As Boolean)
            _DataRelocated = value
        End Set
    End Property

    Public Property TotalNumberOfFiles As Integer
        Get
            Return _TotalNumberOfFiles
        End Get
        Set(value As Integer)
            _TotalNumberOfFiles = value
        End Set
    End Property

    Public Property TotalNumberOfFilesProcessed As Integer
        Get
            Return _TotalNumberOfFilesProcessed
        End Get
        Set(value As Integer)
            _TotalNumberOfFilesProcessed = value
        End Set
    End Property


    Public Sub New()
        _DataRelocated = False
        _TotalNumberOfFiles = 0
        _TotalNumberOfFilesProcessed = 0
    End Sub

    ''' <summary>
    ''' Restores the state the constructor sets, False and two zero counts, so one instance can be
    ''' reused for another run.
    ''' </summary>
    Public Sub Reset()
        _DataRelocated = False
        _TotalNumberOfFiles = 0
        _TotalNumberOfFilesProcessed = 0
    End Sub
End Class
End Namespace
