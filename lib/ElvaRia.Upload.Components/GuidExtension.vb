Namespace ElvaRia.Upload.Components

    Public Module GuidExtension

        ''' <summary>The GUID in its usual 8-4-4-4-12 form, upper case, as the online services take it.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ToUpper(ByVal value As Guid) As String
            Return value.ToString("D").ToUpperInvariant()
        End Function

    End Module

End Namespace
