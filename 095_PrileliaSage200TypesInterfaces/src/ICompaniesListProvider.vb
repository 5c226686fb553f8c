Imports Prilelia.API.Types.Models
Imports Prilelia.Sage200.Server.Types

Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' Lists the Sage 200 companies: those of the connected session, or all that Sage knows.
    ''' </summary>
    Public Interface ICompaniesListProvider

        Property SessionContext As ISessionContext

        Function Companies() As List(Of CompanyDetailDTO)

        Function GetAllCompanies() As List(Of CompanyDetailDTO)

    End Interface
End Namespace
