/*
 * Describes one ledger transaction line offered for allocation: its type, dates, references,
 * value, outstanding and discount amounts, and the amount to allocate. Each of these is a
 * DataMember with a DTOField label. Most fields are nullable, so a missing value stays distinct
 * from zero or false. A row reaches its owner through its ParentList's parent, exposed as
 * TraderAllocation. A new row starts with UsedToAllocate set to URN.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
{
    [DataContract]
    public class AllocationDetailDTO : ExtendedMainBusinessDTO
    {
        private string _Type;
        private DateTime? _TransactionDate;
        private DateTime? _DueDate;
        private string _Reference;
        private string _SecondReference;
        private decimal? _Value;
        private decimal? _Outstanding;
        private decimal? _Discount;
        private DateTime? _DiscountDue;
        private decimal? _AllocateAmount;
        private string _Query;
        private string _Status;
        private bool? _IsSettledImmediately;
        private bool _IsCredit;
        private long? _SagePrimaryKeyValue;

        /// <summary>
        /// UsedToAllocate is an auto-property, so without this line it would start at whichever
        /// enum member has value zero; the constructor makes URN the starting choice.
        /// </summary>
        public AllocationDetailDTO()
        {
            this.UsedToAllocate = UsedToAllocateEnum.URN;
        }

        [DataMember]
        [DTOField("Type")]
        public string Type
        {
            get { return _Type; }
            set { _Type = value; }
        }

        [DataMember]
        [DTOField("Transaction Date")]
        public DateTime? TransactionDate
        {
            get { return _TransactionDate; }
            set { _TransactionDate = value; }
        }

        [DataMember]
        [DTOField("Due Date")]
        public DateTime? DueDate
        {
            get { return _DueDate; }
            set { _DueDate = value; }
        }

        [DataMember]
        [DTOField("Reference")]
        public string Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }

        [DataMember]
        [DTOField("Second Reference")]
        public string SecondReference
        {
            get { return _SecondReference; }
            set { _SecondReference = value; }
        }

        [DataMember]
        [DTOField("Value")]
        public decimal? Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        [DataMember]
        [DTOField("Outstanding Amount")]
        public decimal? Outstanding
        {
            get { return _Outstanding; }
            set { _Outstanding = value; }
        }

        [DataMember]
        [DTOField("Discount Amount")]
        public decimal? Discount
        {
            get { return _Discount; }
            set { _Discount = value; }
        }

        [DataMember]
        [DTOField("Discount Due")]
        public DateTime? DiscountDue
        {
            get { return _DiscountDue; }
            set { _DiscountDue = value; }
        }

        /// <summary>
        /// The only virtual member here, so a derived row type can override how the amount to
        /// allocate is read or stored.
        /// </summary>
        [DataMember]
        [DTOField("Allocate Amount")]
        public virtual decimal? AllocateAmount
        {
            get { return _AllocateAmount; }
            set { _AllocateAmount = value; }
        }

        [DataMember]
        [DTOField("Query")]
        public string Query
        {
            get { return _Query; }
            set { _Query = value; }
        }

        [DataMember]
        [DTOField("Status")]
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

        [DataMember]
        [DTOField("Settled Immediately?")]
        public bool? IsSettledImmediately
        {
            get { return _IsSettledImmediately; }
            set { _IsSettledImmediately = value; }
        }

        /// <summary>
        /// A plain bool with no DTOField, so it defaults to false and carries no label, unlike the
        /// nullable flags above.
        /// </summary>
        [DataMember]
        public bool IsCredit
        {
            get { return _IsCredit; }
            set { _IsCredit = value; }
        }

        /// <summary>
        /// Has neither DataMember nor DTOField, so under DataContract it is left out of
        /// serialization and only lives on the in-memory instance.
        /// </summary>
        public long? SagePrimaryKeyValue
        {
            get { return _SagePrimaryKeyValue; }
            set { _SagePrimaryKeyValue = value; }
        }

        /// <summary>
        /// Read-only, and returns the list's parent as IEditableBusinessObject without a cast; if
        /// ParentList is null, reading it throws NullReferenceException.
        /// </summary>
        public IEditableBusinessObject TraderAllocation
        {
            get { return this.ParentList.Parent; }
        }

        /// <summary>
        /// Serialized but unlabelled; it defaults to URN from the constructor unless a caller sets
        /// it.
        /// </summary>
        [DataMember]
        public UsedToAllocateEnum UsedToAllocate { get; set; }
    }
}
