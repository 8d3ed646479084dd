Imports System.ServiceModel
Imports ElvaRia.LicenceServer

Namespace ElvaRia.License

    ''' <summary>
    ''' The licensee an activation key belongs to.
    ''' </summary>
    <Serializable()>
    Public Class CustomInfo
        Public Property Key As String
        Public Property Country As String
        ''' <summary>The licensee's name as registered (library registry value "School Name").</summary>
        Public Property SchoolName As String
    End Class

    ''' <summary>
    ''' What an activation key unlocks: the licensee, a licence per product and the content libraries
    ''' of the licensee's country. Saved as the activation licence file (activation.cvlic) by ToXElement.
    ''' </summary>
    Public Class ActivateData
        Public Property CustomInfo As New CustomInfo
        Public Property ProductLicenses As New List(Of ProductLicense)
        Public Property ContentLibraries As String()

        Public Function ToXElement() As XElement
            Return New XElement("ActivateData",
                New XElement("CustomInfo", New XAttribute("Key", If(CustomInfo.Key, "")), New XAttribute("Country", If(CustomInfo.Country, ""))),
                New XElement("ProductLicenses", ProductLicenses.Select(Function(l) New XElement("ProductLicense",
                    New XAttribute("Product", If(l.Product, "")), New XAttribute("IsLicensed", l.IsLicensed), New XAttribute("License", If(l.License, ""))))),
                New XElement("ContentLibraries", If(ContentLibraries, New String() {}).Select(Function(c) New XElement("ContentLibrary", c))))
        End Function

        Public Shared Function FromXElement(ByVal element As XElement) As ActivateData
            Dim info = element.Element("CustomInfo")
            Return New ActivateData With {
                .CustomInfo = New CustomInfo With {.Key = CStr(info.Attribute("Key")), .Country = CStr(info.Attribute("Country"))},
                .ProductLicenses = element.Element("ProductLicenses").Elements("ProductLicense").Select(Function(l) New ProductLicense With {
                    .Product = CStr(l.Attribute("Product")), .IsLicensed = CBool(l.Attribute("IsLicensed")), .License = CStr(l.Attribute("License"))}).ToList(),
                .ContentLibraries = element.Elements("ContentLibraries").Elements("ContentLibrary").Select(Function(c) c.Value).ToArray()}
        End Function
    End Class

    ''' <summary>
    ''' Client of the licence server's activation service. A refusal comes back, as from the web
    ''' service, as a FaultException whose code names the reason ("InvalidKey").
    ''' </summary>
    Public NotInheritable Class ActivateDataDownloader
        Public Shared Function GetData(ByVal activationKey As String) As ActivateData
            Return ActivateData.FromXElement(XElement.Parse(Ask(LicenceServer.LicenceServer.GetActivationData(activationKey))))
        End Function

        Public Shared Function GetSupportedLibraries(ByVal country As String) As String()
            Return Ask(LicenceServer.LicenceServer.GetSupportedLibraries(country)).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Public Shared Function GetContentLibraries(ByVal countries As String()) As String()
            Return Ask(LicenceServer.LicenceServer.GetContentLibraries(countries)).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Shared Function Ask(ByVal answer As LicenceServerAnswer) As String
            If Not answer.Accepted Then Throw New FaultException(New FaultReason(answer.Reason), New FaultCode("InvalidKey"))
            Return answer.Data
        End Function
    End Class

    ''' <summary>
    ''' Licence payloads (base64 text) are encrypted on the product's package scheme
    ''' (ElvaRia.Components.Packages.Encryption).
    ''' </summary>
    Public NotInheritable Class Encryption
        Public Shared Function Decrypt(ByVal value As String) As String
            Return ElvaRia.Components.Packages.Encryption.SimpleDecrypt(Convert.FromBase64String(value))
        End Function
    End Class

End Namespace
