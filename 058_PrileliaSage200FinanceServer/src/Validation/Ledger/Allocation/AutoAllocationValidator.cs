/*
 * Spreads a cash amount over a trader's outstanding debit entries named by reference.
 * InternalValidate builds an adjustment through the abstract factory, binds it to the account, and
 * subtracts amounts the caller already gave to lines. It then fills the remaining referenced lines
 * in order, capping each at its outstanding value. Input errors are thrown as exceptions, and the
 * adjustment is disposed in the finally block once created.
 */
using System;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Sage.ObjectStore;
using Sage.Accounting.TradeLedger;
using Sage.Common.Helper;
using System.Linq;
using Sage.Common.DataAccess;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class AutoAllocationValidator : DTOValidatorBase<TraderAllocationDTO>
    {
        protected abstract TradingAllocationAdjustment CreateTraderAllocationAdjustment(TraderAllocationDTO allocationDto);
        protected abstract bool SetTrader(string traderName, TradingAllocationAdjustment traderAllocationObject);

        protected override bool InternalValidate(TraderAllocationDTO cashItemDTO)
        {
            if (string.IsNullOrEmpty(cashItemDTO.Account))
            {
                throw new Exception("Account code is required.");
            }
            var allocationObject = CreateTraderAllocationAdjustment(cashItemDTO);

            try
            {
                if (allocationObject == null)
                {
                    return false;
                }
                if (!SetTrader(cashItemDTO.Account, allocationObject))
                {
                    return false;
                }

                // Settlement discount counts toward the limit: cash 100 with discount 5 allows
                // AllocateThisTime up to 105.
                if (cashItemDTO.CashAmount != null && cashItemDTO.AllocateThisTime != null 
                    && cashItemDTO.CashAmount + (cashItemDTO.SettlementDiscount ?? 0) < cashItemDTO.AllocateThisTime)
                {
                    throw new Exception(@"Cannot allocate more than " + (cashItemDTO.CashAmount + (cashItemDTO.SettlementDiscount ?? 0)));
                }
                // An explicit AllocateThisTime takes priority over the cash amount.
                var amountToAllocate = cashItemDTO.AllocateThisTime ?? (cashItemDTO.CashAmount ?? 0);

                if (amountToAllocate <= 0)
                {
                    throw new Exception("Cash amount required.");
                }

                // Amounts already on lines reduce what is left, rounded to two places: 100 with
                // one line at 30 leaves 70. A negative remainder means the lines ask for more than
                // is available.
                var totalAmountNeededToBeAllocated = NumberHelper.Round(GetTotalAmountToAllocate(amountToAllocate, cashItemDTO.AllocationDetails), 2);

                if (totalAmountNeededToBeAllocated < 0)
                {
                    throw new Exception("Credit is less than total debit amount.");
                }
                if (totalAmountNeededToBeAllocated == 0)
                {
                    return true;
                }

                // Only lines with a reference and no positive amount are filled. Each is matched
                // to the first debit entry with the same instrument number that is unallocated,
                // not queried and not deleted.
                foreach (var allocationDetail in cashItemDTO.AllocationDetails.Cast<AllocationDetailDTO>().Where(detail1 => (!detail1.AllocateAmount.HasValue || detail1.AllocateAmount.Value <= 0) && !string.IsNullOrEmpty(detail1.Reference)))
                {
                    foreach (TradingAllocationEntryView entry in allocationObject.DebitEntries)
                    {
                        if ((entry.InstrumentNo ?? "") == (allocationDetail.Reference ?? "") &&
                       entry.AllocateThisTime == 0 && !entry.IsQueried &&
                       !entry.Status.HasFlag(ObjectStatusFlags.Deleted))
                        {
                            // Continuing the example with 70 left: a line with 50 outstanding
                            // takes 50 and its entry is marked, leaving 20. The next line, with 40
                            // outstanding, gets only 20 on the DTO, and the method returns. A null
                            // outstanding fails this comparison and takes the whole remainder.
                            if (totalAmountNeededToBeAllocated >= (double?)allocationDetail.Outstanding)
                            {
                                allocationDetail.AllocateAmount = allocationDetail.Outstanding;
								entry.AllocateThisTime = allocationDetail.AllocateAmount.Value;
                                totalAmountNeededToBeAllocated -= (double)allocationDetail.Outstanding.Value;


                            }
                            else
                            {
                                allocationDetail.AllocateAmount = Convert.ToDecimal(totalAmountNeededToBeAllocated);
                                totalAmountNeededToBeAllocated = 0;
                            }
                            if (totalAmountNeededToBeAllocated == 0)
                            {
                                return true;
                            }
                            // Only the first matching entry is used for each line.
                            break;
                        }
                    }
                }

                return true;

            }
            finally
            {
                if (allocationObject != null)
                {
                    allocationObject.Dispose();
                    allocationObject = null;
                }
            }
        }

        /// <summary>
        /// Starts from the amount and subtracts each positive AllocateAmount; missing, zero and
        /// negative amounts are ignored.
        /// </summary>
        private double GetTotalAmountToAllocate(double amount, System.Collections.IList details)
        {
            return details.Cast<AllocationDetailDTO>().Where(detail => detail.AllocateAmount.HasValue && detail.AllocateAmount.Value > 0)
                .Aggregate(amount, (current, detail) => current - (double)detail.AllocateAmount.Value);
        }
    }
}
