' Declares lookups for opportunities (all of them, by account or by id), the customer for an
' opportunity, a list of teams, and a step that takes a sequence of sales order DTOs and returns a
' sequence of the same base type.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types

Namespace Quotation

  Public Interface IOpportunityHelper
    Function GetOpportunites() As List(Of OpportunityDTO)
    Function GetOpportunities(account As String) As List(Of OpportunityDTO)
    Function GetCustomer(opportunity As OpportunityDTO) As CustomerBrowseDTO

    Function GetOpportunity(id As Integer) As OpportunityDTO
    Function GetTeams() As List(Of CodeAndNameDTO)
    Function PopulateOpportuniyDescription(orders As IEnumerable(Of SalesOrderDTOBase)) As IEnumerable(Of SalesOrderDTOBase)

  End Interface

End Namespace
