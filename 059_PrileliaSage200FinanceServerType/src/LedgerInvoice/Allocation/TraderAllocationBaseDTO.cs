/*
 * Base record for allocating cash against a trader account. It holds the account and its names,
 * the references, the amount to allocate this time, cheque currency and exchange rate, the
 * trader-currency cheque value, bank charges and a reference-matching option. Most properties
 * carry DataMember and a DTOField label. SageAllocationObject has neither, so it stays out of data
 * contract serialization. Derived types must supply AllocationDetails as a non-generic list.
 */
#pragma warning disable
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	[Serializable, DataContract]
	public abstract class TraderAllocationBaseDTO : ExtendedMainBusinessDTO
	{

		// Methods
		protected TraderAllocationBaseDTO()
		{
			// Starts BankCharges empty so callers can add charges without a null check; the data
			// contract serializer does not run constructors, so a payload lacking BankCharges
			// leaves the list null.
			this.BankCharges = new List<BankChargeDTO>();
		}

		// Properties
		[DataMember]
		[DTOField("Account", SpecialProperties=SpecialProperties.LookUp)]
		public string Account
		{
			get
			{
				return this._Account;
			}
			set
			{
				this._Account = value;
			}
		}

		[DataMember]
		[DTOField("Short Name")]
		public string ShortName
		{
			get
			{
				return this._ShortName;
			}
			set
			{
				this._ShortName = value;
			}
		}

		[DataMember]
		[DTOField("Account Name")]
		public string Name
		{
			get
			{
				return this._Name;
			}
			set
			{
				this._Name = value;
			}
		}

		[DataMember]
		[DTOField("Reference")]
		public virtual string Reference
		{
			get
			{
				return this._Reference;
			}
			set
			{
				this._Reference = value;
			}
		}

		[DataMember]
		[DTOField("Second Reference")]
		public virtual string SecondReference
		{
			get
			{
				return this._SecondReference;
			}
			set
			{
				this._SecondReference = value;
			}
		}

		/// <summary>
		/// Virtual, like Reference and SecondReference, and nullable, so an allocation can carry no
		/// amount at all rather than zero.
		/// </summary>
		[DataMember]
		[DTOField("Allocate This Time")]
		public virtual double? AllocateThisTime
		{
			get
			{
				return this._AllocateThisTime;
			}
			set
			{
				this._AllocateThisTime = value;
			}
		}

        /// <summary>
        /// Typed only as object, so callers must cast it back to whatever they stored; with no
        /// DataMember, it is dropped when the data contract serializer round-trips the object.
        /// </summary>
        public object SageAllocationObject
        {
            get
            {
                return this._SageAllocationObject;
            }
            set
            {
                this._SageAllocationObject = value;
            }
        }

        [DataMember]
        [DTOField("Cheque Currency")]
		public string ChequeCurrency
		{
			get
			{
				return this._ChequeCurrency;
			}
			set
			{
				this._ChequeCurrency = value;
			}
		}

		[DataMember]
		[DTOField("Exchange Rate (cheque to bank)")]
		public double? ExchangeRate
		{
			get
			{
				return this._ExchangeRate;
			}
			set
			{
				this._ExchangeRate = value;
			}
		}

		/// <summary>
		/// The attribute combines LocalCollection and ReadOnly with a bitwise OR, but the public
		/// setter still lets code replace the whole list, including with null.
		/// </summary>
		[DataMember]
		[DTOFieldArray("Bank charges", 5, SpecialProperties=(SpecialProperties.LocalCollection | SpecialProperties.ReadOnly))]
		public List<BankChargeDTO> BankCharges
		{
			get
			{
				return this._BankCharges;
			}
			set
			{
				this._BankCharges = value;
			}
		}

		/// <summary>
		/// Decimal, unlike the double amounts and rate in this class, so any arithmetic that mixes
		/// them needs an explicit conversion.
		/// </summary>
		[DataMember]
		[DTOField("Cheque Value (in the trader's currency, when different from the cheque currency)")]
		public decimal? TraderChequeValue
		{
			get
			{
				return this._TraderChequeValue;
			}
			set
			{
				this._TraderChequeValue = value;
			}
		}

		/// <summary>
		/// Carries no DTOField, so it gets no label, and as a nullable bool it can be true, false
		/// or unset.
		/// </summary>
		[DataMember]
		public bool? MatchReceiptAndInvoiceReferences
		{
			get
			{
				return this._MatchReceiptAndInvoiceReferences;
			}
			set
			{
				this._MatchReceiptAndInvoiceReferences = value;
			}
		}

        /// <summary>
        /// Declared with new and typed as non-generic IList, so each subclass chooses its own
        /// element type; callers using this type see this member, not any inherited one of the same
        /// name.
        /// </summary>
        public new abstract IList AllocationDetails { get; set; }

        private string _Account;
		private string _ShortName;
		private string _Name;
		private string _Reference;
		private string _SecondReference;
		private double? _AllocateThisTime;
        private object _SageAllocationObject;
        private string _ChequeCurrency;
		private double? _ExchangeRate;
		private List<BankChargeDTO> _BankCharges;
		private decimal? _TraderChequeValue;
		private bool? _MatchReceiptAndInvoiceReferences;
	}
}
