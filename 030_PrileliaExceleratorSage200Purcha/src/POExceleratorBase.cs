/*
 * Purchase-order layer over the generic order workflow: the constructor passes "POP" to the base
 * and keeps the base's BusinessAPI as an IPurchaseOrderAPI, which the download and
 * price-calculation paths both call. Downloading first checks the API's enquiry permission and,
 * when refused, publishes a business error event instead. Price calculation loads the sheet, asks
 * the API to price it, then either hands the errors to validation handling or writes the computed
 * line values back into the sheet. The other members are overrides returning fixed help pages, a
 * program name, download arguments and a save flag.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.Types.Interfaces;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Events;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public abstract class POExceleratorBase<TOrder, TDetail, TBase>:OrderExcelerator<TOrder, TDetail, TBase> where TOrder:PurchaseOrderDTOBase, new() where TDetail:PurchaseOrderDetailDTO where TBase:POBaseDTOBase, new()
    {
        /// <summary>
        /// Purchase-order view of BusinessAPI, set once in the constructor and used by
        /// DownloadPurchaseOrder and InternalCalculateValues.
        /// </summary>
        private readonly IPurchaseOrderAPI _purchaseOrderAPI;
        public POExceleratorBase(IOrderExceleratorServiceAggregate serviceAggregate) : base(serviceAggregate, "POP")
        {
            // This body runs after the base constructor, so BusinessAPI is already available here.
            _purchaseOrderAPI = BusinessAPI as IPurchaseOrderAPI;
        }

        protected override string HelpFileName
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-introduction";
            }
        }

        protected override string SaveHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/saving-purchase-order";
            }
        }

        protected override string CalculateValuesHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-calculate-values";
            }
        }

        protected override string OptionsHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-options";
            }
        }

        protected override string ClearAllHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-clear-all";
            }
        }

        /// <summary>
        /// Packs the requested order numbers and the header-only flag into purchase-order-specific
        /// download arguments.
        /// </summary>
        protected override OrderDataServiceArgs CreateOrderDownloadDataArgs(List<object> orderNos,
            bool headerOnly)
        {
            return new PurchaseOrderDataServiceArgs(orderNos,
                headerOnly);
        }

        protected override string DeleteHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-delete-order-items";
            }
        }

        protected override string ProgramName
        {
            get
            {
                return "Sage200 Purchase Order Excelerator";
            }
        }

        public virtual void DownloadPurchaseOrder()
        {
            // The API's enquiry permission decides whether the download runs at all.
            if (_purchaseOrderAPI.CanEnquire())
            {
                InternalDownload(OrderEntityBrowse);
            }
            else
            {
                // A refused download is not thrown; the message goes out as a business error event
                // with an empty second argument.
                var businessError = new BusinessErrorEvent(
                    @"You cannot download purchase order(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessError);
            }
        }

        protected override bool AllowToSaveFileAfterPost
        {
            get
            {
                return true;
            }
        }

        protected override void InternalCalculateValues()
        {
            // Prices come from the whole loaded sheet in one API call, not line by line.
            var excelDoc = ExceleratorServicesBase.LoadSheet();
            IsValidationMode = true;
            var dtoReturned = _purchaseOrderAPI.CalculatePrices(excelDoc);
            // Any error at all means no values are written back, so a sheet with one bad line gets
            // no recalculated prices.
            if (dtoReturned.ErrorList.Count > 0)
            {
                HandleValidationErrors(dtoReturned.ErrorList);
            }
            else
            {
                // Returned orders and their lines are cast to the generic types, and each line's
                // SourceId locates where its values go.
                foreach (TOrder item in dtoReturned.Children)
                {
                    foreach (TDetail detailItem in item.Children)
                    {
                        // SourceId goes through the Visual Basic integer conversion, so a line
                        // whose SourceId is "7" has LineNet, LineTaxValue and UnitPrice written to
                        // position 7, each as a nullable double.
                        SpreadsheetIOAPI.PutValue<TDetail>(Conversions.ToInteger(detailItem.SourceId), x => x.LineNet, (double?)detailItem.LineNet);
                        SpreadsheetIOAPI.PutValue<TDetail>(Conversions.ToInteger(detailItem.SourceId), x => x.LineTaxValue, (double?)detailItem.LineTaxValue);
                        SpreadsheetIOAPI.PutValue<TDetail>(Conversions.ToInteger(detailItem.SourceId), x => x.UnitPrice, (double?)detailItem.UnitPrice);
                    }
                }
            }
        }

        public void PrintPurchaseOrder()
        {
            InternalPrintItems();
        }
    }
}
