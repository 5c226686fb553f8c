/*
 * Holds a named customer discount group and the stock-item discounts that belong to it, as a data
 * contract for the serializer. Both members are plain get/set properties over private fields with
 * no checks, so each stays null until a caller or the serializer assigns it.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class CustomerDiscountGrp
    {
        public CustomerDiscountGrp()
        {
        }

        [DataMember]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember]
        public List<StockItemDiscount> StockItemDiscounts
        {
            get
            {
                return _StockItemDiscounts;
            }

            set
            {
                _StockItemDiscounts = value;
            }
        }

        private string _Name;
        private List<StockItemDiscount> _StockItemDiscounts;
    }
}
