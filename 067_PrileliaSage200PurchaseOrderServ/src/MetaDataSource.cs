using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Common.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
	/// <summary>
	/// meta data details for client.
	/// </summary>
	public class MetaDataSource : IMetaDataSource
	{
		/// <summary>
		/// Gets the purchase order meta data.
		/// </summary>
		/// <returns>A MetaDataDefinition.</returns>
		public MetaDataDefinition GetMetaData()
		{
            // Metadata is built from the shared PurchaseOrderBaseDTO, not from a concrete order or
            // return DTO, so clients see the common field set.
            var metaData = DTOUtils.GetDTOInformation(typeof(PurchaseOrderBaseDTO), (System.Action<MetaDataDefinition>)null);
            return metaData;
        }
    }
}
