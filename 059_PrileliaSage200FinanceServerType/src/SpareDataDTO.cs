/*
 * Offers three general-purpose slots each for a date, text, number and flag, and each slot is
 * serialized and labelled with DTOField. The date, number and flag slots are nullable, so null
 * separates an unset slot from a real value such as zero or false. The text slots are null until
 * assigned. Nothing links the slots to each other, so their meaning is left to whoever fills them.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class SpareDataDTO
    {
        /// <summary>
        /// Nullable backing fields default to null, so a new instance reports every slot as unset.
        /// </summary>
        private DateTime? _SpareDate1;
        private DateTime? _SpareDate2;
        private DateTime? _SpareDate3;
        private String _SpareText1;
        private String _SpareText2;
        private String _SpareText3;
        /// <summary>
        /// Decimal keeps the numeric slots free of binary floating-point rounding, so a value such
        /// as 0.1 round-trips exactly.
        /// </summary>
        private Decimal? _SpareNumber1;
        private Decimal? _SpareNumber2;
        private Decimal? _SpareNumber3;
        /// <summary>
        /// These are three-state flags: true, false, or null for not supplied.
        /// </summary>
        private bool? _SpareBit1;
        private bool? _SpareBit2;
        private bool? _SpareBit3;

        /// <summary>
        /// Changing a DTOField label leaves the serialized member name unchanged, because
        /// DataMember takes that name from the property.
        /// </summary>
        [DataMember]
        [DTOField("Spare date 1")]
        public DateTime? SpareDate1
        {
            get { return _SpareDate1; }
            set { _SpareDate1 = value; }
        }
        [DataMember]
        [DTOField("Spare date 2")]
        public DateTime? SpareDate2
        {
            get { return _SpareDate2; }
            set { _SpareDate2 = value; }
        }
        [DataMember]
        [DTOField("Spare date 3")]
        public DateTime? SpareDate3
        {
            get { return _SpareDate3; }
            set { _SpareDate3 = value; }
        }
        [DataMember]
        [DTOField("Spare Text1")]
        public String SpareText1
        {
            get { return _SpareText1; }
            set { _SpareText1 = value; }
        }
        [DataMember]
        [DTOField("Spare Text2")]
        public String SpareText2
        {
            get { return _SpareText2; }
            set { _SpareText2 = value; }
        }
        [DataMember]
        [DTOField("Spare Text3")]        
        public String SpareText3
        {
            get { return _SpareText3; }
            set { _SpareText3 = value; }
        }
        [DataMember]
        [DTOField("Spare Number1")]
        public Decimal? SpareNumber1
        {
            get { return _SpareNumber1; }
            set { _SpareNumber1 = value; }
        }
        [DataMember]
        [DTOField("Spare Number2")]
        public Decimal? SpareNumber2
        {
            get { return _SpareNumber2; }
            set { _SpareNumber2 = value; }
        }
        [DataMember]
        [DTOField("Spare Number3")]
        public Decimal? SpareNumber3
        {
            get { return _SpareNumber3; }
            set { _SpareNumber3 = value; }
        }
        /// <summary>
        /// Boolean? is the same type as the bool? backing field, so the property exposes all three
        /// states.
        /// </summary>
        [DataMember]
        [DTOField("Spare Bit1")]
        public Boolean? SpareBit1
        {
            get { return _SpareBit1; }
            set { _SpareBit1 = value; }
        }
        [DataMember]
        [DTOField("Spare Bit2")]
        public Boolean? SpareBit2
        {
            get { return _SpareBit2; }
            set { _SpareBit2 = value; }
        }
        [DataMember]
        [DTOField("Spare Bit3")]
        public Boolean? SpareBit3
        {
            get { return _SpareBit3; }
            set { _SpareBit3 = value; }
        }
    }
}
