/*
 * Loads the credit entries of a trader allocation adjustment through a query filtered by the
 * credits the request names. InternalValidate collects detail lines with negative amounts, by URN
 * or by reference, and lets FilterData turn them into filters. It can also add the receipt's
 * posted transaction. These filters are ORed onto a query of the trader's outstanding
 * account-entry, adjustment and notification credits. The found views are stored in the adjustment
 * field named by CreditEntryViewsFieldName, and subclasses supply that name and the
 * posted-transaction column.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
    using Prilelia.Sage200.Server.Utility;
    using Sage.Accounting.TradeLedger;
    using Sage.Common.DataAccess;
    using Sage.Common.Data;
    using Sage.ObjectStore;
    using System.Collections.Generic;

    public abstract class CreditFilter : FilterBase
    {
        protected abstract string CreditEntryViewsFieldName { get; }
        protected abstract string PostedTransactionFieldName { get; }

        protected override bool InternalValidate(TraderAllocationDTO objectToValidate)
        {
            // Without a Sage adjustment there is nothing to load, so validation passes.
            if (objectToValidate.SageAllocationObject == null)
            {
                return true;
            }

            var tradingAllocationAdjustment = (TradingAllocationAdjustment)objectToValidate.SageAllocationObject;

            var receiptFilters = new Filters { LogicalOperator = LogicalOperator.Or };

			List<AllocationDetailDTO> allocationDetailList = new List<AllocationDetailDTO>();
			List<long> allocationURNList = new List<long>();
			foreach (AllocationDetailDTO allocationDTO in objectToValidate.AllocationDetails)
			{
				if (allocationDTO.AllocateAmount.HasValue)
				{
					// Only negative amounts name credits. Lines with a URN are collected by URN,
					// and the rest only when PrileliaEmpty is false for their reference or second
					// reference.
					if (allocationDTO.AllocateAmount.Value < 0)
					{
                        if (allocationDTO.URN.HasValue)
                        {
							allocationURNList.Add(allocationDTO.URN.Value);
						}
                        else if (!allocationDTO.Reference.PrileliaEmpty() || !allocationDTO.SecondReference.PrileliaEmpty())
                        {
							allocationDetailList.Add(allocationDTO);
						}
					}
				}
			}
			var instrumentFilters = FilterData(allocationDetailList, allocationURNList);

			if (!objectToValidate.AllocationsOnly)
            {
                var receiptFilter = FindReceipt(objectToValidate);
                if (receiptFilter != null)
                {
                    receiptFilters.Add(receiptFilter);
                }
            }

            var creditAccountEntryQuery = FetchCreditsValidForAllocationsWithAccount(tradingAllocationAdjustment.Trader.PrimaryKey.GetDbKey());

            var creditEntryFilters = new Filters();
            // receiptFilters is always created, so its count decides. With no instrument or
            // receipt filters the query uses GetNullFilters instead of an empty OR group.
            if ((instrumentFilters != null && instrumentFilters.Count > 0) || (receiptFilters != null && receiptFilters.Count > 0))
            {
                creditEntryFilters.LogicalOperator = LogicalOperator.Or;

                if (instrumentFilters != null)
                {
                    creditEntryFilters.Add(instrumentFilters);
                }

                if (receiptFilters != null)
                {
                    creditEntryFilters.Add(receiptFilters);
                }
            }
            else
            {
                creditEntryFilters = GetNullFilters();
            }

            creditAccountEntryQuery.Filters.Add(creditEntryFilters);

            // The views come from the subclass, are searched with the combined query, and are
            // assigned to the adjustment field in place of its previous value.
            var creditEntryViews = CreateEntryViews();
            creditEntryViews.AddUniqueReferenceFilter();
            creditEntryViews.Find(creditAccountEntryQuery);
            tradingAllocationAdjustment.Fields[CreditEntryViewsFieldName].Value = creditEntryViews;
            return true;
        }

        public Query FetchCreditsValidForAllocationsWithAccount(DbKey customerDbKey)
        {
            // The three entry types are ORed so any of them qualifies, then passed with the
            // customer key to FetchOutstandingAllocations.
            var types = new Filters
            {
                new Filter("EntryType", Sage.Accounting.TradingAccountEntryTypeEnum.AccountEntryTran),
                new Filter("EntryType", Sage.Accounting.TradingAccountEntryTypeEnum.Adjustment),
                new Filter("EntryType", Sage.Accounting.TradingAccountEntryTypeEnum.Notification)
            };
            types.LogicalOperator = LogicalOperator.Or;

            return FetchOutstandingAllocations(customerDbKey, types);
        }

        private Filter FindReceipt(TraderAllocationDTO dto)
        {
            if (dto.AllocationsOnly || dto.SageObject == null)
            {
                return null;
            }

            // The request's Sage object is cast to a bank instrument, and its actual posted
            // account entry ID is matched against the subclass's posted-transaction field.
            var receipt = (TradingBankInstrument)dto.SageObject;
            return new Filter(PostedTransactionFieldName, receipt.ActualPostedAccountEntryID);
        }
    }
}
