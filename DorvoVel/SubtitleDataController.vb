''' <summary>
''' Holds only a disposal flag: Dispose runs its empty body once and marks the object disposed, and
''' the constructor does nothing.
''' </summary>
Friend Class SubtitleDataController
    Implements IDisposable

    Private blDisposed As Boolean = False

    Friend Sub New()

    End Sub
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.blDisposed Then

        End If
        Me.blDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
