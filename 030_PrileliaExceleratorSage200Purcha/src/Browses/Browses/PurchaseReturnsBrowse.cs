/*
 * Configures the purchase-returns form of the generic purchase order browse over return header and
 * detail types. It supplies its own settings file names, caption and order type, and passes all
 * four constructor delegates and the aggregate unchanged to the base.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses.Browses
{
    public class PurchaseReturnsBrowse : PurchaseOrderBrowse<Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header.POReturnDTO, Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail.POReturnDetailDTO>
    {
        protected override string SettingsFileName
        {
            get
            {
                // Browse and download modes keep separate settings files. For example, browse mode
                // gives "PurchaseReturnsPOsBrowse" followed by FileNamePostFix.
                if (!IsDownload) return "PurchaseReturnsPOsBrowse" + FileNamePostFix;
                return "PurchaseReturnsPOsDownload" + FileNamePostFix;
            }
        }

        public PurchaseReturnsBrowse(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc,
            IBrowseServiceBaseParams orderBrowseBaseAggregate)
            : base(getDataFunc, metadataFunc, getSelectedFunc, orderBrowseBaseAggregate)
        {
        }

        protected override PurchaseOrderTypeEnum PurchaseOrderType
        {
            // The generic base puts this value into the data arguments it builds, so fetches are
            // limited to returns.
            get { return PurchaseOrderTypeEnum.PurchaseReturn; }
        }

        protected override string CaptionText
        {
            get { return "Purchase Returns"; }
        }
    }
}
