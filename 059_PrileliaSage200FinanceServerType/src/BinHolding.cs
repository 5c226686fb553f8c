/*
 * Groups a bin's stock quantities: in-stock, allocated and free amounts as nullable doubles, plus
 * SOP-allocated and reserved amounts as nullable decimals. The three double quantities carry a
 * DTOField with the Hidden flag, while the two decimal ones have only DataMember and no DTOField
 * label. Nothing here derives or checks one quantity from another, and null means the value was
 * never set.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Finance.Server.Types
{
    public class BinHolding 
    {
        private double? _QuantityInStock;
        [DataMember, DTOField("Quantity In Stock", SpecialProperties = SpecialProperties.Hidden)]
        public double? QuantityInStock
        {
            get
            {
                return _QuantityInStock;
            }
            set
            {
                _QuantityInStock = value;
            }
        }

        private double? _Allocated;
        [DataMember, DTOField("Allocated Stock", SpecialProperties = SpecialProperties.Hidden)]
        public double? Allocated
        {
            get
            {
                return _Allocated;
            }
            set
            {
                _Allocated = value;
            }
        }

        private double? _FreeStock;
        [DataMember, DTOField("Free Stock", SpecialProperties = SpecialProperties.Hidden)]
        public double? FreeStock
        {
            get
            {
                return _FreeStock;
            }
            set
            {
                _FreeStock = value;
            }
        }

        /// <summary>
        /// This is a decimal, unlike the double quantities above, so combining it with them needs
        /// an explicit conversion.
        /// </summary>
        private decimal? _QuantityAllocatedSOP;
        [DataMember]
        public decimal? QuantityAllocatedSOP
        {
            get { return _QuantityAllocatedSOP; }
            set { _QuantityAllocatedSOP = value; }
        }

        private decimal? _QuantityReserved;
        [DataMember]
        public decimal? QuantityReserved
        {
            get { return _QuantityReserved; }
            set { _QuantityReserved = value; }
        }
    }
}
