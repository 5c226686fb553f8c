/*
 * Supplies metadata for a DTO type by passing the generic type argument to
 * DTOUtils.GetDTOInformation; subclasses fix that type or override GetMetaData.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    public abstract class MetaDataSourceBase<TBase> : IMetaDataSource
    {
        public virtual MetaDataDefinition GetMetaData()
        {
            return DTOUtils.GetDTOInformation(typeof(TBase));
        }


    }

   
}
