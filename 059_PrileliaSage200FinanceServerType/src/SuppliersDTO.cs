/*
 * Data contract for one supplier's terms for a stock item, with each property exposed both for
 * serialization and as DTOField metadata. The values are plain nullable fields; their display
 * names, lengths and read-only markers come only from the attributes.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// One supplier slot of a stock item: the supplier account and its terms for the item.
    /// </summary>
    [DataContract]
    public class SuppliersDTO
    {
        [DataMember]
        [DTOField("Account Reference")]
        public string AccountReference { get; set; }

        /// <summary>
        /// AccountName, ShortName and PostCode carry IsReadOnly in their metadata, unlike
        /// AccountReference.
        /// </summary>
        [DataMember]
        [DTOField("Account Name", SpecialProperties.IsReadOnly)]
        public string AccountName { get; set; }

        [DataMember]
        [DTOField("Short Name", SpecialProperties.IsReadOnly)]
        public string ShortName { get; set; }

        [DataMember]
        [DTOField("Post Code", SpecialProperties.IsReadOnly)]
        public string PostCode { get; set; }

        /// <summary>
        /// Y or N.
        /// </summary>
        [DataMember]
        [DTOField("Is Preferred", Length = 1)]
        public string IsPreferred { get; set; }

        [DataMember]
        [DTOField("Supplier Stock Code")]
        public string SupplierStockCode { get; set; }

        /// <summary>
        /// A bare decimal count; its unit is held separately in LeadTimeUnit, so the two are read
        /// together.
        /// </summary>
        [DataMember]
        [DTOField("Lead Time")]
        public decimal? LeadTime { get; set; }

        [DataMember]
        [DTOField("Lead Time Unit")]
        public string LeadTimeUnit { get; set; }

        [DataMember]
        [DTOField("Usual Order Quantity")]
        public decimal? UsualOrderQuantity { get; set; }

        [DataMember]
        [DTOField("Minimum Order Quantity")]
        public decimal? MinimumOrderQuantity { get; set; }

        /// <summary>
        /// The list price with its expiry date, and the last order price, pair with the ListPrice
        /// and LastBuyingPrice values of PriceSource.
        /// </summary>
        [DataMember]
        [DTOField("Supplier List Price")]
        public decimal? SupplierListPrice { get; set; }

        [DataMember]
        [DTOField("List Price Expiry Date")]
        public DateTime? ListPriceExpiryDate { get; set; }

        [DataMember]
        [DTOField("Last Order Price")]
        public decimal? LastOrderPrice { get; set; }

        /// <summary>
        /// LastBuyingPrice or ListPrice.
        /// </summary>
        [DataMember]
        [DTOField("Price Source")]
        public string PriceSource { get; set; }

        /// <summary>
        /// Length = 2 in the metadata limits the country of origin to two characters.
        /// </summary>
        [DataMember]
        [DTOField("Country Of Origin", Length = 2)]
        public string CountryOfOrigin { get; set; }
    }
}
