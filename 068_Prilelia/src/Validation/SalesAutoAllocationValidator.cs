/*
 * Looks up a customer by account name through the injected DAO and sets it as the trader on an
 * allocation adjustment, overriding the base SetTrader hook.
 */
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using System;

namespace Validation
{
    /// <summary>
    /// Sales Auto Allocation validator
    /// </summary>
    public class SalesAutoAllocationValidator : AutoAllocationValidator
    {
        private ICustomerDAO _customerDAO;
        public SalesAutoAllocationValidator(ICustomerDAO customerDAO)
        {
            // A null DAO is rejected at construction, so SetTrader can call it without a null
            // check.
            _customerDAO = customerDAO ?? throw new ArgumentNullException("customerDAO");
        }
        protected override bool SetTrader(string accountName, TradingAllocationAdjustment traderAllocationObject)
        {
            var customer = _customerDAO.GetCustomerData(accountName);
            if (customer == null)
            {
                // An unknown account ends the call with an exception rather than returning false,
                // so callers only ever see true or a throw.
                throw new Exception($"Invalid customer '{accountName}'");
            }
            traderAllocationObject.Trader = customer;
            return true;
        }
    }
}
