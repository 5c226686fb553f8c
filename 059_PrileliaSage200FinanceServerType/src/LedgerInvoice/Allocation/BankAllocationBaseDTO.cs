/*
 * Base for bank-side allocation records: it carries the bank code and name as serialized, labelled
 * fields, and each subclass must expose its cash items as an extendable binding list.
 * TraderAllocationDTO.BankDTO reaches an instance of this type by casting the parent of the list
 * it sits in.
 */
#pragma warning disable
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	[Serializable, DataContract]
	public abstract class BankAllocationBaseDTO : ExtendedMainBusinessDTO
	{
		// Methods
		protected BankAllocationBaseDTO()
		{
		}

		// Properties
		[DataMember]
		[DTOField("Bank Code")]
		public string BankCode
		{
			get
			{
				return this._BankCode;
			}
			set
			{
				this._BankCode = value;
			}
		}

		/// <summary>
		/// Abstract and without a DataMember attribute here, so each subclass picks the list behind
		/// it and whether that list is serialized.
		/// </summary>
		public abstract IExtendableBindingList CashItems { get; }

		[DataMember]
		[DTOField("Bank Name")]
		public string BankName
		{
			get
			{
				return this._BankName;
			}
			set
			{
				this._BankName = value;
			}
		}

		private string _BankCode;
		private string _BankName;
	}
}
