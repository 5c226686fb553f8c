/*
 * Queries the CRM web service that is passed into every call. It resolves company and account ids
 * between the CRM and Sage, lists or fetches opportunities, lists teams, and checks whether an
 * opportunity id is valid for an account. The id lookups return int?, so callers must handle a
 * null result.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.CrmService;

namespace Prilelia.Sage200.Finance.Server
{
    public interface IServiceRequestHelper
    {
        int? GetAccountId(int companyId, int accountId, WebService service);
        int? GetCompanyId(String companyName, WebService service);
        List<OpportunityDTO> GetOpportunities(int crmAccountId, WebService service);
        List<OpportunityDTO> GetOpportunities(WebService service);
        OpportunityDTO GetOpportunity(int id, WebService service);
        string GetOpportunityDescription(int opportunityId, WebService service);
        OpportunityDTO GetOpportunityWithoutStatus(int id, WebService service);
        int? GetSageAccountId(int crmAccountId, int companyId, WebService service);
        List<CodeAndNameDTO> GetTeams(WebService service);
        bool HasRecords(queryrecordresult queryResult);
        bool IsValidOpportunityId(int accountId, int opportunityId, WebService service);
    }
}
