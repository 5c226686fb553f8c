#pragma warning disable
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	/// <summary>
	/// Data contract with no DataMember on any property, so the data contract serializer sends none
	/// of these values; only the binary path via Serializable carries the fields.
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
