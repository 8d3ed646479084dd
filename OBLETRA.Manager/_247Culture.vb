' Holds a numeric country code and, when SetCulture is called, maps it to a website address, a
' CultureInfo and a country name. It then applies that culture to the calling thread. Codes 61,
' 64, 44 and 27 select the AUS, NZL, GBR and ZAF constants. Any other code leaves these fields
' Nothing. The properties stay Nothing until SetCulture has run. GetRatingsByCountry uses the same
' four codes, but takes its code as a parameter rather than using the stored one.
Imports System.Threading
Imports System.Globalization
Imports CalbeVex
Imports ElvaRia.Components.MediaEditor

Public Class _247Culture

#Region "Enum"
    Public Enum SupportedCountry
        AUS = 0
        GBR = 1
    End Enum
#End Region

    Private _countryCode As Int16

    Public ReadOnly Property CountryCode() As Int16
        Get
            Return _countryCode
        End Get
    End Property

    Private _showUploadURL As String

    Private _cultureInfo As CultureInfo

    Private _countryName As String

    Private _cvWebSite As String

    Public ReadOnly Property CountryName() As String
        Get
            Return _countryName
        End Get
    End Property

    Public ReadOnly Property _247CultureInfo() As CultureInfo
        Get
            Return _cultureInfo
        End Get
    End Property

    Public ReadOnly Property CVWebsite() As String
        Get
            Return _cvWebSite
        End Get
    End Property


    Public Sub New(ByVal countryCode As Int16)
        _countryCode = countryCode
    End Sub

    ''' <summary>
    ''' Fills the fields from the stored code, sets the culture and UI culture of the current thread
    ''' only, and then, when not standalone, calls WMVWarnningDialog.TryShow.
    ''' </summary>
    Public Sub SetCulture()
        Try
            Select Case _countryCode

                Case 61
                    _cvWebSite = "http://www.videoservice-au.example/"
                    _cultureInfo = New CultureInfo(CaptureAndConvert.Constants.AUS_CULTURE, True)
                    _countryName = CaptureAndConvert.Constants.AUS_COUNTRY_NAME
                Case 64
                    _cvWebSite = "http://www.videoservice-nz.example/"
                    _cultureInfo = New CultureInfo(CaptureAndConvert.Constants.NZL_CULTURE, True)
                    _countryName = CaptureAndConvert.Constants.NZL_COUNTRY_NAME
                Case 44
                    _cvWebSite = "http://www.videoservice-uk.example/"
                    _cultureInfo = New CultureInfo(CaptureAndConvert.Constants.GBR_CULTURE, True)
                    _countryName = CaptureAndConvert.Constants.GBR_COUNTRY_NAME
                Case 27
                    _cvWebSite = "http://www.videoservice-za.example/"
                    _cultureInfo = New CultureInfo(CaptureAndConvert.Constants.ZAF_CULTURE, True)
                    _countryName = CaptureAndConvert.Constants.ZAF_COUNTRY_NAME
            End Select


        Catch ex As Exception
            Log("Encountered an exception when setting culture info for 247 manager" + vbCrLf + ex.ToString)
        End Try

        ' An unknown code or a failed lookup leaves the thread's existing culture in place.
        If _cultureInfo IsNot Nothing Then
            Thread.CurrentThread.CurrentCulture = _cultureInfo
            Thread.CurrentThread.CurrentUICulture = _cultureInfo
        End If


        If Envt.Standalone = False Then
            WMVWarnningDialog.TryShow()
        End If


    End Sub

    ''' <summary>
    ''' Returns an empty array, not Nothing, for unknown codes, so callers can enumerate the result
    ''' without a null check.
    ''' </summary>
    Public Function GetRatingsByCountry(ByVal cc As Int16) As String()
        Select Case (cc)
            Case 61
                Return CV247Constants.AUS_VIDEORATINGS
            Case 64
                Return CV247Constants.NZL_VIDEORATINGS
            Case 44
                Return CV247Constants.GBR_VIDEORATINGS
            Case 27
                Return CV247Constants.ZAF_VIDEORATINGS
            Case Else
                Return New String() {}
        End Select
    End Function
    Private Sub Log(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.Log(msg)
    End Sub

End Class
