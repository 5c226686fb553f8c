/*
 * Validates the CRM opportunity id given on a quotation and stores it on the underlying Sage
 * quote. Validation runs only when CRM is linked, the object is a QuotationDTO, and the
 * OpportunityID differs from the quote's ExternalReference. It resolves the active company and the
 * customer's CRM account, asks the helper whether the opportunity belongs to that account, and on
 * success writes the id to ExternalReference, or to CRMReference and CRMAccount in connector mode.
 * An unknown company or account throws rather than adding a validation message.
 */
using Prilelia.Sage200.Finance.Server.CrmSupport;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.CrmService;
using Prilelia.Sage200.Server.Core;
using Sage.Accounting.SOP;
using System.Collections.Generic;
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.Finance.Server.Quotation
{
    using Helper = Prilelia.Sage200.Finance.Server.CrmSupport.Helper;

    public class OpportunityValidator : API.Common.Validation.DTOValidatorBase<SalesOrderDTOBase>
    {
        private ICrmServiceProvider _crmServiceProvider;
        private Helper _helper;
        /// <summary>
        /// Shared between InternalValidate and ValidateOpportunityId. It is reset to null before
        /// each check and then holds the CRM account id that GetAccountId returns, which is later
        /// written to CRMAccount.
        /// </summary>
        private int? _crmCompanyId;

        public OpportunityValidator(ICrmServiceProvider crmServiceProvider, Helper helper)
        {
            _crmServiceProvider = crmServiceProvider ?? throw new ArgumentNullException(nameof(crmServiceProvider));
            _helper = helper ?? throw new ArgumentNullException(nameof(helper));
        }

        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            bool isValid = true;

            if (!_crmServiceProvider.IsCrmLinked)
            {
                // An unlinked CRM makes every object valid. Objects that are not quotations also
                // pass unchanged below.
                return isValid;
            }

            // The account is the first message parameter. The opportunity id is appended only on
            // failure, for the InvalidOpportunityID message.
            MessageParameters = new List<string>(new string[] { objectToValidate.Account });

            if (objectToValidate is QuotationDTO)
            {
                SOPQuote sopQuote = (SOPQuote)objectToValidate.SageObject;

                // Uses VB object comparison, with a binary rather than text compare, between the
                // quote field and the supplied id. An id equal to the stored ExternalReference is
                // not revalidated.
                if (objectToValidate.CustomValues != null && objectToValidate.CustomValues.ContainsKey("OpportunityID") &&
                    Conversions.ToBoolean(Operators.ConditionalCompareObjectNotEqual(sopQuote.Fields["ExternalReference"].Value, objectToValidate.CustomValues["OpportunityID"], false)))
                {
                    _crmCompanyId = null;

                    if (!ValidateOpportunityId(Conversions.ToInteger(objectToValidate.CustomValues["OpportunityID"]), (int)(long)sopQuote.Customer.TradingAccountID, sopQuote.Customer.Name))
                    {
                        MessageParameters.Add(Conversions.ToString(objectToValidate.CustomValues["OpportunityID"]));
                        AddMessage("InvalidOpportunityID");
                        isValid = false;
                    }
                    else
                    {
                        // In non-connector mode the id goes to ExternalReference. Connector mode
                        // writes CRMReference instead, plus the account id that
                        // ValidateOpportunityId stored in _crmCompanyId.
                        if (!_crmServiceProvider.IsConnector)
                        {
                            sopQuote.Fields["ExternalReference"].Value = objectToValidate.CustomValues["OpportunityID"];
                        }
                        else
                        {
                            sopQuote.Fields["CRMReference"].Value = objectToValidate.CustomValues["OpportunityID"];
                            if (_crmCompanyId.HasValue) sopQuote.Fields["CRMAccount"].Value = _crmCompanyId.Value;
                        }
                    }
                }
            }

            return isValid;
        }

        private bool ValidateOpportunityId(int opportunityId, int customerId, string account)
        {
            using (IServiceInstanceProvider crmServiceProvider = _crmServiceProvider.ServiceInstanceProvider())
            {
                WebService crmService = crmServiceProvider.GetInstance();
                int? crmCompanyId = _helper.GetCompanyId(Sage.Accounting.Application.StaticActiveCompany.Name, crmService);

                if (crmCompanyId == null)
                {
                    throw new Exception(string.Format("{0} - invalid company name", Sage.Accounting.Application.StaticActiveCompany.Name));
                }

                // Stores the customer's CRM account id in the shared field so InternalValidate can
                // reuse it without a second lookup.
                _crmCompanyId = _helper.GetAccountId(crmCompanyId.Value, customerId, crmService);

                if (_crmCompanyId == null)
                {
                    throw new Exception(string.Format("{0} - invalid account code", account));
                }

                return _helper.IsValidOpportunityId(_crmCompanyId.Value, opportunityId, crmService);
            }
        }
    }
}
