/*
 * Wraps a server allocation DTO as an editable grid row, mapping its fields into the base
 * properties and keeping the DTO for BaseDto and DiscountDueDate.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel
{
	public class LedgerAllocationDetailViewModel : AllocationDetailViewModel
	{
		private readonly Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.AllocationDetailDTO _detailDto;

		public LedgerAllocationDetailViewModel()
		{
		}

		/// <summary>
		/// Reference maps to InvoiceNumber, SecondReference to Reference and TransactionDate to
		/// InvoiceDate. A missing AllocateAmount becomes its default, while DueDate,
		/// TransactionDate and Outstanding are read through Value and must be present.
		/// </summary>
		public LedgerAllocationDetailViewModel(
				Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.AllocationDetailDTO detailDto)
				: base(
						detailDto.Reference,
						(float)detailDto.AllocateAmount.GetValueOrDefault(),
						detailDto.SecondReference,
						detailDto.DueDate.Value,
						detailDto.TransactionDate.Value,
						detailDto.Type,
						(float)detailDto.Outstanding.Value)
		{
			this._detailDto = detailDto;
		}

		public float ActualAllocatedValue
		{
			get
			{
				return this.AllocateAmount;
			}

			set
			{
				this.AllocateAmount = value;
			}
		}

		/// <summary>
		/// Read from the DTO on each get, so a row built with the parameterless constructor throws
		/// NullReferenceException here.
		/// </summary>
		public global::System.DateTime DiscountDueDate
		{
			get
			{
				return this._detailDto.DiscountDue.Value;
			}
		}

		public Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.AllocationDetailDTO BaseDto
		{
			get
			{
				return this._detailDto;
			}
		}
	}
}
