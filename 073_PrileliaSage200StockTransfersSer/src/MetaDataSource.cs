/*
 * Builds the API's metadata from the attributes on StockTransferBaseDTO, using
 * AttributeBasedMetadataBuilder with a new builder on each call.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.StockTransfers.Server
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            var builder = new AttributeBasedMetadataBuilder();
            return builder.GetDTOInformation(typeof(StockTransferBaseDTO));
        }
    }
}
