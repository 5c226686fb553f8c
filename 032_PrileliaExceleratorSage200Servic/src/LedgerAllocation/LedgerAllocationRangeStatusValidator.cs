/*
 * Checks the range layout of a ledger allocation sheet by running allocation-specific range checks
 * and then the generic checks of the base validator on the same cached range group status. A
 * static helper separately decides, from that cached status alone, whether the sheet describes a
 * cash entry.
 */
using Prilelia.DTO.Base;

using Autofac.Events;

using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.Sage200.Types;

using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

using System.Collections.Generic;
using System.Linq.Expressions;

using Prilelia.Excelerator.Types.Interfaces;

using Prilelia.Excelerator.Core;

namespace Prilelia.Excelerator.Sage200.Services.LedgerAllocation
{
    /// <summary>
    /// Validates the ranges of a ledger allocation.
    /// </summary>
    public class LedgerAllocationRangeStatusValidator<TBank, THeader, TDetail> :
            RangeStatusValidator where TBank : BankAllocationBaseDTO, new()
                              where THeader : TraderAllocationDTO, new()
                              where TDetail : AllocationDetailDTO, new()
    {
        public LedgerAllocationRangeStatusValidator(ISpreadsheetIO spreadsheetIo,
            IReadonlyRangeGroupStatusCache rangeGroupStatusCache,
            IExcelMetaDataCache excelMetaDataCache)
            : base(spreadsheetIo, rangeGroupStatusCache, excelMetaDataCache)
        {
        }


        public static bool IsCashEntry(IReadonlyRangeGroupStatusCache rngGrpStatus)
        {
            RangeGroupStatusDTO rangeGroupStatus = rngGrpStatus.GetData();

            // Any one of bank code, bank name, header reference or cash amount being present is
            // enough to return true. A sheet with none of these four counts as a non-cash entry.
            return rangeGroupStatus.PropertyExists<TBank>(y => y.BankCode) ||
                   rangeGroupStatus.PropertyExists<TBank>(y => y.BankName) ||
                   rangeGroupStatus.PropertyExists<THeader>(y => y.Reference) ||
                   rangeGroupStatus.PropertyExists<THeader>(y => y.CashAmount);
        }


        protected override List<ErrorMessageDTO> InternalValidateRanges(bool throwExceptionOnError)
        {
            // Only the error list of the allocation-specific result is kept, and
            // throwExceptionOnError is not passed to this call.
            List<ErrorMessageDTO> err = LedgerAllocationFunctions.ValidateRanges<TBank, THeader, TDetail>(RangeGroupStatusCache).Item1;
            // The base validator's errors are appended after the allocation errors, so allocation
            // messages always come first.
            err.AddRange(base.InternalValidateRanges(throwExceptionOnError));

            return err;
        }
    }
}
