/*
 * Describes one bank charge line: the nominal account, department and cost centre it posts to, a
 * description and name, an optional amount and a narrative. Instances are held in
 * TraderAllocationBaseDTO.BankCharges, which starts empty for each new allocation. ArrayOffset
 * supplies the member that IArrayElement asks for. Unlike the other properties, it has neither a
 * DataMember nor a DTOField attribute.
 */
#pragma warning disable
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
	[Serializable]
	public class BankChargeDTO : IArrayElement
	{
		// Methods
		public BankChargeDTO()
		{
		}

		// Properties
		[DataMember]
		[DTOField("Nominal Account", 8)]
		public virtual string AccountReference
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

		/// <summary>
		/// Virtual, like AccountReference and CostCentre, so a derived charge type can replace
		/// these accessors; Description, Name, Charges and Narrative cannot be overridden.
		/// </summary>
		[DataMember]
		[DTOField("Nominal Department", 3)]
		public virtual string Department
		{
			get
			{
				return this._Department;
			}
			set
			{
				this._Department = value;
			}
		}

		[DataMember]
		[DTOField("Nominal Cost Centre", 3)]
		public virtual string CostCentre
		{
			get
			{
				return this._CostCentre;
			}
			set
			{
				this._CostCentre = value;
			}
		}

		[DataMember]
		[DTOField("Nominal Description", 60)]
		public string Description
		{
			get
			{
				return this._Description;
			}
			set
			{
				this._Description = value;
			}
		}

		[DataMember]
		[DTOField("Nominal Name", 60)]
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

		/// <summary>
		/// Nullable, so a charge with no amount stays null rather than zero, and code reading it
		/// must handle HasValue being false before adding it to any total.
		/// </summary>
		[DataMember]
		[DTOField("Amount")]
		public double? Charges
		{
			get
			{
				return this._Charges;
			}
			set
			{
				this._Charges = value;
			}
		}

        [DataMember]
        [DTOField("Narrative")]
        public string Narrative
        {
            get
            {
                return this._Narrative;
            }
            set
            {
                this._Narrative = value;
            }
        }

        /// <summary>
        /// Lacks DataMember and DTOField, so it is not labelled like the other properties; it only
        /// fulfils the IArrayElement contract.
        /// </summary>
        public int ArrayOffset
        {
            get
            {
                return this._ArrayOffset;
            }
            set
            {
                this._ArrayOffset = value;
            }
        }

        private string _AccountReference;
		private string _Department;
		private string _CostCentre;
		private string _Description;
		private string _Name;
		private double? _Charges;
        private string _Narrative;
        private int _ArrayOffset;
    }
}
