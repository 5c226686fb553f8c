/*
 * Auto-allocation validator for sales. It creates a new sales allocation adjustment and attaches
 * the customer found by account name through the injected customer data access object.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using System;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesAutoAllocationValidator : AutoAllocationValidator
    {
        private ICustomerDAO _customerDAO;

        public SalesAutoAllocationValidator(ICustomerDAO customerDAO)
        {
            // Construction fails when no customer DAO is supplied, so SetTrader never needs to
            // check for it.
            _customerDAO = customerDAO ?? throw new ArgumentNullException("customerDAO");
        }

        protected override TradingAllocationAdjustment CreateTraderAllocationAdjustment(TraderAllocationDTO allocationDto)
        {
            return SalesAllocationAdjustmentFactory.Factory.CreateNew();
        }

        protected override bool SetTrader(string accountName, TradingAllocationAdjustment traderAllocationObject)
        {
            Customer tmp = _customerDAO.GetCustomerData(accountName);

            // An unknown account throws instead of returning false, so a true result only ever
            // means the trader was set.
            if (tmp == null)
            {
                throw new Exception(string.Format("Invalid customer '{0}'", accountName));
            }

            traderAllocationObject.Trader = tmp;
            return true;
        }
    }
}
