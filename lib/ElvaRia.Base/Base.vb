Imports System.IO
Imports System.Reflection

Namespace ElvaRia.Base

    ''' <summary>
    ''' A colour scheme as read from a colour-scheme file (.cvcc); keeps the scheme's text.
    ''' </summary>
    Public Class colorScheme

        Public Sub New(ByVal schemeData As String)
            Me.SchemeData = schemeData
        End Sub

        Public ReadOnly Property SchemeData As String

    End Class

    ''' <summary>
    ''' XML and resource helpers.
    ''' </summary>
    Public NotInheritable Class CvXml

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads an embedded resource of the assembly as text; Nothing when the assembly has no
        ''' resource of that name.
        ''' </summary>
        Public Shared Function GetResourceAsString(ByVal resourceAssembly As Assembly, ByVal resourceName As String) As String
            Using resourceStream As Stream = resourceAssembly.GetManifestResourceStream(resourceName)
                If resourceStream Is Nothing Then Return Nothing
                Using reader As New StreamReader(resourceStream)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function

    End Class

End Namespace
