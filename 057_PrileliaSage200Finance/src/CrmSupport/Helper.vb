Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.CrmService
Imports Prilelia.Sage200.Finance.Types

Namespace CrmSupport

    ''' <summary>
    ''' Facade that forwards each call to the connector or standard request helper.
    ''' </summary>
    Public Class Helper

        Public Property CrmServiceProvider() As Sage200.Core.ICrmServiceProvider

        Private _serverRequestHelper As IServiceRequestHelper

#Region "Constructor"

        ''' <summary>
        ''' This shared property is separate from
        ''' CrmConnectorServiceRequestHelper.ProgressStatusFilter. Setting it does not change the
        ''' filter the connector helper uses.
        ''' </summary>
        Public Shared Property ProgressStatusFilter As String = ""

        Private ReadOnly Property ServiceRequestHelper As IServiceRequestHelper
            Get
                ' The helper is chosen on first use and kept. CrmServiceProvider must be set
                ' before then, and changing it later does not switch helpers.
                If _serverRequestHelper Is Nothing Then
                    If CrmServiceProvider.IsConnector Then
                        _serverRequestHelper = New CrmConnectorServiceRequestHelper()
                    Else
                        _serverRequestHelper = New CrmServiceRequestHelper()
                    End If

                End If
                Return _serverRequestHelper
            End Get
        End Property
#End Region


#Region "Methods"

        Function GetCompanyId(companyName As String, service As WebService) As Integer?

            ' The connector helper ignores companyName and always returns the active company
            ' number.
            Return ServiceRequestHelper.GetCompanyId(companyName, service)
        End Function

        Public Function GetAccountId(companyId As Integer, accountId As Integer, service As WebService) _
            As Integer?

            Return ServiceRequestHelper.GetAccountId(companyId, accountId, service)

        End Function

        Public Function GetSageAccountId(crmAccountId As Integer,
                                         companyId As Integer,
                                         service As WebService) As Integer?

            Return ServiceRequestHelper.GetSageAccountId(crmAccountId, companyId, service)
        End Function

        ''' <summary>
        ''' get the opportunities for this CRM Company
        ''' </summary>
        ''' <param name="service"></param> a valid crm service 
        ''' <param name="crmAccountId"></param> the CRM account number of the company on the opportunity
        ''' <returns>Collection of opportunities</returns>
        Public Function GetOpportunities(crmAccountId As Integer, service As WebService) _
            As List(Of OpportunityDTO)
            Return ServiceRequestHelper.GetOpportunities(crmAccountId, service)
        End Function

        ''' <summary>
        ''' get the opportunities for all companies
        ''' </summary>
        ''' <param name="service"></param> a valid crm service 
        ''' <returns>Collection of opportunities</returns>
        Public Function GetOpportunities(service As WebService) As List(Of OpportunityDTO)
            Return ServiceRequestHelper.GetOpportunities(service)
        End Function

        ''' <summary>
        ''' get ALL opportunities that match (this includes those that have not been won)
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="service"></param>
        ''' <returns>the opportunity DTO, or Nothing if no match</returns>
        Public Function GetOpportunity(id As Integer, service As WebService) As OpportunityDTO
            ' Whether a status filter applies is decided by the chosen helper. The connector
            ' helper filters by its own ProgressStatusFilter.
            Return ServiceRequestHelper.GetOpportunity(id, service)
        End Function

        ''' <summary>
        ''' get ALL opportunities that match (this includes those that have not been won)
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="service"></param>
        ''' <returns>the opportunity DTO, or Nothing if no match</returns>
        Public Function GetOpportunityWithoutStatus(id As Integer, service As WebService) As OpportunityDTO
            ' Use this when an opportunity must be found whatever its status.
            Return ServiceRequestHelper.GetOpportunityWithoutStatus(id, service)
        End Function


        ''' <summary>
        ''' get the Teams from the the crm system
        ''' </summary>
        ''' <param name="service">a valid WebService</param>
        ''' <returns>the list of CodeAndNameDTO for all teams</returns>
        Public Function GetTeams(service As WebService) As List(Of CodeAndNameDTO)

            Return ServiceRequestHelper.GetTeams(service)
        End Function

        ''' <summary>
        ''' check if the Opportunity is valid for the customers account
        ''' </summary>
        '''<returns>TRUE - valid :: FALSE - invalid</returns>
        Public Function IsValidOpportunityId(accountId As Integer, opportunityId As Integer, service As WebService) _
            As Boolean
            Return ServiceRequestHelper.IsValidOpportunityId(accountId, opportunityId, service)
        End Function

        ''' <summary>
        ''' get the description for an opportunity
        ''' </summary>
        Public Function GetOpportunityDescription(opportunityId As Integer,
                                                  service As WebService) As String
            Return ServiceRequestHelper.GetOpportunityDescription(opportunityId, service)
        End Function

        Public Function HasRecords(queryResult As queryrecordresult) As Boolean
            Return ServiceRequestHelper.HasRecords(queryResult)
        End Function

#End Region
    End Class
End Namespace
