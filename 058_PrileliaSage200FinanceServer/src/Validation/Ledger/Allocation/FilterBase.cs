/*
 * Builds the Sage ObjectStore filters and the query shared by the allocation entry filters.
 * FetchOutstandingAllocations gives the base query: one trader's entries whose gross value exceeds
 * the allocated value, optionally narrowed by entry types and ordered by InstrumentDate.
 * FilterData adds the per-detail match, an OR over reference pairs and a URN IN list.
 * GetNullFilters is the fallback when nothing can be matched. Subclasses name the trader key field
 * and create the entry views collection.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Utility;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.Expressions;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class FilterBase : DTOWarningValidator<TraderAllocationDTO>
    {
        protected abstract string TraderDbKeyIdFieldName { get; }
        /// <summary>
        /// DTO to search by Reference and SecondReference
        /// </summary>
        /// <param name="entries">List of DTO</param>
        /// <param name="urnValues">List of URN</param>
        /// <returns>Filter for reference and second reference</returns>
        protected Filters FilterData(List<AllocationDetailDTO> entries, List<long> urnValues)
        {
            // Null, not an empty Filters, marks the no-detail case. A non-empty entries list can
            // still give an empty Filters when every pair is whitespace.
            if (entries.Count == 0 && urnValues.Count == 0)
            {
                return null;
            }

            var filtersReferenceFilters = new Filters();

            foreach (var item in entries)
            {
                var referenceFilter = GetFiltersForReferenceAndSecondReference(item);

                if (referenceFilter != null)
                {
                    filtersReferenceFilters.Add(referenceFilter);
                }
            }

            if (urnValues.Count > 0)
            {
                LogAndDebugMessage($"Using URNs:{string.Join(":", urnValues.Select(x => x.ToString()))}");
                // All URNs go into one IN filter on UniqueReferenceNumber, each wrapped as a
                // DbKey. For example, URNs 12 and 40 give UniqueReferenceNumber IN (12, 40),
                // logged as "12:40".
                filtersReferenceFilters.Add(InFilter.CreateNew("UniqueReferenceNumber", InOperator.In, urnValues.Select(x => new DbKey(x)).ToArray()));
            }

            // OR across the groups returns an entry that matches any one detail's references or
            // any listed URN.
            filtersReferenceFilters.LogicalOperator = LogicalOperator.Or;

            return filtersReferenceFilters;
        }

        protected Filters GetFiltersForReferenceAndSecondReference(AllocationDetailDTO dto)
        {
            // A whitespace-only pair gives no filter. A value that is only whitespace alone may
            // still pass PrileliaEmpty below, so the empty check differs between the two.
            if (string.IsNullOrWhiteSpace(dto.Reference) && string.IsNullOrWhiteSpace(dto.SecondReference))
            {
                return null;
            }

            // Within one detail, every reference that is given must match (AND).
            var referenceFilters = new Filters { LogicalOperator = LogicalOperator.And };

            if (!dto.Reference.PrileliaEmpty())
            {
                LogAndDebugMessage($"Using Reference for :{dto.Reference}");
                dto.UsedToAllocate = UsedToAllocateEnum.Reference;
                referenceFilters.Add(new Filter("InstrumentNo", dto.Reference));
            }

            if (!dto.SecondReference.PrileliaEmpty())
            {
                LogAndDebugMessage($"Using SecondReferenceNo for :{dto.SecondReference}");
                // When both references are given, UsedToAllocate ends as SecondReference because
                // this assignment runs last, while both filters still apply.
                dto.UsedToAllocate = UsedToAllocateEnum.SecondReference;
                referenceFilters.Add(new Filter("SecondReferenceNo", dto.SecondReference));
            }

            return referenceFilters;
        }

        /// <summary>
        /// Fetch Entries which are Outstanding and Return as Query
        /// </summary>
        /// <param name="customerDbKey">Trading Account Ref</param>
        /// <param name="entryTypeFilters">Helps to identify Correct  Invoice and check for Allocation</param>
        protected Query FetchOutstandingAllocations(DbKey customerDbKey, Filters entryTypeFilters)
        {
            var query = new Query();
            // BoundParameter is false, so "DocumentAllocatedValue" is not bound as a string value.
            // The condition compares the two columns and keeps only entries with an unallocated
            // balance.
            var candidateFilters = new Filters
            {
                new Filter(TraderDbKeyIdFieldName, customerDbKey),
                new Filter
                {
                    Name = "DocumentGrossValue",
                    FilterOperator = FilterOperator.GreaterThan,
                    Value = "DocumentAllocatedValue",
                    BoundParameter = false
                }
            };

            // An empty type group is skipped, so no entry-type condition is added.
            if (entryTypeFilters.Count > 0)
            {
                candidateFilters.Add(entryTypeFilters);
            }

            query.Filters.Add(candidateFilters);
            query.Sorts.Add(new Sort("InstrumentDate", true));
            query.AllowPaging = Sage.ObjectStore.AllowPagingType.Limited;

            return query;
        }

        protected Filters GetNullFilters()
        {
            // Keeps a detail filter on the query when no detail produced one, matching
            // UniqueReferenceNumber -1.
            return new Filters {new Filter("UniqueReferenceNumber", -1)};
        }

        protected abstract TradingAllocationEntryViews CreateEntryViews();
    }
}
