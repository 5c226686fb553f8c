/*
 * Adapts the order excelerator for purchase returns by supplying the program name, help pages and
 * transaction description. It also adds entry points for downloading returns, downloading purchase
 * orders and printing. Both download paths first check the returns API's CanEnquire permission.
 * When it is denied, they publish a BusinessErrorEvent instead of throwing. Return downloads go
 * through the inherited OrderEntityBrowse, while purchase-order downloads go through the injected
 * ReturnsPurchaseOrderBrowse.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseReturnsExcelerator : POExceleratorBase<POReturnDTO, Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail.POReturnDetailDTO, Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.POReturnBaseDTO>
    {
        private readonly ReturnsPurchaseOrderBrowse _purchaseOrderBrowse;
        private readonly IPurchaseReturnsAPI _purchaseReturnAPI;

        public PurchaseReturnsExcelerator(IOrderExceleratorServiceAggregate serviceAggregate, ReturnsPurchaseOrderBrowse purchaseOrdersBrowse) :
            base(serviceAggregate)
        {
            // Precondition: the aggregate's BusinessAPI must implement IPurchaseReturnsAPI, since
            // `as` yields null otherwise and both download methods call it directly.
            _purchaseReturnAPI = serviceAggregate.BusinessAPI as IPurchaseReturnsAPI;
            _purchaseOrderBrowse = purchaseOrdersBrowse ?? throw new System.ArgumentNullException("purchaseOrdersBrowse");
        }

        protected override string ProgramName => "Sage200 Purchase Returns Excelerator";

        protected override string HelpFileName => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-returns-introduction";

        protected override string SaveHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/saving-purchase-returns";

        protected override string CalculateValuesHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-returns-calculate-values";

        protected override string OptionsHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-returns-options";

        protected override string ClearAllHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-returns-clear-all";

        protected override string DeleteHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-return-delete";

        /// <summary>
        /// A denied permission only publishes the error event and returns normally, so callers see
        /// no exception.
        /// </summary>
        public void DownloadPurchaseReturn()
        {
            if (_purchaseReturnAPI.CanEnquire())
            {
                InternalDownload(OrderEntityBrowse);
            }
            else
            {
                var businessEvent = new BusinessErrorEvent("You cannot download purchase return(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessEvent);
            }
        }

        /// <summary>
        /// Replaces the base purchase-order download so orders are picked through the
        /// returns-specific browse; permission is still decided by the returns API.
        /// </summary>
        public override void DownloadPurchaseOrder()
        {
            if (_purchaseReturnAPI.CanEnquire())
            {
                InternalDownload(_purchaseOrderBrowse);
            }
            else
            {
                var businessEvent = new BusinessErrorEvent("You cannot download purchase order(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessEvent);
            }
        }

        /// <summary>
        /// Delegates entirely to the inherited InternalPrintItems; unlike the downloads, no
        /// CanEnquire check is made here.
        /// </summary>
        public void PrintPurchaseReturn()
        {
            InternalPrintItems();
        }

        protected override string TransactionTypeDesc => "Purchase Return";
    }
}
