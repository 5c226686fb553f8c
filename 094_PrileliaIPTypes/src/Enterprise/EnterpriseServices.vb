Imports System.ServiceModel
Imports System.Runtime.Serialization
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Enterprise.Types.Core

' The central server's service contracts, as the Enterprise client calls them.
Namespace Global.Prilelia.Enterprise.Types

    ''' <summary>
    ''' Log-in and the user's account: the applications the user may use, their option settings and
    ''' templates, and the password. Log-in answers with the token in the reply's PrileliaToken header.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example")>
    Public Interface IAuthenticationServices
        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function Login() As List(Of ApplicationDetail)

        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Sub Logout()

        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function ChangePassword(oldPassword As String, newPassword As String) As Boolean

        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function GetOptionSettings(applicationDetails As List(Of ApplicationDetail)) As List(Of ApplicationDetail)

        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function GetTemplate(applicationName As String, fileName As String) As Byte()
    End Interface

    ''' <summary>
    ''' The IP service of an application: the companies the user may use, and the module's metadata
    ''' with the range permissions of the user's role.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example")>
    Public Interface IIPServices
        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function GetAllowedCompanyList() As List(Of Prilelia.IP.Types.PrileliaCompanyInterface)

        <OperationContract(), FaultContract(GetType(ServiceFault))>
        Function GetCombinedMetadata() As CombinedIPAndAPIMetadata
    End Interface

    <DataContract([Namespace]:="http://www.vendor.example")>
    Public Class CombinedIPAndAPIMetadata
        <DataMember()> Public Property MetaDataDefinition As MetaDataDefinition
        <DataMember()> Public Property RangePermissionsList As Prilelia.IP.Types.RangePermissionsList
    End Class

End Namespace
