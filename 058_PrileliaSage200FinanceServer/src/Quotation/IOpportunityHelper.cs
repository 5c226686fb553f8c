/*
 * Opportunity lookups list opportunities overall or per account, fetch one by numeric id, list
 * teams and map an opportunity to its customer. One member takes a sequence of sales order DTOs
 * and returns a sequence of the same type.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Sage200.Finance.Server.Quotation {
    public interface IOpportunityHelper
    {
        CustomerBrowseDTO GetCustomer(OpportunityDTO opportunity);
        List<OpportunityDTO> GetOpportunites();
        List<OpportunityDTO> GetOpportunities(string account);
        OpportunityDTO GetOpportunity(int id);
        List<CodeAndNameDTO> GetTeams();
        IEnumerable<SalesOrderDTOBase> PopulateOpportuniyDescription(IEnumerable<SalesOrderDTOBase> orders);
    }
}
