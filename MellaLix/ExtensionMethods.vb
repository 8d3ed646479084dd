Imports System.Runtime.CompilerServices
Imports Microsoft.Win32

''' <summary>Helpers the library window uses on tree nodes and registry keys.</summary>
Public Module ExtensionMethods

    ''' <summary>Expands the node's parents, scrolls it into view and selects it.</summary>
    <Extension()>
    Public Sub ShowAndSelect(ByVal node As TreeNode)
        If node Is Nothing Then Return
        node.EnsureVisible()
        If node.TreeView IsNot Nothing Then node.TreeView.SelectedNode = node
    End Sub

    ''' <summary>The item and, depth first, everything below it.</summary>
    <Extension()>
    Public Function Flatten(Of T)(ByVal item As T, ByVal children As Func(Of T, IEnumerable(Of T))) As IEnumerable(Of T)
        Dim result As New List(Of T) From {item}
        For Each child In children(item)
            result.AddRange(child.Flatten(children))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The key's value converted to T; found tells whether the value exists and converts. A missing
    ''' or unconvertible value gives T's default.
    ''' </summary>
    <Extension()>
    Public Function GetValueInType(Of T)(ByVal key As RegistryKey, ByVal name As String, ByRef found As Boolean) As T
        found = False
        If key Is Nothing Then Return Nothing
        Dim value As Object = key.GetValue(name)
        If value Is Nothing Then Return Nothing
        Try
            Dim result As T = CType(Convert.ChangeType(value, GetType(T)), T)
            found = True
            Return result
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Return Nothing
        End Try
    End Function

End Module
