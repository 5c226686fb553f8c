/*
 * The sales ledger version of the allocation DAO. GetAdjustment creates a sales allocation
 * adjustment and attaches the customer loaded by account reference. CreateAllocationDetailDTO
 * gives the base class a SalesAllocationDetailDTO for each entry. PopulateAllocationDetails keeps
 * the base mapping for every Sage version, only casting the row to the sales type from version 18.
 */
using System;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using TraderAllocationDTO = Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.AllocationDetailDTO;
using SalesAllocationDetailDTO = Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation.SalesAllocationDetailDTO;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    public class SalesLedgerAllocationSDAO : LedgerAllocationSDAO, ISalesLedgerAllocationSDAO
    {
        protected SalesLedger.ICustomerDAO CustomerDAO;

        public SalesLedgerAllocationSDAO(IDAOServiceAggregate daoServiceAggregate, ICustomerDAO customerDAO)
            : base(daoServiceAggregate)
        {
            // A null customer DAO stops construction.
            CustomerDAO = customerDAO ?? throw new ArgumentNullException("customerDAO");
        }

        protected override TraderAllocationDTO PopulateAllocationDetails(
            TraderAllocationDTO allocationDto, TradingAllocationEntryView entry, AllocationGetDataArgs dataArgs)
        {
            // Before version 18 the base result is returned without the cast.
            if (SageVersionProvider.SageVersion < 18)
            {
                return base.PopulateAllocationDetails(allocationDto, entry, dataArgs);
            }
            // The cast relies on CreateAllocationDetailDTO returning a SalesAllocationDetailDTO. A
            // null row passes through unchanged.
            var dto = (SalesAllocationDetailDTO)base.PopulateAllocationDetails(allocationDto, entry, dataArgs);
            if (dto == null)
                return null;


            return dto;
        }

        protected override TradingAllocationAdjustment GetAdjustment(string account)
        {
            var adjustment = SalesAllocationAdjustmentFactory.Factory.CreateNew();
            // The customer data for the account is assigned to the adjustment. The credit and
            // debit entry lists then come from that customer.
            var customer = CustomerDAO.GetCustomerData(account);
            adjustment.Customer = customer;

            return adjustment;
        }

        protected override TraderAllocationDTO CreateAllocationDetailDTO()
        {
            return new SalesAllocationDetailDTO();
        }
    }
}
