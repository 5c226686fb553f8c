using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    /// <summary>
    /// Validator group for ledger allocation DTOs.
    /// </summary>
    /// <typeparam name="TBank">The bank allocation DTO</typeparam>
    public class LedgerAllocationValidatorGroup<TBank> : S200DTOValidatorGroup
        where TBank : BankAllocationBaseDTO
    {

        /// <summary>
        /// Validator for the receipt of an allocation.
        /// </summary>
        protected readonly IDTOValidatorGroup CashItemValidatorGroup;

        /// <summary>
        /// Validator for all allocation's allocations.
        /// </summary>
        protected readonly IDTOValidatorGroup LedgerAllocationValidators;

        /// <summary>
        /// Validator for setting filter object.
        /// </summary>
        protected readonly IDTOValidatorGroup FilterValidatorGroup;

        /// <summary>
        /// Validator for setting the invoice instance.
        /// </summary>
        protected readonly IDTOValidatorGroup LedgerAllocationDetailsValidatorGroup;

        /// <summary>
        /// Validator gor setting the foreign and documents calculations.
        /// </summary>
        protected readonly IDTOValidatorGroup LedgerAllocationFinalValidatorGroup;




        /// <summary>
        /// Default constructor.
        /// </summary>
        /// <param name="cashItemValidatorGroup">Validator for a cash amount.</param>
        /// <param name="ledgerAllocationValidatorGroup">Validator for all allocations.</param>
        /// <param name="salesAllocationDetailFilterValidatorGroup">Validator for setting filter.</param>
        /// <param name="ledgerAllocationDetailsValidatorGroup">Validator for setting invoice instance.</param>
        /// <param name="ledgerAllocationFinalValidatorGroup">Validator for setting foreign and document
        /// calculations.</param>
        public LedgerAllocationValidatorGroup(IDTOValidatorGroup cashItemValidatorGroup,
            IDTOValidatorGroup ledgerAllocationValidatorGroup, IDTOValidatorGroup salesAllocationDetailFilterValidatorGroup,
            IDTOValidatorGroup ledgerAllocationDetailsValidatorGroup, IDTOValidatorGroup ledgerAllocationFinalValidatorGroup)
            : base()
        {
            LedgerAllocationDetailsValidatorGroup = ledgerAllocationDetailsValidatorGroup;
            LedgerAllocationFinalValidatorGroup = ledgerAllocationFinalValidatorGroup;
            LedgerAllocationValidators = ledgerAllocationValidatorGroup;
            CashItemValidatorGroup = cashItemValidatorGroup;
            FilterValidatorGroup = salesAllocationDetailFilterValidatorGroup;
        }


        /// <summary>
        /// Includes all validators which belong to this validator.
        /// </summary>
        protected override List<IDTOValidator> Validators => null;

        /// <summary>
        /// The inner validation method that is called when Validate is called.
        /// </summary>
        /// <param name="objectToValidate">Obejct to be validated.</param>
        /// <returns>True if the object is valid, false otherwise.</returns>
        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            bool ret = true;
            // Each child is cast to TBank and each of its children to TraderAllocationDTO, so any
            // other type in either collection throws InvalidCastException rather than failing
            // validation.
            foreach (TBank child in objectToValidate.Children)
            {
                foreach (TraderAllocationDTO chartChild in child.Children)
                {
                    //// Code to fil in the details of payment to cash book if any
                    LogAndDebugMessage("Running LedgerReceiptValidator");
                    // Order matters: the cash item check builds the bank instrument and sets
                    // AllocationsOnly before the allocation validators run on the same item.
                    if (!CashItemValidatorGroup.Validate(chartChild))
                    {
                        ret = false;
                        // Without FastValidate a failure skips only the remaining steps for this
                        // item and moves to the next one, so all failing items are reported in one
                        // pass.
                        if (!FastValidate)
                            continue;
                        return ret;
                    }
               
                    //// Code to apply the sales allocation.
                    LogAndDebugMessage("Running LedgerAllocationValidators");
                    if (!LedgerAllocationValidators.Validate(chartChild))
                    {
                        ret = false;
                        if (!FastValidate)
                            continue;
                        return ret;
                    }

                    // The filter, details and final steps run only when an allocation object has
                    // been attached by the earlier validators; items without one pass after the
                    // first two checks.
                    if (chartChild.SageAllocationObject != null)
                    {
                        LogAndDebugMessage("Running FilterValidatorGroup");
                        if (!FilterValidatorGroup.Validate(chartChild))
                        {
                            ret = false;
                            if (!FastValidate)
                                continue;
                            return ret;
                        }

                        // Every detail is validated even after one fails (unless FastValidate), so
                        // all detail messages are collected before stopping.
                        foreach (BusinessDTO trans in chartChild.AllocationDetails)
                        {

                            LogAndDebugMessage("Running LedgerAllocationDetailsValidators");
                            if (!LedgerAllocationDetailsValidatorGroup.Validate(trans))
                            {
                                ret = false;
                                if (FastValidate)
                                    return ret;
                            }
                        }

                        LogAndDebugMessage("Running LedgerAllocationFinalValidators");
                        // The final step is skipped once any earlier failure has set ret to false,
                        // including a failure on a previous item, so later items never reach it
                        // after the first error.
                        if (ret && !LedgerAllocationFinalValidatorGroup.Validate(chartChild))
                        {
                            ret = false;
                            if (FastValidate)
                                return ret;
                        }
                    }
                }
            }
            return ret;
        }
    }
}
