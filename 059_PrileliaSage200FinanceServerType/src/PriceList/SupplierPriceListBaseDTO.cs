/*
 * Root DTO that holds a list of supplier price lists. The SuppliersPriceList getter creates the
 * list on first read with this object as its parent. A list assigned through the setter is handed
 * back to this object through SetParent. Children returns that same list, so generic code walking
 * children reaches the SupplierPriceListDTO items.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PriceList
{
    using Prilelia.DTO.Base.Attributes;
    using Prilelia.DTO.Base.Core;
    using Prilelia.Sage200.Server.Types;
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    [DataContract]
    public class SupplierPriceListBaseDTO : ExtendedMainBusinessDTO
    {
        private SuppliersPriceList _supplierPriceList;

        public SupplierPriceListBaseDTO()
        {
            _supplierPriceList = null;
        }

        [DataMember]
        [DTOField("Supplier Price List", SpecialProperties.Children)]
        public SuppliersPriceList SuppliersPriceList
        {
            get
            {
                if (_supplierPriceList == null) { _supplierPriceList = new SuppliersPriceList(this); }
                return _supplierPriceList;
            }
            set
            {
                // The value must not be null, because SetParent is called on it right after.
                _supplierPriceList = value;
                _supplierPriceList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return SuppliersPriceList; }
            set { throw new NotImplementedException(); }
        }
    }
}
