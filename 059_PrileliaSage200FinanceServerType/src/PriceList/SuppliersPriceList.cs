/*
 * Collection of SupplierPriceListDTO items. The public constructor passes the owning
 * SupplierPriceListBaseDTO to SetParent, and the protected parameterless constructor calls no
 * SetParent.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PriceList
{
    using Prilelia.DTO.Base.Core;
    using System.Runtime.Serialization;

    [CollectionDataContract]
    public class SuppliersPriceList : BusinessListBase<SupplierPriceListDTO>
    {
        protected SuppliersPriceList()
        { }

        public SuppliersPriceList(SupplierPriceListBaseDTO parent)
        {
            SetParent(parent);
        }
    }
}
