' Gives the current company name. A name entered through the Excelerator object wins, and
' otherwise the active company from the user's login details is used. Both Excelerator and
' UserDetailsProvider must be set before the call.
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public Class CompanyNameProvider
    Implements ICompanyNameProvider
    Public Event GetCompany(ByRef companyname As String) Implements ICompanyNameProvider.GetCompany
    Public Property Excelerator As Excelerator.Core.ExceleratorBase

    <Dependency()> _
    Property UserDetailsProvider As IUserDetailsProvider

    Public Function GetCurrentCompanyName() As String Implements ICompanyNameProvider.GetCurrentCompanyName
        Dim result As String
        Dim companyName As String = String.Empty

        Excelerator.GetEnteredCompany(companyName)

        ' An empty or whitespace-only entered name counts as none and falls back to the login
        ' details.
        If String.IsNullOrWhiteSpace(companyName) Then
            result = UserDetailsProvider.GetUserLoginDetails.ActiveCompany.Name
        Else
            result = companyName
        End If

        Return result
    End Function
End Class
End Namespace
