Imports System.Globalization

Namespace CalbeVex
Public Class CV247CultureInfo

    Private _countryCode As Int16

    Public _cultureInfo As CultureInfo

    Public ReadOnly Property CountryCode() As Short
        Get
            Return _countryCode
        End Get
    End Property

    Public ReadOnly Property CultureInformation() As CultureInfo
        Get
            Return _cultureInfo
        End Get

    End Property

    ''' <summary>
    ''' The .NET culture of the country code; SetCulture must have run for a supported code.
    ''' </summary>
    Public ReadOnly Property DotNetCultureInfo() As CultureInfo
        Get
            Return _cultureInfo
        End Get
    End Property

    Public ReadOnly Property IsCountryCodeNZL() As Boolean
        Get
            Return _countryCode = CV247Constants.NZL_COUNTRY_CODE
        End Get
    End Property

    ''' <summary>
    ''' The ISO 3166 three-letter code of the country, e.g. "NZL"; SetCulture must have run.
    ''' </summary>
    Public ReadOnly Property GetCountryAlphaName3() As String
        Get
            Return New RegionInfo(_cultureInfo.Name).ThreeLetterISORegionName
        End Get
    End Property

    Public Sub New(ByVal countryCode As Int16)

        Me._countryCode = countryCode

    End Sub

    ''' <summary>
    ''' Only codes 61, 44 and 64 set a culture. Any other code leaves _cultureInfo unchanged, which
    ''' is Nothing if it was never set.
    ''' </summary>
    Public Sub SetCulture()

        Select Case Me._countryCode

            Case CV247Constants.AUS_COUNTRY_CODE
                Me._cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-AU")

            Case CV247Constants.GBR_COUNTRY_CODE
                Me._cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-GB")

            Case CV247Constants.NZL_COUNTRY_CODE
                Me._cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-NZ")

        End Select

    End Sub
    ''' <summary>
    ''' True for the country codes SetCulture knows (61, 44, 64).
    ''' </summary>
    Public Shared Function IsCountryCodeSupported(ByVal countryCode As Int16) As Boolean
        Return countryCode = CV247Constants.AUS_COUNTRY_CODE OrElse countryCode = CV247Constants.GBR_COUNTRY_CODE OrElse countryCode = CV247Constants.NZL_COUNTRY_CODE
    End Function

    ''' <summary>
    ''' This reads _cultureInfo, which shows as empty until SetCulture is called with a matching code.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "country code = " + Me._countryCode.ToString + ControlChars.CrLf + _
                "cultureInfo = " + If(Me._cultureInfo Is Nothing, String.Empty, Me._cultureInfo.ToString)
    End Function

End Class
End Namespace
