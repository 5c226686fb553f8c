/*
 * Checks one allocation line against the Sage allocation adjustment held by its parent allocation
 * DTO and, if it passes, writes the line's amount onto the matching entry. The sign of the amount
 * picks the list to search: positive searches debit entries, negative searches credit entries. A
 * line with a URN is matched on the entry's unique reference number. Otherwise
 * FindItemInAllocationList matches on reference or second reference and runs the CanAllocate
 * checks before accepting an entry. Failures come back as AddMessage plus a false result, and a
 * SageAccountingException becomes a Generic message.
 */
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Sage.ObjectStore.SSI;
using System.Linq;
using Prilelia.Sage200.Server.Validation;
using System;
using Sage.Accounting.Exceptions;
using Prilelia.Sage200.Server.Utility;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class AllocationDetailValidator : DTOValidatorBase<AllocationDetailDTO>
    {
        protected AllocationDetailValidator(LedgerInvoiceSDAO ledgerInvoiceSDAO)
        {
        }

        protected override bool InternalValidate(AllocationDetailDTO allocationDTO)
        {
            var batchResult = string.Empty;
            using (var adjustment = (TradingAllocationAdjustment)((TraderAllocationBaseDTO)allocationDTO.TraderAllocation).SageAllocationObject)
            {
                try
                {
                    // A missing or zero amount means there is nothing to allocate, so the line
                    // passes without touching the adjustment.
                    if (allocationDTO.AllocateAmount.HasValue && allocationDTO.AllocateAmount.Value != 0)
                    {
                        // Only a reference or a URN counts here, so a line with just a second
                        // reference fails this check.
                        if (string.IsNullOrEmpty(allocationDTO.Reference) && !allocationDTO.URN.HasValue)
                        {
                            AddMessage("OutstandingItemReferenceRequired", (System.Linq.Expressions.Expression<Func<AllocationDetailDTO, object>>)null);
                            return false;
                        }

                        var allocationEntryView = null as TradingAllocationEntryView;
                        if (allocationDTO.URN.HasValue)
                        {
                            allocationEntryView = FindItemFromURN(adjustment, allocationDTO);
                        }
                        else
                        {
                            allocationEntryView = FindItemInAllocationList(adjustment, allocationDTO);
                        }

                        if (allocationEntryView != null)
                        {
                            // The entry always gets a positive amount, whichever list it came
                            // from; for example, -50 finds a credit entry and sets
                            // AllocateThisTime to 50.
                            allocationEntryView.AllocateThisTime = Math.Abs(allocationDTO.AllocateAmount.GetValueOrDefault(0));
                        }

                        // A null result means the lookup has already recorded its own message.
                        return allocationEntryView != null;
                    }
                    return true;

                }
                catch (SageAccountingException sae)
                {
                    string msg = sae.Message + batchResult;

                    this.MessageParameters = new[] { msg }.ToList();
                    AddMessage("Generic", (System.Linq.Expressions.Expression<Func<AllocationDetailDTO, object>>)null);
                    return false;
                }
            }
        }

        /// <summary>
        /// Find the entry based on its URN; Unique Reference Number.
        /// </summary>
        /// <param name="adjustment"></param>
        /// <param name="allocationDTO"></param>
        /// <returns></returns>
        private TradingAllocationEntryView FindItemFromURN(TradingAllocationAdjustment adjustment, AllocationDetailDTO allocationDTO)
        {
            var type = "";
            TradingAllocationEntryViews viewItems;

            // Called only with a nonzero amount, so Value is present; a positive amount searches
            // debits only and a negative one credits only, so a URN found only in the other list
            // is reported with the type searched.
            if (allocationDTO.AllocateAmount.Value > 0)
            {
                type = "debit";
                viewItems = adjustment.DebitEntries;
            }
            else
            {
                type = "credit";
                viewItems = adjustment.CreditEntries;
            }

            foreach (TradingAllocationEntryView entry in viewItems)
            {
                // Entries are compared on their UniqueReferenceNumber field, and the first match
                // is returned without the CanAllocate checks.
                if (entry.Fields["UniqueReferenceNumber"].GetInt64() == allocationDTO.URN.Value)
                {
                    return entry;
                }
            }

            //At this point we didn't find the URN inside the debit or credit list of the nominated type
            this.AddMessage("URNWrongType", new[] { allocationDTO.URN.Value.ToString(), type });
            return null;
        }

        /// <summary>
        /// Returns null when the entry may be allocated, otherwise the first failing check: Sage's
        /// own refusal reason, entry type None, a queried entry, or too little outstanding. Values
        /// are compared as absolutes, so outstanding 80 against -100 fails with -100, 80, the
        /// account and the reference.
        /// </summary>
        private Prilelia.DTO.Base.ErrorMessageDTO CanAllocate(TradingAllocationEntryView entry, AllocationDetailDTO allocationDTO, string id)
        {

            if (!entry.AskCanEntryBeAllocated(out string reason))
            {
                return CreateErrorMessageDTO(allocationDTO, "Generic", new[] { reason }.ToList());
            }

            if (entry.EntryType == Sage.Accounting.TradingAccountEntryTypeEnum.None)
            {
                return CreateErrorMessageDTO(allocationDTO, "ItemIsDeleted", new[] { id }.ToList());
            }
            if (entry.IsQueried)
            {
                return CreateErrorMessageDTO(allocationDTO, "ItemIsQueried", new[] { id }.ToList());
            }
            if (Math.Abs(entry.DocumentOutstandingValue) < Math.Abs(allocationDTO.AllocateAmount.GetValueOrDefault(0)))
            {
                return CreateErrorMessageDTO(allocationDTO, "OutstandingValueLessThanAllocationValue", 
                    new[] { allocationDTO.AllocateAmount.GetValueOrDefault(0).ToString(), entry.DocumentOutstandingValue.ToString(), ((TraderAllocationBaseDTO)allocationDTO.TraderAllocation).Account, allocationDTO.Reference}.ToList());
            }

            return null;
        }

        private TradingAllocationEntryView FindItemInAllocationList(TradingAllocationAdjustment adjustment, AllocationDetailDTO allocationDTO)
        {
            TradingAllocationEntryViews entryViewItems;

            if (allocationDTO.AllocateAmount.Value > 0)
            {
                entryViewItems = adjustment.DebitEntries;
            }
            else
            {
                entryViewItems = adjustment.CreditEntries;
            }

            foreach (TradingAllocationEntryView entry in entryViewItems)
            {
                // A candidate's instrument number equals the reference (null and empty count as
                // equal), or its second reference matches a given one, and it has no amount yet in
                // this adjustment.
                if (((entry.InstrumentNo ?? "") == (allocationDTO.Reference ?? "") ||
                    (!string.IsNullOrEmpty(allocationDTO.SecondReference) && (entry.SecondReferenceNo ?? "") == allocationDTO.SecondReference)) &&
                    entry.AllocateThisTime == 0)
                {
                    var msg = CanAllocate(entry, allocationDTO, allocationDTO.Reference);
                    // A candidate that passes is returned only if it matched on the primary
                    // reference; a match on the second reference alone keeps searching. A
                    // candidate that fails ends the search with its error, however it matched.
                    if (msg == null) 
                    {
                        if ((entry.InstrumentNo ?? "") == (allocationDTO.Reference ?? ""))
                        { 
                            return entry;
                        }
                        else
                            continue;
                    }
                    AddMessage(allocationDTO, msg);
                    return null;
                }
            }

            // Reached when no candidate was accepted; both references go into the message text.
            this.AddMessage("Generic", "Invalid Reference " + allocationDTO.Reference + " or Second Reference " + allocationDTO.SecondReference);
            return null;
        }
    }
}
