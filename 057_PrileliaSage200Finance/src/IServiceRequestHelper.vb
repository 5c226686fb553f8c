' Defines the lookups a helper offers for CRM companies, accounts, opportunities and teams. Every
' method except HasRecords takes the CrmService WebService it should query as a parameter, so an
' implementation is handed its connection on each call.
Imports Prilelia.Sage200.CrmService

Public Interface IServiceRequestHelper

    ''' <summary>
    ''' Id lookups return Integer?, so a caller can tell "no match" (Nothing) apart from a real id.
    ''' </summary>
    Function GetAccountId(companyId As Integer, accountId As Integer, service As WebService) As Integer?
    Function GetCompanyId(companyName As String, service As WebService) As Integer?
    Function GetOpportunity(id As Integer, service As WebService) As Types.OpportunityDTO
    Function GetOpportunityWithoutStatus(id As Integer, service As WebService) As Types.OpportunityDTO
    Function GetOpportunityDescription(opportunityId As Integer, service As WebService) As String
    Function GetOpportunities(crmAccountId As Integer, service As WebService) As List(Of Types.OpportunityDTO)
    Function GetOpportunities(service As WebService) As List(Of Types.OpportunityDTO)
    Function GetSageAccountId(crmAccountId As Integer, companyId As Integer, service As WebService) As Integer?
    Function GetTeams(service As WebService) As List(Of DTO.Base.CodeAndNameDTO)
    Function IsValidOpportunityId(accountId As Integer, opportunityId As Integer, service As WebService) As Boolean
    ''' <summary>
    ''' HasRecords only inspects a query result that was already fetched, so it needs no service.
    ''' </summary>
    Function HasRecords(queryResult As queryrecordresult) As Boolean
End Interface
