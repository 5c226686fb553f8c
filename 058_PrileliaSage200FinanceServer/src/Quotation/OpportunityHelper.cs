/*
 * Reads and enriches sales opportunity data from a linked CRM for sales orders and quotations, and
 * maps a CRM opportunity back to a Sage customer. Each public method first checks IsCrmLinked. It
 * then opens a disposable service instance provider in a using block and takes one WebService from
 * it, which it passes to every Helper call for that request. Account-based lookups follow a fixed
 * chain: active company name to CRM company id, then Sage trading account to CRM account id (or
 * the reverse), then opportunities. When CRM is not linked, some methods throw while others return
 * null or an empty list.
 */
using Prilelia.Sage200.Finance.Server.CrmSupport;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.CrmService;
using Prilelia.Sage200.Server.Core;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting.Common;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using static Sage.Accounting.Application;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Quotation
{
    using Helper = Prilelia.Sage200.Finance.Server.CrmSupport.Helper;

    /// <summary>
    /// Delegates all CRM queries to the injected Helper and adds only the linking checks, the
    /// conversions and the error messages.
    /// </summary>
    public class OpportunityHelper : IOpportunityHelper
    {
        private ICrmServiceProvider _crmServiceProvider;
        private Helper _helper;

        public OpportunityHelper(ICrmServiceProvider crmServiceProvider, Helper helper)
        {
            _crmServiceProvider = crmServiceProvider ?? throw new ArgumentNullException(nameof(crmServiceProvider));
            _helper = helper ?? throw new ArgumentNullException(nameof(helper));
        }

        public IEnumerable<SalesOrderDTOBase> PopulateOpportuniyDescription(IEnumerable<SalesOrderDTOBase> orders)
        {
            // Skips opening a CRM connection unless at least one order carries an OpportunityID,
            // so orders without one cost no service call. The sequence is enumerated twice, once
            // here and once by the loop.
            if (_crmServiceProvider.IsCrmLinked && orders.Any(x => x.CustomValues != null && x.CustomValues.ContainsKey("OpportunityID")))
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    WebService crmService = crmServiceProvider.GetInstance();

                    // The foreach casts every element to SalesOrderDTO, so each order passed in
                    // must be that type, including orders without an OpportunityID.
                    foreach (SalesOrderDTO sales in orders)
                    {
                        if (sales.CustomValues != null && sales.CustomValues.ContainsKey("OpportunityID"))
                        {
                            // The stored OpportunityID is an object and is converted with VB
                            // rules. When the helper finds no opportunity, the order is left
                            // unchanged.
                            OpportunityDTO opportunity = _helper.GetOpportunityWithoutStatus(Conversions.ToInteger(sales.CustomValues["OpportunityID"]), crmService);

                            if (opportunity != null)
                            {
                                // Copies five opportunity details onto the order's CustomValues
                                // under fixed keys. The same collection of orders is returned, now
                                // carrying these values.
                                sales.CustomValues.Add("OpportunityDescription", opportunity.Description);
                                sales.CustomValues.Add("TeamId", opportunity.ChannelId);
                                sales.CustomValues.Add("TeamDescription", opportunity.ChannelDescription);
                                sales.CustomValues.Add("Owner", opportunity.Assigned.FullName);
                                sales.CustomValues.Add("CustomerContact", opportunity.Person.FullName);
                            }
                        }
                    }
                }
            }

            return orders;
        }

        public List<OpportunityDTO> GetOpportunities(string account)
        {
            // An empty or null account falls back to the unfiltered list. That fallback throws
            // when CRM is not linked.
            if (string.IsNullOrEmpty(account))
            {
                return GetOpportunites();
            }

            if (_crmServiceProvider.IsCrmLinked)
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    WebService crmService = crmServiceProvider.GetInstance();
                    string companyName = StaticActiveCompany.Name;
                    int? crmCompanyId = _helper.GetCompanyId(companyName, crmService);

                    if (crmCompanyId == null)
                    {
                        throw new Exception(string.Format("{0} - invalid company name", companyName));
                    }

                    // Resolves the Sage customer by reference so its trading account id can be
                    // matched to a CRM account.
                    Customer customer = CustomerFactory.Factory.Fetch(account);

                    if (customer == null)
                    {
                        throw new Exception(string.Format("{0} - invalid account code", account));
                    }

                    // TradingAccountID is converted to int by way of long before it is passed as
                    // the Sage-side id of the account.
                    int? accountId = _helper.GetAccountId(crmCompanyId.Value, (int)(long)customer.TradingAccountID, crmService);

                    if (accountId == null)
                    {
                        throw new Exception(string.Format("{0} - invalid account code", account));
                    }

                    // Returns only the opportunities attached to the resolved CRM account. Each
                    // failed step above throws with the company name or account code instead of
                    // returning an empty list.
                    return _helper.GetOpportunities(accountId.Value, crmService);
                }
            }

            throw new Exception("CRM connection details required");
        }

        public List<OpportunityDTO> GetOpportunites()
        {
            if (_crmServiceProvider.IsCrmLinked)
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    return _helper.GetOpportunities(crmServiceProvider.GetInstance());
                }
            }

            throw new Exception("CRM connection details required");
        }

        public CustomerBrowseDTO GetCustomer(OpportunityDTO opportunity)
        {
            // This check runs before the CRM link check, so an opportunity with AccountId 0 throws
            // even when CRM is not linked.
            if (opportunity.AccountId == 0)
            {
                throw new Exception(string.Format("No account associated with opportunity - '{0}'", opportunity.Description));
            }

            if (_crmServiceProvider.IsCrmLinked)
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    WebService crmService = crmServiceProvider.GetInstance();
                    string companyName = StaticActiveCompany.Name;
                    int? crmCompanyId = _helper.GetCompanyId(companyName, crmService);

                    if (crmCompanyId == null)
                    {
                        throw new Exception(string.Format("Company '{0}' is not linked with CRM", companyName));
                    }

                    // Maps the CRM account back to a Sage customer account id within the active
                    // company's CRM company.
                    int? sageAccountId = _helper.GetSageAccountId(opportunity.AccountId, crmCompanyId.Value, crmService);

                    if (sageAccountId == null)
                    {
                        throw new Exception(string.Format("No account associated with opportunity - '{0}'", opportunity.Description));
                    }

                    Customers customers = CustomersFactory.Factory.CreateNew();

                    // Filters customers on SLCustomerAccountID equal to the id from CRM, and takes
                    // the first match as the customer.
                    customers.Query.Filters.Add(new Filter("SLCustomerAccountID", Sage.Common.Data.FilterOperator.Equal, sageAccountId));

                    if (customers.First == null)
                    {
                        throw new Exception(string.Format("Couldn't find customer id : {0} in Sage for company : {1}", sageAccountId, companyName));
                    }

                    Customer customer = customers.First;

                    return new CustomerBrowseDTO
                    {
                        AccountName = customer.Name,
                        AccountReference = customer.Reference,
                        ShortName = customer.ShortName
                    };
                }
            }

            // Returns null, not an exception, when CRM is not linked, so callers must handle a
            // missing customer.
            return null;
        }

        public List<Prilelia.DTO.Base.CodeAndNameDTO> GetTeams()
        {
            if (_crmServiceProvider.IsCrmLinked)
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    WebService crmService = crmServiceProvider.GetInstance();

                    return _helper.GetTeams(crmService);
                }
            }

            // Returns an empty list when CRM is not linked, so a list of teams can still be bound.
            return new List<Prilelia.DTO.Base.CodeAndNameDTO>();
        }

        public OpportunityDTO GetOpportunity(int id)
        {
            if (_crmServiceProvider.IsCrmLinked)
            {
                using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
                {
                    return _helper.GetOpportunity(id, crmServiceProvider.GetInstance());
                }
            }

            // Returns null when CRM is not linked, the same result a caller may get for an id the
            // helper cannot find.
            return null;
        }
    }
}
