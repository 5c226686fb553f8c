/*
 * Supplies metadata for the price band DTO by passing the PriceBandsBaseDTO type to
 * DTOUtils.GetDTOInformation and returning its MetaDataDefinition unchanged.
 */
using Prilelia.API.Framework.Licence;
using Prilelia.API.Framework.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.PriceBands.Server;

namespace Prilelia.Sage200Enterprise.PriceBands
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            return DTOUtils.GetDTOInformation(typeof(PriceBandsBaseDTO));
        }
    }
}
