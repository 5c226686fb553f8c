/*
 * The purchase ledger version of the allocation DAO. GetAdjustment builds a purchase allocation
 * adjustment for the supplier found by account. CreateAllocationDetailDTO hands the base class a
 * PurchaseAllocationDetailDTO, which the override of PopulateAllocationDetails casts back to add a
 * VAT adjustment flag from Sage version 18 on.
 */
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    public class PurchaseLedgerAllocationSDAO : LedgerAllocationSDAO, IPurchaseLedgerAllocationSDAO
    {
        private ISupplierDAO _supplierDAO;

        public PurchaseLedgerAllocationSDAO(IDAOServiceAggregate daoServiceAggregate, ISupplierDAO supplierDAO) : base(daoServiceAggregate)
        {
            _supplierDAO = supplierDAO ?? throw new System.ArgumentNullException(nameof(supplierDAO));
        }

        protected override AllocationDetailDTO PopulateAllocationDetails(AllocationDetailDTO allocationDTO,
            TradingAllocationEntryView entry, AllocationGetDataArgs dataArgs)
        {
            // Below version 18 the base row is returned unchanged, without the VAT flag.
            if (SageVersionProvider.SageVersion < 18)
            {
                return base.PopulateAllocationDetails(allocationDTO, entry, dataArgs);
            }
            // The cast relies on CreateAllocationDetailDTO having supplied a
            // PurchaseAllocationDetailDTO.
            var dto = (PurchaseAllocationDetailDTO)base.PopulateAllocationDetails(allocationDTO, entry, dataArgs);
            if (dto == null)
                return null;

            // The entry cast throws InvalidCastException if the view is not a
            // PurchaseAllocationEntryView.
            dto.IsVATAdjustmentDocumentExpected = ((PurchaseAllocationEntryView)entry).IsVATAdjustmentDocumentExpected;

            return dto;
        }

        protected override TradingAllocationAdjustment GetAdjustment(string account)
        {
            var adjustment = PurchaseAllocationAdjustmentFactory.Factory.CreateNew();
            // The supplier returned for the account is assigned as it is. Its entries are what
            // GetTraderCreditDebitEntries later reads.
            var supplier = _supplierDAO.GetSupplier(account);
            adjustment.Supplier = supplier;

            return adjustment;
        }

        protected override AllocationDetailDTO CreateAllocationDetailDTO()
        {
            return new PurchaseAllocationDetailDTO();
        }
    }
}
