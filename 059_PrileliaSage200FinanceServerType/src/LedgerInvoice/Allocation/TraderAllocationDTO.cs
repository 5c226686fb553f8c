/*
 * Extends the trader allocation base with dated cash details: post code, allocation date, cash
 * date and amount, settlement discount and account balance, plus auto-allocate and
 * allocations-only flags. The allocation date is exposed as TransactionDate to satisfy
 * ITransactionDate. BankDTO finds the owning bank record by casting the parent of the list this
 * object sits in, so it only works once the object is placed in such a list. AllocationsOnly and
 * AppType have no DataMember, so data contract serialization leaves them out.
 */
#pragma warning disable
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	[Serializable, DataContract]
	public abstract class TraderAllocationDTO : TraderAllocationBaseDTO, ITransactionDate
	{
		// Methods
		protected TraderAllocationDTO()
		{
		}

		// Properties
		[DataMember]
		[DTOField("Post Code")]
		public string PostCode
		{
			get
			{
				return this._PostCode;
			}
			set
			{
				this._PostCode = value;
			}
		}

		/// <summary>
		/// Backed by _AllocationDate and labelled Allocation Date, so TransactionDate and the
		/// allocation date are one stored value.
		/// </summary>
		[DataMember]
		[DTOField("Allocation Date")]
		public DateTime? TransactionDate
		{
			get
			{
				return this._AllocationDate;
			}
			set
			{
				this._AllocationDate = value;
			}
		}

		[DataMember]
		public bool AutoAllocate
		{
			get
			{
				return this._AutoAllocate;
			}
			set
			{
				this._AutoAllocate = value;
			}
		}

		[DataMember]
		[DTOField("Cash Date")]
		public DateTime? CashDate
		{
			get
			{
				return this._CashDate;
			}
			set
			{
				this._CashDate = value;
			}
		}

		[DataMember]
		[DTOField("Cash Amount (in cheque currency)")]
		public double? CashAmount
		{
			get
			{
				return this._CashAmount;
			}
			set
			{
				this._CashAmount = value;
			}
		}

		[DataMember]
		[DTOField("Settlement Discount")]
		public double? SettlementDiscount
		{
			get
			{
				return this._SettlementDiscount;
			}
			set
			{
				this._SettlementDiscount = value;
			}
		}

		/// <summary>
		/// Non-nullable decimal, so it reads 0 until set; its attribute passes
		/// SpecialProperties.Ignore.
		/// </summary>
		[DataMember]
		[DTOField("Account Balance", SpecialProperties.Ignore)]
		public decimal AccountBalance
		{
			get
			{
				return this._AccountBalance;
			}
			set
			{
				this._AccountBalance = value;
			}
		}

		public BankAllocationBaseDTO BankDTO
		{
			get
			{
				// Direct cast: a null ParentList throws NullReferenceException, a parent of
				// another type throws InvalidCastException, and a null parent returns null.
				return (BankAllocationBaseDTO)this.ParentList.Parent;
			}
		}

		public bool AllocationsOnly
		{
			get
			{
				return this._AllocationsOnly;
			}
			set
			{
				this._AllocationsOnly = value;
			}
		}

		public string AppType
		{
			get
			{
				return this._AppType;
			}
			set
			{
				this._AppType = value;
			}
		}

		private string _PostCode;
		private DateTime? _AllocationDate;
		private bool _AutoAllocate;
		private DateTime? _CashDate;
		private double? _CashAmount;
		private double? _SettlementDiscount;
		private decimal _AccountBalance;
		private bool _AllocationsOnly;
		private string _AppType;
	}
}
