' Declares how a login UI is shown: ShowLogin takes login defaults and a ResultHandler that
' receives cancel or the entered credentials and company.
Imports Prilelia.IP.Types
Namespace Interfaces

    Public Interface IAuthenticationUIProvider
        Function ShowLogin(ByVal useWindowsAuthenticaton As Boolean, ByVal userName As String, ByVal companies As IEnumerable(Of PrileliaCompanyInterface), ByVal displayName As String, ByVal handler As ResultHandler) As Object
        Function ShowOptions() As Boolean
    End Interface

    Public Delegate Function ResultHandler(ByVal isCancel As Boolean, userName As String, password As String, company As Object) As Boolean

End Namespace
