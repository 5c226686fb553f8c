' Declares what an authentication provider must offer: log in, report authentication state and
' available applications, open a template for an application, change the password and log out.
' Only GetOptionSettings carries WCF operation and fault contract attributes, and it is marked as
' needing no IP access.
Imports System.ServiceModel
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.IP.Types.Attributes
Imports Prilelia.IP.Types.Security

Namespace Core

    Public Interface IAuthenticationProvider

        Function DoLogin() As Boolean

        ReadOnly Property Applications() As List(Of ApplicationDetail)

        ReadOnly Property IsAuthenticated() As Boolean

        Property UserNameReadOnly() As Boolean

        Function OpenTemplate(application As ApplicationDetail, fileName As String) As String

        Function ChangePassword(oldPassword As String, newPassword As String) As Boolean

        Sub Logout()

        <OperationContract(),
        FaultContract(GetType(ServiceFault)),
        IPPermissionsRequired(IPAccessRequired:=IPAccessRequired.None)>
        Function GetOptionSettings(applicationDetails As List(Of ApplicationDetail)) As List(Of ApplicationDetail)

    End Interface

End Namespace
