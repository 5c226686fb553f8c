/*
 * First allocation step. For requests with a non-zero detail amount, it creates the ledger's
 * allocation adjustment, assigns its trader, checks transaction dates, sets the allocation date
 * and normalises AllocateThisTime. It then calculates the discrepancy and stores the adjustment on
 * the DTO as SageAllocationObject. For allocation-only requests the trader is looked up from the
 * account code; otherwise it is the bank instrument's trader. Subclasses supply the trader lookup
 * and the adjustment type.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.TradeLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    public abstract class LedgerAllocationValidator<THeader> : TransactionDatesValidator<THeader>
        where THeader : TraderAllocationDTO
    {
        private readonly LedgerNumberEnum _ledgerType;

        protected abstract Trader FindTrader(string account);

        protected LedgerAllocationValidator(IValidatorServiceAggregate validatorServiceAggregate, LedgerNumberEnum ledgerType) : base(validatorServiceAggregate)
        {
            _ledgerType = ledgerType;
        }

        protected override bool InternalValidate(THeader cashItem)
        {
            MessageParameters = new List<string> { cashItem.Account };

            // A request with nothing to allocate passes without creating an adjustment, and
            // SageAllocationObject is left as it was.
            if (!HasDetailsToAllocate(cashItem))
            {
                return true;
            }
            var tradingAllocationAdjustment = CreateTradingAllocationAdjustment();
            var tradingBankInstrument = (TradingBankInstrument)cashItem.SageObject;

            if (cashItem.AllocationsOnly)
            {
                var trader = FindTrader(cashItem.Account);

                if (trader == null)
                {
                    AddMessage("InvalidTrader", cashItem.Account);
                    return false;
                }
                else
                {
                    tradingAllocationAdjustment.Trader = trader;
                }
            }
            else
            {
                tradingAllocationAdjustment.Trader = tradingBankInstrument.Trader;
            }
            if (!ValidateTransactionDates(cashItem))
            {
                return false;
            }
            // TransactionDate.Value is read only after ValidateTransactionDates has passed.
            tradingAllocationAdjustment.AllocationDate = cashItem.TransactionDate.Value.Date;

            // Allocation-only: AllocateThisTime defaults to 0 and any positive value is rejected;
            // zero or a negative value passes unchanged.
            if (cashItem.AllocationsOnly)
            {
                if (!cashItem.AllocateThisTime.HasValue)
                {
                    cashItem.AllocateThisTime = 0;
                }
                else if (cashItem.AllocateThisTime > 0)
                {
                    AddMessage("CannotUseAllocateThisTimeIfOnlyAllocating");
                    return false;
                }
            }
            else
            {
                // Cash item without details: AllocateThisTime must be unset and becomes 0. With
                // details, it is replaced by the sum of the positive detail amounts.
                if (cashItem.AllocationDetails.Count == 0)
                {
                    if (!cashItem.AllocateThisTime.HasValue)
                    {
                        cashItem.AllocateThisTime = 0;
                    }
                    else
                    {
                        AddMessage("OnlyUseAllocateThisTimeIfAllocating");
                        return false;
                    }
                }
                else
                {
                    cashItem.AllocateThisTime = GetTotalAmountToAllocate(cashItem.AllocationDetails);
                }
            }

            // Runs once the trader and allocation date are set on the adjustment.
            tradingAllocationAdjustment.CalculateDiscrepancy();
            cashItem.SageAllocationObject = tradingAllocationAdjustment;
            return true;
        }

        protected bool HasDetailsToAllocate(THeader cashItem)
        {
            LogAndDebugMessage("LedgerAllocationValidator: checking there are details to validate");
            if (cashItem.AllocationDetails == null || cashItem.AllocationDetails.Count == 0)
            {
                return false;
            }

            var anyAllocations = false;

            foreach (var item in cashItem.AllocationDetails)
            {
                // A null AllocateAmount also counts as an allocation, since a lifted null != 0 is
                // true.
                if (((AllocationDetailDTO)item).AllocateAmount != 0)
                {
                    anyAllocations = true;
                    break;
                }
            }
            return anyAllocations;
        }

        protected abstract TradingAllocationAdjustment CreateTradingAllocationAdjustment();


        private double GetTotalAmountToAllocate(IList details)
        {
            // Null and non-positive amounts are left out. For example, 50, -20, null and 30.5 sum
            // to 80.5, which is returned as a double.
            var sum = details.Cast<AllocationDetailDTO>().Where((AllocationDetailDTO detail) => detail.AllocateAmount.HasValue && detail.AllocateAmount > 0).Sum(x => x.AllocateAmount);
            return (double)sum;
        }
    }
}
