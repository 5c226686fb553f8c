/*
 * Plain data-contract record of a payment group: a numeric code, a description, a payment document
 * type and three flags. Each property passes straight through to its backing field with no
 * validation. Each one is exposed under the label given in its DTOField attribute.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class PaymentGroupDTO
    {
        private int _Code;
        private Boolean _Update;
        private Boolean _SummarisePayments;
        private Boolean _IsElectronic;
        private string _PaymentType;
        private string _Description;

        public PaymentGroupDTO()
        {
        }

        /// <summary>
        /// Code is a non-nullable int, so a group whose code was never set reads as 0.
        /// </summary>
        [DataMember]
        [DTOField("Code")]
        public int Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        [DTOField("Update")]
        public Boolean Update
        {
            get { return _Update; }
            set { _Update = value; }
        }

        [DataMember]
        [DTOField("Summarise")]
        public Boolean SummarisePayments
        {
            get { return _SummarisePayments; }
            set { _SummarisePayments = value; }
        }

        [DataMember]
        [DTOField("Is Electronic")]
        public Boolean IsElectronic
        {
            get { return _IsElectronic; }
            set { _IsElectronic = value; }
        }

        /// <summary>
        /// The DTOField label here is "Payment Document", not the property name, so a lookup by
        /// label differs from a lookup by property name.
        /// </summary>
        [DataMember]
        [DTOField("Payment Document")]
        public string PaymentType
        {
            get { return _PaymentType; }
            set { _PaymentType = value; }
        }

        [DataMember]
        [DTOField("Description")]
        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }
    }
}
