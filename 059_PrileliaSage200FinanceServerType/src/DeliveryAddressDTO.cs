/*
 * Carries one customer delivery address as flat strings in the data contract, together with its
 * tax details and a segmented address flag. Nothing here validates the fields or links them to
 * each other.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// A delivery address of a customer, offered when an order's delivery address is picked.
    /// </summary>
    [DataContract]
    public class DeliveryAddressDTO
    {
        [DataMember]
        public string PostalName { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public string AddressLine1 { get; set; }

        [DataMember]
        public string AddressLine2 { get; set; }

        [DataMember]
        public string AddressLine3 { get; set; }

        [DataMember]
        public string AddressLine4 { get; set; }

        [DataMember]
        public string City { get; set; }

        [DataMember]
        public string County { get; set; }

        /// <summary>
        /// Country, AddressCountryCode and CountryCode are three separate strings; nothing here
        /// keeps them in step, so whoever fills the DTO must set each one.
        /// </summary>
        [DataMember]
        public string Country { get; set; }

        [DataMember]
        public string AddressCountryCode { get; set; }

        [DataMember]
        public string DeliveryPostcode { get; set; }

        [DataMember]
        public string Telephone { get; set; }

        [DataMember]
        public string Fax { get; set; }

        [DataMember]
        public string Email { get; set; }

        [DataMember]
        public string Contact { get; set; }

        [DataMember]
        public string TaxNumber { get; set; }

        /// <summary>
        /// The tax code is held twice, as text here and as a nullable short below; a null
        /// TaxCodeShort says nothing about what TaxCode holds.
        /// </summary>
        [DataMember]
        public string TaxCode { get; set; }

        [DataMember]
        public short? TaxCodeShort { get; set; }

        [DataMember]
        public string CountryCode { get; set; }

        /// <summary>
        /// A plain bool, so it reads false when the sender leaves it out.
        /// </summary>
        [DataMember]
        public bool UseSegmentedAddresses { get; set; }
    }
}
