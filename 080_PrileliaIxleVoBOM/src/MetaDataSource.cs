/*
 * Builds metadata on each call by reading the attributes declared on BOMBaseDTO through the
 * framework's attribute-based metadata builder.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            return new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(BOMBaseDTO));
        }
    }
}
