' The library tree window as the screens it opens see it, and the UAC (elevation) button and check.
Imports ElvaRia.Components.CommonFolder

Namespace ElvaRia.CvControls.Interfaces

    <Flags()>
    Public Enum LibraryObjectTypes
        None = 0
        Category = 1
        Series = 2
        Video = 4
        Chapter = 8
    End Enum

    ''' <summary>One step of the path to a library object: its type and record ID.</summary>
    Public Class LibraryObjectDetails
        Public Property ObjectType As LibraryObjectTypes
        Public Property ObjectId As Integer
    End Class

    ''' <summary>The library tree window, as the screens it opens see it.</summary>
    Public Interface ILibraryTreeView
        Function LibraryItemAvailable(ByVal objList As List(Of LibraryObjectDetails)) As Boolean
        Function SelectLibraryItem(ByVal objList As List(Of LibraryObjectDetails)) As Boolean
        Sub SelectItemFromLibraryTree(ByVal id As String)
        Function SelectWorkingItemFromLibraryTree(ByVal workingItem As CLK) As TreeNode
    End Interface

End Namespace

Namespace ElvaRia.CvControls.UAC

    ''' <summary>A button that shows the shield when the action needs elevation.</summary>
    Public Class CvUACButton
        Inherits Button
    End Class

    ''' <summary>Elevation (UAC) state of the current process.</summary>
    Public NotInheritable Class CvUACManagement
        ''' <summary>True when the process runs with administrator rights (on non-Windows: as root).</summary>
        Public Shared Function IsUserAnAdmin() As Boolean
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return Environment.UserName = "root"
            Using identity = Security.Principal.WindowsIdentity.GetCurrent()
                Return New Security.Principal.WindowsPrincipal(identity).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
            End Using
        End Function
    End Class

End Namespace

