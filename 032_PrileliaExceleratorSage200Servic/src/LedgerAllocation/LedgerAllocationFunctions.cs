/*
 * Decides from the ranges present in the cached range status whether the sheet receives cash and
 * allocates or only allocates. A bank name or bank code range selects cash-and-allocate; otherwise
 * allocation-only is chosen. Each mode then has its own required and unwanted ranges, and each
 * breach adds an error. If any error exists, a warning naming the mode is placed first in the
 * list.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Services.LedgerAllocation
{
    public static class LedgerAllocationFunctions
    {
        /// <summary>
        /// The type parameters let the same checks run on any bank, header and detail DTO types;
        /// the mode is returned even when errors are.
        /// </summary>
        public static (List<ErrorMessageDTO> validationErrors, CashAllocationMode mode) ValidateRanges<TBank, THeader, TDetail>(IReadonlyRangeGroupStatusCache rangeGroupStatusCache) where TBank : BankAllocationBaseDTO, new() where THeader : TraderAllocationDTO, new() where TDetail : AllocationDetailDTO, new()
        {
            var validationErrors = new List<ErrorMessageDTO>();
            var rngStatusDTO = rangeGroupStatusCache.GetData();
            var transactionMode = (CashAllocationMode?)null;

            // Either bank field range is enough on its own.
            var hasBankRanges = rngStatusDTO.PropertyExists<TBank>(x => x.BankName) || rngStatusDTO.PropertyExists<TBank>(x => x.BankCode);
            var mode = CashAllocationMode.CashAndAllocate;

            if (transactionMode.HasValue)
                mode = transactionMode.Value;
            var isAllocationMode = transactionMode.HasValue && transactionMode.Value == CashAllocationMode.AllocationOnly;

            if (hasBankRanges)
            {
                if (isAllocationMode)
                {
                    validationErrors.Add(RangeStatusValidator.CreateError<TBank>(x => x.BankCode, "Bank ranges are not used when allocating"));
                }
                else
                {
                    mode = CashAllocationMode.CashAndAllocate;
                    // Recording the mode as decided keeps the word assumed out of the warning
                    // later.
                    transactionMode = mode;
                }
            }
            else if (transactionMode.HasValue && transactionMode.Value == CashAllocationMode.CashAndAllocate)
            {
                validationErrors.Add(RangeStatusValidator.CreateError<TBank>(x => x.BankCode, "A Bank code range is required if receiving cash"));
            }
            else
            {
                // With no bank ranges and no given mode, allocation-only is used, and the warning
                // later calls it assumed.
                isAllocationMode = true;
                mode = CashAllocationMode.AllocationOnly;
            }

            if (isAllocationMode)
            {
                if (rngStatusDTO.PropertyExists<THeader>(x => x.Reference))
                    validationErrors.Add(RangeStatusValidator.CreateError<THeader>(x => x.Reference, "You should not have a cash reference range present to allocate"));

                if (!rngStatusDTO.PropertyExists<TDetail>(x => x.Reference))
                    validationErrors.Add(RangeStatusValidator.CreateError<TDetail>(x => x.Reference, "There must be a CashItems Reference range present to allocate"));

                // Bank charge ranges are rejected only in allocation-only mode; the
                // cash-and-allocate branch does not check them.
                if (rngStatusDTO.PropertyExists<BankChargeDTO>(x => x.AccountReference))
                    validationErrors.Add(RangeStatusValidator.CreateError<BankChargeDTO>(x => x.AccountReference, "You cannot save bank charges when allocating"));
            }
            else
            {
                if (!rngStatusDTO.PropertyExists<THeader>(x => x.Reference))
                    validationErrors.Add(RangeStatusValidator.CreateError<THeader>(x => x.Reference, "You must have a cash reference range present to allocate"));

                if (!rngStatusDTO.PropertyExists<THeader>(x => x.CashAmount))
                    validationErrors.Add(RangeStatusValidator.CreateError<THeader>(x => x.Reference, "You must have a cash amount range present to allocate"));
            }

            if (validationErrors.Count > 0)
            {
                // Example: no bank ranges and no CashItems reference range return the warning
                // "Allocation mode assumed" followed by that error.
                var modeValidationError = mode == CashAllocationMode.AllocationOnly ? "Allocation mode" : "Cash Receipt mode";

                if (!transactionMode.HasValue)
                    modeValidationError += " assumed";

                // The warning goes first, ahead of the errors in their original order.
                var processedErrors = new List<ErrorMessageDTO>()
                {
                    new WarningMessageDTO() { MessageId = "AllocationModeMessage", Description = modeValidationError },
                };

                processedErrors.AddRange(validationErrors);
                validationErrors = processedErrors;
            }

            return (validationErrors, mode);
        }

    }
}
