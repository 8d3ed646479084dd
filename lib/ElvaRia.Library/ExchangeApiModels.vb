Imports System.Runtime.Serialization

Namespace ElvaRia.Library.Api.Client.Controllers

    Public Class AuthorizationClient
        ''' <summary>
        ''' The redirect URI registered for the desktop client at the sign-in server (appSettings
        ''' "AuthorizationRedirectUrl"); the sign-in answer is posted to it.
        ''' </summary>
        Public Shared ReadOnly Property RedirectUrl As String
            Get
                Return If(System.Configuration.ConfigurationManager.AppSettings("AuthorizationRedirectUrl"), "urn:ietf:wg:oauth:2.0:oob")
            End Get
        End Property
    End Class

End Namespace

Namespace ElvaRia.Library.Api.Client.Models.Authorization.Client

    ''' <summary>
    ''' The OAuth token endpoint's answer; error is set instead of the tokens when it refuses.
    ''' </summary>
    <DataContract()>
    Public Class CvTokenResponse
        <DataMember(EmitDefaultValue:=False)> Public Property access_token As String
        <DataMember(EmitDefaultValue:=False)> Public Property refresh_token As String
        <DataMember(EmitDefaultValue:=False)> Public Property [error] As String
    End Class

End Namespace

Namespace ElvaRia.Library.Api.Client.Models

    ''' <summary>
    ''' A video as the exchange master list holds it; ids are the exchange's own.
    ''' </summary>
    <DataContract()>
    Public Class LSMasterVideo
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property TrackingCode As String
        <DataMember()> Public Property Rating As ULong
        <DataMember()> Public Property Duration As ULong
        <DataMember()> Public Property Categories As List(Of ULong)
        <DataMember()> Public Property Series As ULong?
        <DataMember()> Public Property Channel As ULong?
        <DataMember()> Public Property ProductionYear As Integer?
        <DataMember()> Public Property DateBroadcast As Date?
        <DataMember()> Public Property Metadata As VideoMetadata
    End Class

    <DataContract()>
    Public Class VideoMetadata
        <DataMember()> Public Property FileSize As ULong
        <DataMember()> Public Property EpisodeNumber As Integer?
    End Class

    <DataContract()>
    Public Class LSMasterSeries
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Description As String
    End Class

End Namespace
