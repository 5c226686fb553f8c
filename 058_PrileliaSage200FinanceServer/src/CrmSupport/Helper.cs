/*
 * Passes CRM requests to one of two request helpers, chosen the first time any method needs one.
 * When the CRM service provider reports a connector, CrmConnectorServiceRequestHelper is used;
 * otherwise CrmServiceRequestHelper is used. Each public method forwards its arguments unchanged
 * and returns the helper's result.
 */
using System.Collections.Generic;
using Prilelia.Sage200.CrmService;

namespace Prilelia.Sage200.Finance.Server.CrmSupport
{
    using System;

    using Prilelia.DTO.Base;
    using Prilelia.Sage200.Finance.Types;
    using Prilelia.Sage200.Server.Core;

    public class Helper
    {
        private readonly ICrmServiceProvider _crmServiceProvider;

        

        private IServiceRequestHelper _serverRequestHelper;

        /// <summary>
        /// The provider is required because the choice of helper reads IsConnector from it.
        /// </summary>
        public Helper(ICrmServiceProvider crmServiceProvider)
        {
            _crmServiceProvider = crmServiceProvider ?? throw new ArgumentNullException(nameof(crmServiceProvider));
        }

        /// <summary>
        /// This static is separate from CrmConnectorServiceRequestHelper.ProgressStatusFilter, and
        /// the connector helper reads only its own.
        /// </summary>
        public static string ProgressStatusFilter { get; set; } = "";

        /// <summary>
        /// The helper is created on first access and kept, so a change to IsConnector after that
        /// does not switch implementations for this instance.
        /// </summary>
        private IServiceRequestHelper ServiceRequestHelper
        {
            get
            {
                if (_serverRequestHelper == null)
                {
                    if (_crmServiceProvider.IsConnector)
                    {
                        _serverRequestHelper = new CrmConnectorServiceRequestHelper();
                    }
                    else
                    {
                        _serverRequestHelper = new CrmServiceRequestHelper();
                    }
                }

                return _serverRequestHelper;
            }
        }

        public int? GetCompanyId(string companyName, WebService service)
        {
            return ServiceRequestHelper.GetCompanyId(companyName, service);
        }

        public int? GetAccountId(int companyId, int accountId, WebService service)
        {
            return ServiceRequestHelper.GetAccountId(companyId, accountId, service);
        }

        public int? GetSageAccountId(int crmAccountId, int companyId, WebService service)
        {
            return ServiceRequestHelper.GetSageAccountId(crmAccountId, companyId, service);
        }

        public List<OpportunityDTO> GetOpportunities(int crmAccountId, WebService service)
        {
            return ServiceRequestHelper.GetOpportunities(crmAccountId, service);
        }

        public List<OpportunityDTO> GetOpportunities(WebService service)
        {
            return ServiceRequestHelper.GetOpportunities(service);
        }

        public OpportunityDTO GetOpportunity(int id, WebService service)
        {
            return ServiceRequestHelper.GetOpportunity(id, service);
        }

        public OpportunityDTO GetOpportunityWithoutStatus(int id, WebService service)
        {
            return ServiceRequestHelper.GetOpportunityWithoutStatus(id, service);
        }

        public List<CodeAndNameDTO> GetTeams(WebService service)
        {
            return ServiceRequestHelper.GetTeams(service);
        }

        public bool IsValidOpportunityId(int accountId, int opportunityId, WebService service)
        {
            return ServiceRequestHelper.IsValidOpportunityId(accountId, opportunityId, service);
        }

        public string GetOpportunityDescription(int opportunityId, WebService service)
        {
            return ServiceRequestHelper.GetOpportunityDescription(opportunityId, service);
        }

        /// <summary>
        /// HasRecords is also forwarded, so it follows whichever helper was chosen.
        /// </summary>
        public bool HasRecords(queryrecordresult queryResult)
        {
            return ServiceRequestHelper.HasRecords(queryResult);
        }
    }
}
