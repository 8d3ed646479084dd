Namespace ElvaRia.Components.CommonFolder

    ''' <summary>
    ''' Tells the programs showing the shared folders (the library) that a package was saved into
    ''' one of them.
    ''' </summary>
    Public NotInheritable Class SharedFolderService

        Private Sub New()
        End Sub

        Public Shared Event CLKAdded(ByVal folder As IFolder, ByVal clk As CLK)

        Public Shared Sub AddCLK(ByVal folder As IFolder, ByVal clk As CLK)
            RaiseEvent CLKAdded(folder, clk)
        End Sub

    End Class

End Namespace
