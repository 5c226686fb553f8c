using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
    /// <summary>
    ///     Builds Meta Data information about how the DTO is TRAVERSED 
    /// </summary>
    public class MetaDataSource : IMetaDataSource
    {
        /// <summary>
        /// Metadata is built from attributes on the base DTO type, so changing those attributes
        /// changes how the DTO is traversed.
        /// </summary>
        public MetaDataDefinition GetMetaData()
        {
            var builder = new AttributeBasedMetadataBuilder();

            return builder.GetDTOInformation(typeof(CustomerDeliveryAddressBaseDTO));
        }
    }
}
