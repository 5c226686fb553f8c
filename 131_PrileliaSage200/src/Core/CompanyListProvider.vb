' Turns Sage company collections into lists of CompanyDetailDTO. Companies applies the session
' context before it reads the companies of the wrapped application, so SessionContext must be
' assigned before it is called. GetAllCompanies reads a new collection straight from the companies
' factory and does not use the session context.
Imports Prilelia.API.Common
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.SystemManager.CompaniesFactory
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Utility

Namespace Core
    Public Class CompanyListProvider
        Implements Prilelia.Sage200.Types.ICompaniesListProvider

        Private _application As SageApplication
        Private _sessionContext As ISessionContext

        Public Sub New(application As SageApplication)
            _application = application
        End Sub


        Public Property SessionContext As ISessionContext Implements Prilelia.Sage200.Types.ICompaniesListProvider.SessionContext
            Get
                Return _sessionContext
            End Get
            Set(value As ISessionContext)
                _sessionContext = value
            End Set
        End Property

#Region "ICompanyListProvider interface"

        Public Function Companies() As List(Of Prilelia.API.Types.Models.CompanyDetailDTO) Implements Prilelia.Sage200.Types.ICompaniesListProvider.Companies
            Try
                ' If SessionContext was never assigned, this line throws a NullReferenceException
                ' before any company is read.
                SessionContext.SetContext()
                Return _application.Application.Companies.ConvertToCompanyList()

            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function GetAllCompanies() As List(Of Prilelia.API.Types.Models.CompanyDetailDTO) Implements Prilelia.Sage200.Types.ICompaniesListProvider.GetAllCompanies
            ' This path skips SessionContext.SetContext, so it works even when no session context
            ' has been assigned.
            Return CompaniesFactory.Factory.CreateNew().ConvertToCompanyList()
        End Function

#End Region

    End Class
End Namespace
