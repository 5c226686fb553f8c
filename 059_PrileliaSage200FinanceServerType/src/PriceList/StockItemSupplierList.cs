/*
 * Collection of StockItemSupplierDTO rows belonging to a SupplierPriceListDTO. The public
 * constructor passes that owner to SetParent, and the protected parameterless one calls no
 * SetParent.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PriceList
{
    using Prilelia.DTO.Base.Core;
    using System.Runtime.Serialization;

    [CollectionDataContract]
    public class StockItemSupplierList : BusinessListBase<StockItemSupplierDTO>
    {
        public StockItemSupplierList(SupplierPriceListDTO parent)
        {
            SetParent(parent);
        }

        protected StockItemSupplierList()
        { }
    }
}
