/*
 * Supplies the journal module's metadata by having the attribute-based builder read the attributes
 * on the journal batch DTO type.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;


namespace Prilelia.Sage200.NLJournals.Server
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            var metaData = new AttributeBasedMetadataBuilder();
            return metaData.GetDTOInformation(typeof(NLJournalBaseDTO));
        }
    }

}
