/*
 * Plain data-contract record of a factor house's name, telephone, reference and post code. Each
 * property passes straight through to its backing field with no format checks, and all values
 * start as null.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
{
    [DataContract]
    public class FactorHouseDTO
    {
        private string _Name;
        private string _Telephone;
        private string _Reference;
        private string _PostCode;

        public FactorHouseDTO()
        {
        }

        [DataMember]
        [DTOField("Name")]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        [DataMember]
        [DTOField("Telephone")]
        public string Telephone
        {
            get { return _Telephone; }
            set { _Telephone = value; }
        }

        [DataMember]
        [DTOField("Reference")]
        public string Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }

        /// <summary>
        /// The label here is "Post Code", while SupplierDTO labels its own factor house copy
        /// "Factor House PostCode".
        /// </summary>
        [DataMember]
        [DTOField("Post Code")]
        public string PostCode
        {
            get { return _PostCode; }
            set { _PostCode = value; }
        }
    }
}
