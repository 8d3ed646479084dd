''' <summary>
''' Packs a Start delegate and its EQTag argument into a holder, whose parameterless work method
''' becomes the entry point of a background thread.
''' </summary>
Public Class DownloadShowThread
    Private eqt As EQTag
    Sub New(ByVal eqt As EQTag)
        Me.eqt = eqt
    End Sub


    Public Delegate Sub Start(ByVal eqt As EQTag)
    Public Shared Function CreateThread(ByVal s As Start, ByVal arg As Object) As Threading.Thread
        Dim args As New Args
        ' Throws InvalidCastException unless arg is Nothing or an EQTag.
        args.eqt = CType(arg, EQTag)
        args.s = s
        ' The thread is returned unstarted, and being a background thread it will not keep the
        ' process alive.
        Return New Threading.Thread(AddressOf args.work) With {
            .IsBackground = True
        }
    End Function

    Private Class Args
        Public eqt As EQTag
        Public s As Start
        Sub work()
            s.Invoke(eqt)
        End Sub
    End Class

End Class
