/*
 * Groups one ledger account's reference and name with its credit and debit allocation entries. The
 * entry lists have no setters. They are created lazily in their getters and serialized through the
 * private backing fields, which carry the DataMember attributes.
 */
#pragma warning disable
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	[Serializable, DataContract]
	public class LedgerAllocationCreditDebitDTO
	{

		// Properties
		[DataMember]
		public string AccountReference
		{
			get
			{
				return this._AccountReference;
			}
			set
			{
				this._AccountReference = value;
			}
		}

		[DataMember]
		public string AcccountName
		{
			get
			{
				return this._AcccountName;
			}
			set
			{
				this._AcccountName = value;
			}
		}

		public List<AllocationDetailDTO> CreditEntries
		{
			get
			{
				// There is no constructor, and deserialization can leave the field null when the
				// payload has no entries, so the first read creates an empty list instead of
				// returning null.
				if ((this._creditEntries == null))
				{
					this._creditEntries = new List<AllocationDetailDTO>();
				}
				return this._creditEntries;
			}
		}

		public List<AllocationDetailDTO> DebitEntries
		{
			get
			{
				if ((this._debitEntries == null))
				{
					this._debitEntries = new List<AllocationDetailDTO>();
				}
				return this._debitEntries;
			}
		}

		private string _AccountReference;
		private string _AcccountName;
		[DataMember]
		private List<AllocationDetailDTO> _creditEntries;
		[DataMember]
		private List<AllocationDetailDTO> _debitEntries;
	}
}
