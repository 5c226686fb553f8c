/*
 * Builds an allocation row from a ledger allocation DTO, keeping the DTO for its discount due date
 * and for callers that need the raw record.
 */
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    public class LedgerAllocationDetailViewModel : AllocationDetailViewModel
    {
        private readonly AllocationDetailDTO _detailDto;

        /// <summary>
        /// Leaves the DTO unset so the type meets a new() constraint; DiscountDueDate then has no
        /// DTO to read.
        /// </summary>
        public LedgerAllocationDetailViewModel()
        {
        }

        /// <summary>
        /// A missing AllocateAmount becomes 0, but DueDate, TransactionDate and Outstanding are
        /// read with .Value and must be present.
        /// </summary>
        public LedgerAllocationDetailViewModel(AllocationDetailDTO detailDto)
            : base(detailDto.Reference,
            (float)(detailDto.AllocateAmount ?? 0),
            detailDto.SecondReference,
            detailDto.DueDate.Value,
            detailDto.TransactionDate.Value,
            detailDto.Type,
            (float)detailDto.Outstanding.Value)
            
        {
            this._detailDto = detailDto;
        }
        public float ActualAllocatedValue {
            get { return base.AllocateAmount; }
            set { base.AllocateAmount = value; } 
        }

        public System.DateTime DiscountDueDate
        {
            get { return this._detailDto.DiscountDue.Value; }
        }    

        public AllocationDetailDTO BaseDto
        {            
            get { return this._detailDto; }
        }
    }    
}
