/*
 * Loads the trader's outstanding entries that the request's allocation details point at, and
 * stores them on the allocation adjustment under a field name each subclass supplies. Positive
 * detail amounts are split into URN lookups and reference lookups. FilterData turns these into one
 * OR filter, which is added to the outstanding-entries query built for the adjustment's trader and
 * three entry types. When no detail yields a filter, GetNullFilters' match on
 * UniqueReferenceNumber -1 is added instead.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Utility;
using Sage.Accounting;
using Sage.ObjectStore;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class DebitFilter : FilterBase
    {
        protected abstract string DebitEntryViewsFieldName { get; }

        protected override bool InternalValidate(TraderAllocationDTO objectToValidate)
        {
            LogAndDebugMessage("Finding debit entries");

            // With no adjustment object on the DTO there is nothing to attach entries to, so the
            // filter passes without querying.
            if (objectToValidate.SageAllocationObject == null)
            {
                return true;
            }
            var tradingAllocationAdjustment = (TradingAllocationAdjustment)objectToValidate.SageAllocationObject;

            var detailDtos = new List<AllocationDetailDTO>();
            var urnValues = new List<long>();

            foreach (AllocationDetailDTO item in objectToValidate.AllocationDetails)
            {
                // Only details with a positive amount are looked up. A detail with a URN is
                // matched by URN alone even if it also has references, and one with neither is
                // dropped.
                if (item.AllocateAmount.HasValue && item.AllocateAmount.Value > 0)
                {
                    if (item.URN.HasValue)
                        urnValues.Add(item.URN.Value);
                    else if (!item.Reference.PrileliaEmpty() || !item.SecondReference.PrileliaEmpty())
                        detailDtos.Add(item);
                }
            }

            var filterData = FilterData(detailDtos, urnValues);
            var query = FetchDebitsValidForAllocationsWithAccount(tradingAllocationAdjustment.Trader.PrimaryKey.GetDbKey());

            // FilterData returns null for no details, and an empty Filters when every reference
            // pair is whitespace; both cases take the fallback.
            if (filterData == null || filterData.Count == 0)
            {
                filterData = GetNullFilters();
            }

            query.Filters.Add(filterData);
            TradingAllocationEntryViews tradingAllocationEntryViews = CreateEntryViews();
            tradingAllocationEntryViews.AddUniqueReferenceFilter();

            tradingAllocationEntryViews.Find(query);
            // The found views are written into the adjustment field named by
            // DebitEntryViewsFieldName.
            tradingAllocationAdjustment.Fields[DebitEntryViewsFieldName].Value = tradingAllocationEntryViews;

            return true;
        }

        public Query FetchDebitsValidForAllocationsWithAccount(DbKey customerDbKey)
        {
            // The three entry types are OR'ed, so an entry of any one of them qualifies.
            var types = new Filters { new Filter("EntryType", (int)SEntryType.SednaReceipt), new Filter("EntryType", (int)SEntryType.SednaNonSignificantPayment), new Filter("EntryType", (int)SEntryType.SalesInvoice) };

            types.LogicalOperator = LogicalOperator.Or;

            return FetchOutstandingAllocations(customerDbKey, types);
        }
    }
}
