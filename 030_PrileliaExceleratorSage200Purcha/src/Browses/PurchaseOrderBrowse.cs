/*
 * Closes the generic purchase order browse over the standard purchase order header and detail
 * types and adds no behaviour. Its constructor forwards every delegate and the aggregate to the
 * base.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class PurchaseOrderBrowse : PurchaseOrderBrowse<PurchaseOrderDTO, PurchaseOrderDetailDTO>
    {
        /// <summary>
        /// The selected-data delegate returns order DTOs, and the generic base adapts it into a
        /// delegate that returns an object list.
        /// </summary>
        public PurchaseOrderBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<OrderDataServiceArgs, List<Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header.OrderDTO>> getSelectedFunc,
            IBrowseServiceBaseParams orderBrowseBaseAggregate)
            : base(getDataFunc, metadataFunc, getSelectedFunc, orderBrowseBaseAggregate)
        {
        }
    }
}
