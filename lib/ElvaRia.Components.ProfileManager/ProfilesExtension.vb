Imports System.Runtime.CompilerServices

Namespace ElvaRia.Components.ProfileManager
    Public Module ProfilesExtension
        ''' <summary>The profile's file in the install folder's Profiles directory.</summary>
        <Extension()>
        Public Function GetFileName(ByVal profile As Profiles) As String
            Return String.Format("{0}.xml", profile)
        End Function
    End Module
End Namespace
