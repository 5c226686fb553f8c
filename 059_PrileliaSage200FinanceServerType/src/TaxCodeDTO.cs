/*
 * Holds one tax code's numeric code, name, rate and URN as a data contract with DTOField labels.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class TaxCodeDTO
    {
        /// <summary>
        /// Code, Rate and URN are non-nullable value types, so if one is left unset it reads as 0,
        /// and a zero Code or URN cannot be told apart from one never assigned; Name stays null
        /// until set.
        /// </summary>
        private int _Code;
        private string _Name;
        private decimal _Rate;
        private long _URN;

        public TaxCodeDTO()
        {
        }

        [DataMember]
        [DTOField("Tax Code")]
        public int Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        [DTOField("Tax Code Name")]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        [DataMember]
        [DTOField("Tax Rate")]
        public decimal Rate
        {
            get { return _Rate; }
            set { _Rate = value; }
        }

        [DataMember]
        [DTOField("Tax Code URN")]
        public long URN
        {
            get { return _URN; }
            set { _URN = value; }
        }
    }
}
