/*
 * Supplies metadata for the price bands module by handing typeof(PriceBandsBaseDTO) to
 * DTOUtils.GetDTOInformation on each call.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server;

public class MetaDataSource : IMetaDataSource
{
    public MetaDataDefinition GetMetaData()
    {
        return DTOUtils.GetDTOInformation(typeof(PriceBandsBaseDTO));
    }
}
