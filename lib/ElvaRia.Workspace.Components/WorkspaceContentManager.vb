Namespace ElvaRia.Workspace.Components

    ''' <summary>The content of the library's Workspace shared folder.</summary>
    Public Interface IWorkspaceContentManager
        ''' <summary>The folder that holds the Workspace items.</summary>
        ReadOnly Property ContentDirPath As String
    End Interface

    Public Class WorkspaceContentManagerFactory
        ''' <summary>The manager of the Workspace folder under the library's binary data folder of this server.</summary>
        Public Shared Function CreateLocalManager(ByVal services As IServiceProvider, ByVal binaryDirPath As String) As IWorkspaceContentManager
            Return New LocalWorkspaceContentManager(System.IO.Path.Combine(If(binaryDirPath, String.Empty), "Workspace"))
        End Function

        Private Class LocalWorkspaceContentManager
            Implements IWorkspaceContentManager

            Public Sub New(ByVal contentDirPath As String)
                Me.ContentDirPath = contentDirPath
            End Sub

            Public ReadOnly Property ContentDirPath As String Implements IWorkspaceContentManager.ContentDirPath
        End Class
    End Class

End Namespace
