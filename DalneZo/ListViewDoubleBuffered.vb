''' <summary>
''' A ListView painted through a back buffer, so the transfer queue does not flicker while the
''' download thread rewrites its rows.
''' </summary>
Public Class ListViewDoubleBuffered
    Inherits ListView

    Public Sub New()
        MyBase.New()
        DoubleBuffered = True
    End Sub

End Class
