/*
 * Provides a serializable list of StockItemSupplierDTO items with an optional parent, and
 * StockItemList sets that parent type to StockDto.
 */
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract()]
    public abstract class StockItemSupplierListBase<T> : BusinessListBase<StockItemSupplierDTO>
    {
        protected StockItemSupplierListBase()
        {

        }

        public StockItemSupplierListBase(T parent)
        {
            // T has no constraint, so this cast fails at run time with InvalidCastException if the
            // parent does not implement IEditableBusinessObject.
            base.SetParent((IEditableBusinessObject)parent);
        }
    }

    [DataContract()]
    public class StockItemList : StockItemSupplierListBase<StockDto>
    {
        public StockItemList()
        {

        }
    }
}
