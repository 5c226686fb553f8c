using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PriceList;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// The price list fields, read from the attributes of SupplierPriceListBaseDTO.
    /// </summary>
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            return new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(SupplierPriceListBaseDTO));
        }
    }
}
