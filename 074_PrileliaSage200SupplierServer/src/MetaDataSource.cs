using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// The supplier fields, read from the attributes of SupplierBaseDTO.
    /// </summary>
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            return new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(SupplierBaseDTO));
        }
    }
}
