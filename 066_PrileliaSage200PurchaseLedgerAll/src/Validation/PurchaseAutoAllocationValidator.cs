/*
 * Supplies the supplier-specific steps for auto-allocation. These are creating an empty purchase
 * allocation adjustment and attaching the supplier found by account name through ISupplierDAO.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using System;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseAutoAllocationValidator : AutoAllocationValidator
    {
        private readonly ISupplierDAO _supplierDAO;

        public PurchaseAutoAllocationValidator(ISupplierDAO supplierDAO)
        {
            // Fails at construction when no supplier DAO is given, instead of later when SetTrader
            // runs.
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException(nameof(supplierDAO));

        }

        protected override TradingAllocationAdjustment CreateTraderAllocationAdjustment(TraderAllocationDTO allocationDto)
        {
            // Each call returns a new adjustment from the purchase factory.
            return PurchaseAllocationAdjustmentFactory.Factory.CreateNew();
        }

        /// <summary>
        /// Either throws or returns true; it never returns false.
        /// </summary>
        protected override bool SetTrader(string accountName, TradingAllocationAdjustment traderAllocationObject)
        {
            var supplier = _supplierDAO.GetSupplier(accountName);

            if (supplier == null)
            {
                // An unknown account stops validation with an exception. For example, account name
                // "X1" gives the message "Invalid supplier 'X1'".
                throw new Exception(string.Format("Invalid supplier '{0}'", accountName));
            }

            // The supplier found is set as the adjustment's trader, so later allocation steps use
            // this account.
            traderAllocationObject.Trader = supplier;
            return true;
        }
    }
}
