/*
 * Serializable collection of StockDto items; the parameterless constructor is protected, so
 * outside code must build it with a StockBaseDto parent, which is passed to SetParent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class StockList : BusinessListBase<StockDto>
    {
        protected StockList()
        {
        }

        public StockList(StockBaseDto parent)
        {
            SetParent(parent);
        }
    }
}
