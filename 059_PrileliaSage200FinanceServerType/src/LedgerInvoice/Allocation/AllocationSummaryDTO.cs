#pragma warning disable
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	/// <summary>
	/// Data contract with a DataMember on each property, so the data contract serializer sends
	/// these values; the binary path via Serializable carries the fields as well.
	/// </summary>
	[Serializable, DataContract]
	public class AllocationSummaryDTO
	{
		// Methods
		public AllocationSummaryDTO()
		{
			// Both lists start empty, so callers can add entries without a null check unless a
			// setter later assigns null.
			this.Credits = new List<AllocationDetailDTO>();
			this.Debits = new List<AllocationDetailDTO>();
		}

		// Properties
		[DataMember]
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
		public double CreditOutstandingTotal
		{
			get
			{
				return this._CreditOutstandingTotal;
			}
			set
			{
				this._CreditOutstandingTotal = value;
			}
		}

		[DataMember]
		public List<AllocationDetailDTO> Credits
		{
			get
			{
				return this._Credits;
			}
			set
			{
				this._Credits = value;
			}
		}

		[DataMember]
		public double DebitOutstandingTotal
		{
			get
			{
				return this._DebitOutstandingTotal;
			}
			set
			{
				this._DebitOutstandingTotal = value;
			}
		}

		[DataMember]
		public List<AllocationDetailDTO> Debits
		{
			get
			{
				return this._Debits;
			}
			set
			{
				this._Debits = value;
			}
		}

		private string _Account;
		private double _CreditOutstandingTotal;
		private double _DebitOutstandingTotal;
		private List<AllocationDetailDTO> _Credits;
		private List<AllocationDetailDTO> _Debits;
		
	}
}
