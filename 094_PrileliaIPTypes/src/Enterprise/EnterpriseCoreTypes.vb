Imports System.Runtime.Serialization

' The types the Enterprise client and the central server exchange: the token header, the
' applications (modules) a user may use, with their service address, templates and options.
Namespace Global.Prilelia.Enterprise.Types.Core

    ''' <summary>
    ''' The "PrileliaToken" SOAP header: the user's credentials on the log-in request, the token the
    ''' server hands out, the application called and the company it works in.
    ''' </summary>
    <DataContract(Name:="PrileliaToken", [Namespace]:="http://www.vendor.example")>
    Public Class WCFSoapHeader
        <DataMember()> Public Property UserName As String
        <DataMember()> Public Property Password As String
        <DataMember()> Public Property ApplicationName As String
        <DataMember()> Public Property Token As String
        <DataMember()> Public Property CurrentCompany As String
    End Class

    ''' <summary>
    ''' An application (module) the server authorises for the user.
    ''' </summary>
    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class ApplicationDetail
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property ServiceDetails As ServiceDetails
        <DataMember()> Public Property ApplicationTemplate As ApplicationTemplate
        <DataMember()> Public Property ApplicationOptions As ApplicationOptions

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class ServiceDetails
        ''' <summary>The application's base address; its services lie below it.</summary>
        <DataMember()> Public Property Endpoint As String
    End Class

    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class ApplicationTemplate
        <DataMember()> Public Property UseServerTemplate As Boolean
        <DataMember()> Public Property Templates As New List(Of TemplateDTO)
    End Class

    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class TemplateDTO
        <DataMember()> Public Property FileName As String
    End Class

    <CollectionDataContract([Namespace]:="http://www.vendor.example")>
    Public Class ApplicationOptions
        Inherits List(Of ApplicationOption)
    End Class

    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class ApplicationOption
        <DataMember()> Public Property Key As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property Value As String
    End Class

    ''' <summary>
    ''' The fault the server's operations report.
    ''' </summary>
    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class ServiceFault
        <DataMember()> Public Property Message As String
    End Class

End Namespace
