/*
 * Supplies the nominal reconciliation metadata, built from attributes on
 * NominalReconciliationBaseDTO through the IMetaDataSource interface.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            // A new builder runs on every call, so nothing is cached here.
            return new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(NominalReconciliationBaseDTO));
        }
    }
}
