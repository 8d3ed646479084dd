Imports System.Runtime.Serialization

Namespace ElvaRia.Exchange.Client.Component.Models

    ''' <summary>
    ''' An exchange category; ParentId 0 marks a division (top level).
    ''' </summary>
    <DataContract()>
    Public Class NewHomeCategory
        <DataMember()> Public Property Id As ULong
        <DataMember()> Public Property ParentId As ULong
        <DataMember()> Public Property Name As String
    End Class

    <DataContract()>
    Public Class MediaChannel
        <DataMember()> Public Property Id As ULong
        <DataMember()> Public Property Name As String
    End Class

    <DataContract()>
    Public Class VideoRating
        <DataMember()> Public Property Id As ULong
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Code As String
    End Class

    <DataContract()>
    Public Class VideoSeries
        <DataMember()> Public Property Id As ULong
        <DataMember()> Public Property Name As String
    End Class

End Namespace
