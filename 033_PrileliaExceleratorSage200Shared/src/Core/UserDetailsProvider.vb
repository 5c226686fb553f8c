Imports Prilelia.API.Types.Models
Imports Prilelia.Sage200.Types.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Core
Public Class UserDetailsProvider
    Implements IUserDetailsProvider
    ''' <summary>
    ''' Shared, so every UserDetailsProvider instance reads and writes this one login record for the
    ''' whole process.
    ''' </summary>
    Private Shared ReadOnly UserLoginDetails As New UserLoginDetails

    Public ReadOnly Property GetUserLoginDetails As UserLoginDetails Implements IUserDetailsProvider.GetUserLoginDetails
        Get
            Return (UserLoginDetails)
        End Get
    End Property

    Public Sub SetLoginDetails(userName As String, password As String) Implements IUserDetailsProvider.SetLoginDetails
        UserLoginDetails.UserName = userName
        UserLoginDetails.Password = password
    End Sub

    ''' <summary>
    ''' Sets the user name and password first, then the active company.
    ''' </summary>
    Public Sub SetLoginDetails(userName As String, password As String, company As Prilelia.API.Types.Models.CompanyDetailDTO) Implements IUserDetailsProvider.SetLoginDetails
        SetLoginDetails(userName, password)
        SetCompanyDetails(company)
    End Sub

    Public Sub SetCompanyDetails(company As Prilelia.API.Types.Models.CompanyDetailDTO) Implements IUserDetailsProvider.SetCompanyDetails
        UserLoginDetails.ActiveCompany = company
    End Sub

    Public Sub SetAuthenticated() Implements IUserDetailsProvider.SetAuthenticated
        UserLoginDetails.IsAuthenticated = True
    End Sub

    ''' <summary>
    ''' Clears the shared record in place, since the ReadOnly field cannot be given a new object.
    ''' This also empties CompanyPassword and MappedCompanyWithExcelerator, which no setter in this
    ''' class touches.
    ''' </summary>
    Public Sub Reset() Implements IUserDetailsProvider.Reset
        UserLoginDetails.IsAuthenticated = False
        UserLoginDetails.UserName = String.Empty
        UserLoginDetails.Password = String.Empty
        UserLoginDetails.ActiveCompany = Nothing
        UserLoginDetails.CompanyPassword = String.Empty
        UserLoginDetails.MappedCompanyWithExcelerator.Clear()
    End Sub
End Class
End Namespace
