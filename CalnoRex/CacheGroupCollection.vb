''' <summary>
''' Keeps three ArrayLists of parents, children and users, which Reset or Dispose empty together.
''' </summary>
Friend Class CacheGroupCollection
    Implements IDisposable
    ' Flag: Has Dispose already been called?
    Private disposedValue As Boolean

    ''' <summary>
    ''' Each Clear runs in its own Try, so a failure on one list still lets the others clear. The
    ''' lists are emptied, not set to Nothing. disposedValue is set in every case, so a second call
    ''' does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Try
                If Not (ParentList Is Nothing) Then ParentList.Clear()
            Catch
            End Try
            Try
                If Not (ChildList Is Nothing) Then ChildList.Clear()
            Catch
            End Try
            Try
                If Not (UserList Is Nothing) Then UserList.Clear()
            Catch
            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private _ParentList As ArrayList
    Public Property ParentList() As ArrayList
        Get
            Return _ParentList
        End Get
        Set(ByVal value As ArrayList)
            _ParentList = value
        End Set
    End Property

    Private _ChildList As ArrayList
    Public Property ChildList() As ArrayList
        Get
            Return _ChildList
        End Get
        Set(ByVal value As ArrayList)
            _ChildList = value
        End Set
    End Property

    Private _UserList As ArrayList
    Public Property UserList() As ArrayList
        Get
            Return _UserList
        End Get
        Set(ByVal value As ArrayList)
            _UserList = value
        End Set
    End Property

    Public Sub New()
        ParentList = New ArrayList
        ChildList = New ArrayList
        UserList = New ArrayList
    End Sub

    ''' <summary>
    ''' Unlike Dispose, Reset does not check for Nothing, so it throws if any list property has been
    ''' set to Nothing.
    ''' </summary>
    Public Sub Reset()
        ParentList.Clear()
        ChildList.Clear()
        UserList.Clear()
    End Sub
End Class
