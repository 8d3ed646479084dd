' Stand-in for the maker's licence server, which the product's licence validator
' (ElvaRia.License.Validator) asks whether a school's licence key covers its products, and
' which the activation client (ElvaRia.License.ActivateDataDownloader) asks for an activation key's licences.
' That server cannot be reached from here, so this stand-in ALWAYS refuses: every product
' comes back unlicensed.

''' <summary>
''' The licence server's answer for one request.
''' </summary>
Public Class LicenceServerAnswer
    Public Property Accepted As Boolean
    Public Property Reason As String
    ''' <summary>Licensed product names with their expiry dates; empty when refused.</summary>
    Public Property Products As New Dictionary(Of String, Date)
    ''' <summary>The payload of an accepted activation request (XML or a ';' list); empty when refused.</summary>
    Public Property Data As String
End Class

Public Class LicenceServer
    ''' <summary>
    ''' Refuses every licence.
    ''' </summary>
    Public Shared Function Validate(ByVal schoolName As String, ByVal licenceKey As String) As LicenceServerAnswer
        Return New LicenceServerAnswer With {.Accepted = False, .Reason = "The licence server refused the licence."}
    End Function

    ''' <summary>
    ''' Activation (ElvaRia.License.ActivateDataDownloader): refuses every activation key.
    ''' </summary>
    Public Shared Function GetActivationData(ByVal activationKey As String) As LicenceServerAnswer
        Return New LicenceServerAnswer With {.Accepted = False, .Reason = "The licence server refused the activation key."}
    End Function

    Public Shared Function GetSupportedLibraries(ByVal country As String) As LicenceServerAnswer
        Return New LicenceServerAnswer With {.Accepted = False, .Reason = "The licence server refused the request."}
    End Function

    Public Shared Function GetContentLibraries(ByVal countries As String()) As LicenceServerAnswer
        Return New LicenceServerAnswer With {.Accepted = False, .Reason = "The licence server refused the request."}
    End Function
End Class
