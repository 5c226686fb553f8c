/*
 * Builds return metadata from ReturnBaseDTO with no extra-field callback, then makes
 * AccountDocumentNo optional. First throws InvalidOperationException if that field is absent.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.MetaData;
using System.Linq;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class ReturnMetadataSource : IMetaDataSource
    {
        public virtual MetaDataDefinition GetMetaData()
        {
            var ret = DTOUtils.GetDTOInformation(typeof(ReturnBaseDTO), (System.Action<MetaDataDefinition>)null);
            ret.First(x => x.Name == "AccountDocumentNo").IsMandatory = false;
            return ret;
        }
    }
}
