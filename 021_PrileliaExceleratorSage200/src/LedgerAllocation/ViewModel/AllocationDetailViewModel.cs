/*
 * Holds one ledger line of an allocation as bindable properties, and each setter goes through
 * SetPropertyValue so that bound grids see the change. The full constructor fills every property
 * except IsCreditLine and Discount, which stay false and 0 unless they are set later.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel
{
	public class AllocationDetailViewModel : Prilelia.Wpf.Models.BaseViewModel
	{
		private string _invoiceNumber;

		/// <summary>
		/// Money is held in floats, so sums carry binary rounding, which is why the allocation code
		/// rounds to two places before it compares.
		/// </summary>
		private float _allocateAmount;

		private float _outstandingAmount;

		private string _reference;

		private global::System.DateTime _dueDate;

		private global::System.DateTime _invoiceDate;

		private string _InstrumentType;

		/// <summary>
		/// CashAllocationViewModel treats a line with this flag as a credit that funds invoices,
		/// and it stores that line's AllocateAmount as a negative number.
		/// </summary>
		private bool _IsCreditLine = false;

		private float _Discount = 0.00f;

		public string InvoiceNumber
		{
			get
			{
				return this._invoiceNumber;
			}

			set
			{
				this.SetPropertyValue(value, ref this._invoiceNumber, "InvoiceNumber");
			}
		}

		public virtual float AllocateAmount
		{
			get
			{
				return this._allocateAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._allocateAmount, "AllocateAmount");
			}
		}

		public float OutstandingAmount
		{
			get
			{
				return this._outstandingAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._outstandingAmount, "OutstandingAmount");
			}
		}

		public string Reference
		{
			get
			{
				return this._reference;
			}

			set
			{
				this.SetPropertyValue(value, ref this._reference, "Reference");
			}
		}

		public global::System.DateTime DueDate
		{
			get
			{
				return this._dueDate;
			}

			set
			{
				this.SetPropertyValue(value, ref this._dueDate, "DueDate");
			}
		}

		public global::System.DateTime InvoiceDate
		{
			get
			{
				return this._invoiceDate;
			}

			set
			{
				this.SetPropertyValue(value, ref this._invoiceDate, "InvoiceDate");
			}
		}

		public string InstrumentType
		{
			get
			{
				return this._InstrumentType;
			}

			set
			{
				this.SetPropertyValue(value, ref this._InstrumentType, "InstrumentType");
			}
		}

		public bool IsCreditLine
		{
			get
			{
				return this._IsCreditLine;
			}

			set
			{
				this.SetPropertyValue(value, ref this._IsCreditLine, "IsCreditLine");
			}
		}

		public float Discount
		{
			get
			{
				return this._Discount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._Discount, "Discount");
			}
		}

		/// <summary>
		/// The new() constraint on CashAllocationViewModel&lt;T&gt; relies on this constructor:
		/// rows are built with it and their fields are then copied in.
		/// </summary>
		public AllocationDetailViewModel()
		{
		}

		/// <summary>
		/// Parameter order differs from property order: invNo becomes InvoiceNumber, Refer becomes
		/// Reference, and the last argument, outstandingAmt, becomes OutstandingAmount.
		/// </summary>
		public AllocationDetailViewModel(
				string invNo,
				float allocatAmt,
				string Refer,
				global::System.DateTime duedate,
				global::System.DateTime invoicedate,
				string type,
				float outstandingAmt)
		{
			this.InvoiceNumber = invNo;
			this.AllocateAmount = allocatAmt;
			this.OutstandingAmount = outstandingAmt;
			this.Reference = Refer;
			this.DueDate = duedate;
			this.InvoiceDate = invoicedate;
			this.InstrumentType = type;
		}
	}
}
