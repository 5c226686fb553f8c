/*
 * Serializable collection of LocationStockDto items; the StockDto constructor passes its argument
 * to SetParent, and the parameterless one sets no parent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class LocationList : BusinessListBase<LocationStockDto>
    {
        public LocationList()
        {
        }

        public LocationList(StockDto parent)
        {
            SetParent(parent);
        }
    }
}
