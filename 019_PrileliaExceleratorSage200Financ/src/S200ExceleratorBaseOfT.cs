/*
 * Typed base that writes each validated child's update status back to the spreadsheet row it came
 * from.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Core;
    using Microsoft.VisualBasic.CompilerServices;

    public abstract class S200ExceleratorBase<T> : S200ExceleratorBase where T : MainBusinessDTO
    {
        protected S200ExceleratorBase(IS200ExceleratorBaseServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {
        }

        /// <summary>
        /// The UpdateStatus column is cleared only if the cached range status has it. Each child's
        /// status is then written to the row number made from SourceId by Conversions.ToInteger, so
        /// "12" writes to row 12. A SourceId that cannot be converted throws.
        /// </summary>
        protected virtual void UpdateStatus(MainBusinessDTO batchDTO)
        {
            var rangeGroupStatus = this.RangeGroupStatusCache.GetData();

            if (rangeGroupStatus.PropertyExists<T>(x => x.UpdateStatus))
            {
                this.SpreadsheetIOAPI.ClearRange<T>(x => x.UpdateStatus);
            }

            foreach (MainBusinessDTO v in batchDTO.Children)
            {
                this.SpreadsheetIOAPI.PutValue<T>(Conversions.ToInteger(v.SourceId), x => x.UpdateStatus, v.UpdateStatus.ToString());
            }
        }

        /// <summary>
        /// After validation, the only sheet update is the status column.
        /// </summary>
        protected override void UpdateSheetAfterValidation(MainBusinessDTO batchDTO)
        {
            this.UpdateStatus(batchDTO);
        }
    }
}
