/*
 * Purchase order data access extends the shared order lookups. It fetches purchase orders as DTOs,
 * as Sage POP objects and as raw browse rows. It also resolves landed costs, confirmation intents,
 * print items, returns and POP settings.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Sage.Accounting.POP;

namespace Prilelia.Sage200.Finance.Server.POP
{
    public interface IPurchaseOrderSDAO : IOrderSDAO
    {
        List<OrderDTO> GetPurchaseOrders(BrowseGetDataArgs dataArgs);
        PurchaseOrderDTO GetPurchaseOrder(string documentNo, bool preserveSageObj, bool headerOnly);
        POPOrder FindPOPOrder(string documentNo);
        POPConfirmationIntentEnum FindConfirmationValue(string name);
        List<CodeAndNameDTO> GetLandedCostTypes();
        /// <summary>
        /// Returns only a bool, so callers learn whether the landed cost type matches but get no
        /// object back.
        /// </summary>
        bool FindLandedCostType(string landedCostType);
        POPPrintOrderItem FindPrintPOPOrder(string documentNo);
        List<object> OrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs);
        PurchaseOrderDTO GetPurchaseOrderDetailsByExternalID(string fieldName, string value);
        POPOrderReturn FindPurchaseReturn(string documentNo);
        /// <summary>
        /// Unlike the other members, this one receives an ICacheManager from the caller.
        /// </summary>
        POPSetting GetPOPSetting(ICacheManager cacheManager);
    }
}
