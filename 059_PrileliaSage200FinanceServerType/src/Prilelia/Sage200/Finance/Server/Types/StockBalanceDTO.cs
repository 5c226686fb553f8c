/*
 * Carries four nullable stock quantities as a serializable data contract, each marked as a
 * calculated field with a display label. Every property is a plain get/set over its own backing
 * field. Setting one value never changes another, so keeping them consistent is left to whoever
 * fills the object.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class StockBalanceDTO
    {
        /// <summary>
        /// Null means the quantity was not supplied, as distinct from zero.
        /// </summary>
        private double? _TotalInStock;
        private double? _OnOrder;
        private double? _Allocated;
        private double? _FreeStock;

        public StockBalanceDTO()
        {
        }

        [DTOField("Total In Stock", SpecialProperties = SpecialProperties.Calculated)]
        [DataMember]
        public double? TotalInStock
        {
            get { return _TotalInStock; }
            set { _TotalInStock = value; }
        }

        [DTOField("On Order", SpecialProperties = SpecialProperties.Calculated)]
        [DataMember]
        public double? OnOrder
        {
            get { return _OnOrder; }
            set { _OnOrder = value; }
        }

        [DTOField("Allocated Stock", SpecialProperties = SpecialProperties.Calculated)]
        [DataMember]
        public double? Allocated
        {
            get { return _Allocated; }
            set { _Allocated = value; }
        }

        /// <summary>
        /// Stored as given, not derived here from TotalInStock, OnOrder or Allocated.
        /// </summary>
        [DTOField("Free Stock", SpecialProperties = SpecialProperties.Calculated)]
        [DataMember]
        public double? FreeStock
        {
            get { return _FreeStock; }
            set { _FreeStock = value; }
        }
    }
}
