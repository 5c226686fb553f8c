/*
 * Abstract base for a single order line. It holds the line's position, description, name and
 * twelve spare values (three each of dates, text, numbers and flags). It stores no order of its
 * own and reaches its owning order through the inherited parent list. The account used for
 * analysis comes from that order, and the line always reports itself as line-level rather than
 * header analysis. Only members marked DataMember are written by the data contract serializer.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    [DataContract]
    public abstract class OrderDetailBaseDTO : OrderBaseDto
    {
        /// <summary>
        /// LineType has no DataMember attribute, so the data contract serializer does not send it
        /// with the rest of the line, and it is left unset when a line is deserialized.
        /// </summary>
        private LineType _LineType;
        private int? _LineNumber;
        private int? _LineSequenceNumber;
        private string _ItemDescription;
        private string _Name;
        private DateTime? _SpareDate1;
        private DateTime? _SpareDate2;
        private DateTime? _SpareDate3;
        private string _SpareText1;
        private string _SpareText2;
        private string _SpareText3;
        private decimal? _SpareNumber1;
        private decimal? _SpareNumber2;
        private decimal? _SpareNumber3;
        private bool? _SpareBit1;
        private bool? _SpareBit2;
        private bool? _SpareBit3;

        protected OrderDetailBaseDTO()
        {
        }
        public LineType LineType
        {
            get { return this._LineType; }
            set { this._LineType = value; }
        }

        /// <summary>
        /// Both line numbers are nullable, so a line can carry no number at all, and nothing here
        /// checks their order or uniqueness.
        /// </summary>
        [DataMember]
        [DTOField("Line Number")]
        public int? LineNumber
        {
            get { return this._LineNumber; }
            set { this._LineNumber = value; }
        }

        [DataMember]
        [DTOField("Line Sequence Number")]
        public int? LineSequenceNumber
        {
            get { return this._LineSequenceNumber; }
            set { this._LineSequenceNumber = value; }
        }

        [DataMember]
        [DTOField("Line Item Description")]
        public string ItemDescription
        {
            get { return this._ItemDescription; }
            set { this._ItemDescription = value; }
        }

        [DataMember]
        [DTOField("Name", 60)]
        public string Name
        {
            get { return this._Name; }
            set { this._Name = value; }
        }
        
        /// <summary>
        /// This property has no backing field: the order is held as the parent of the inherited
        /// ParentList, and setting it hands the value to SetParent. It carries no DataMember
        /// attribute, so it is not serialized as a member of the line.
        /// </summary>
        [DTOField("Order", SpecialProperties.ParentProperty)]
        public OrderDTO OrderDTO
        {
            // A null parent casts to null, while a parent of any type other than OrderDTO makes
            // the cast throw InvalidCastException.
            get { return (OrderDTO)base.ParentList.Parent; }
            set { base.ParentList.SetParent(value); }
        }

        /// <summary>
        /// The account is read from the owning order on every call, so it follows later changes to
        /// the header. If no parent order is set, OrderDTO is null and this dereference throws
        /// NullReferenceException.
        /// </summary>
        public override string GetAccount()
        {
            return OrderDTO.Account;
        }

        /// <summary>
        /// This is fixed to false, so code working through IOrderAnalysis treats every instance of
        /// a subclass as line-level analysis, not header-level.
        /// </summary>
        public override bool IsHeaderAnalysis
        {
            get { return false; }
        }

        /// <summary>
        /// The spare fields below carry no logic: each is a nullable pass-through, so null simply
        /// means nothing was assigned.
        /// </summary>
        [DataMember]
        [DTOField("Spare date 1")]
        public DateTime? SpareDate1
        {
            get { return this._SpareDate1; }
            set { this._SpareDate1 = value; }
        }

        [DataMember]
        [DTOField("Spare date 2")]
        public DateTime? SpareDate2
        {
            get { return this._SpareDate2; }
            set { this._SpareDate2 = value; }
        }

        [DataMember]
        [DTOField("Spare date 3")]
        public DateTime? SpareDate3
        {
            get { return this._SpareDate3; }
            set { this._SpareDate3 = value; }
        }

        [DataMember]
        [DTOField("Spare Text1",100)]
        public string SpareText1
        {
            get { return this._SpareText1; }
            set { this._SpareText1 = value; }
        }

        [DataMember]
        [DTOField("Spare Text2",100)]
        public string SpareText2
        {
            get { return this._SpareText2; }
            set { this._SpareText2 = value; }
        }
        [DataMember]
        [DTOField("Spare Text3",100)]
        public string SpareText3
        {
            get { return this._SpareText3; }
            set { this._SpareText3 = value; }
        }
        [DataMember]
        [DTOField("Spare Number1")]
        public decimal? SpareNumber1
        {
            get { return this._SpareNumber1; }
            set { this._SpareNumber1 = value; }
        }

        [DataMember]
        [DTOField("Spare Number2")]
        public decimal? SpareNumber2
        {
            get { return this._SpareNumber2; }
            set { this._SpareNumber2 = value; }
        }
        [DataMember]
        [DTOField("Spare Number3")]
        public decimal? SpareNumber3
        {
            get { return this._SpareNumber3; }
            set { this._SpareNumber3 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit1", 1)]
        public bool? SpareBit1
        {
            get { return this._SpareBit1; }
            set { this._SpareBit1 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit2", 1)]
        public bool? SpareBit2
        {
            get { return this._SpareBit2; }
            set { this._SpareBit2 = value; }
        }

        [DataMember]
        [DTOField("Spare Bit3", 1)]
        public bool? SpareBit3
        {
            get { return this._SpareBit3; }
            set { this._SpareBit3 = value; }
        }
    }
}
