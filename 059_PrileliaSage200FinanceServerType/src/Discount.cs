/*
 * Describes a named discount as a serializable data contract. It holds a name, a type string, an
 * optional flat-rate value with a flag for whether it is used, and a list of stock quantity-break
 * discounts. Every property here is marked DataMember, so all of them are serialized along with
 * the members inherited from ExtendedMainBusinessDTO.
 */
using Prilelia.Sage200.Server.Types;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract()]
    public class Discount : ExtendedMainBusinessDTO
    {
        #region Fields
        private string _Name;
        /// <summary>
        /// Nullable, so an unset flat rate serializes as null rather than zero, whatever
        /// IsFlatRateUsed says.
        /// </summary>
        private decimal? _FlatRateValue;
        private bool _IsFlatRateUsed;
        /// <summary>
        /// The constructor leaves this null, so a list must be assigned before any breaks can be
        /// added.
        /// </summary>
        private List<StockQuantityBreakDiscount> _StockQtyBreakDiscounts;
        private string _DiscountType;
        #endregion

        [DataMember()]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        [DataMember()]
        public decimal? FlatRateValue
        {
            get { return _FlatRateValue; }
            set { _FlatRateValue = value; }
        }

        [DataMember()]
        public bool IsFlatRateUsed
        {
            get { return _IsFlatRateUsed; }
            set { _IsFlatRateUsed = value; }
        }

        [DataMember()]
        public List<StockQuantityBreakDiscount> StockQtyBreakDiscounts
        {
            get { return _StockQtyBreakDiscounts; }
            set { _StockQtyBreakDiscounts = value; }
        }

        [DataMember()]
        public string DiscountType
        {
            get { return _DiscountType; }
            set { _DiscountType = value; }
        }

        public Discount()
        {

        }
    }
}
