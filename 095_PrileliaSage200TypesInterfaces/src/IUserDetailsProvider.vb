' Contract for filling one UserLoginDetails record: set credentials, with or without a company,
' set the company alone, mark it authenticated, or Reset.
Imports Prilelia.API.Types.Models

Public Interface IUserDetailsProvider


    ReadOnly Property GetUserLoginDetails() As UserLoginDetails



    Sub SetLoginDetails(userName As String, password As String)

    Sub SetLoginDetails(userName As String, password As String, company As CompanyDetailDTO)


    Sub SetCompanyDetails(company As CompanyDetailDTO)


    Sub SetAuthenticated()
    Sub Reset()

End Interface
