/*
 * Provides purchase order browses built on a generic order browse. The generic class turns field,
 * status, supplier and header-only choices into purchase order data arguments tagged with an order
 * type, and subclasses override that type to switch between orders and returns. The returns
 * subclass reads configuration options before display. When results are copied back, it strips
 * comment lines and resets dates and quantities on each selected return before the base copy runs.
 * The buying units browse reads the stock code from the current spreadsheet row and asks the order
 * API for that item's units.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class PurchaseOrderBrowse<TItem, TDetail> : Order<TItem, TDetail>
        where TItem : PurchaseOrderDTOBase
        where TDetail : PurchaseOrderDetailDTO
    {
        protected override string SettingsFileName
        {
            // In download mode this yields "PurchaseOrdersPOOrderDownload" plus FileNamePostFix;
            // otherwise "Browse" takes the place of "Download".
            get { return $"PurchaseOrdersPOOrder{(IsDownload ? "Download" : "Browse")}{FileNamePostFix}"; }
        }

        /// <summary>
        /// The selected-data delegate is adapted for the base. Its argument is cast to
        /// OrderDataServiceArgs, so the base must pass that type, and each returned DTO is boxed
        /// into a List&lt;object&gt;.
        /// </summary>
        public PurchaseOrderBrowse(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc,
            IBrowseServiceBaseParams orderBrowseBaseAggregate)
            : base(getDataFunc, metadataFunc,
                   dataArgs => getSelectedFunc((OrderDataServiceArgs)dataArgs).Select(x => (object)x).ToList(), orderBrowseBaseAggregate)
        {
        }

        protected override OrderDataServiceArgs CreateDataArgs(IEnumerable<string> getTheseFields, OrderStatusFetchEnum orderStatusStatus, string accountName, bool isHeaderOnly)
        {
            // The order type is passed through the constructor here, while CreateSelectedDataArgs
            // sets it through the property. Both fetch paths are therefore limited to the same
            // document type.
            return new PurchaseOrderDataServiceArgs(getTheseFields, orderStatusStatus, accountName, PurchaseOrderType) { HeaderOnly = isHeaderOnly };
        }

        protected override OrderDataServiceArgs CreateSelectedDataArgs(List<object> getTheseCodes, bool isHeaderOnly)
        {
            return new PurchaseOrderDataServiceArgs(getTheseCodes, isHeaderOnly) { PurchaseOrderTypeEnum = PurchaseOrderType };
        }

        /// <summary>
        /// Subclasses override this to choose the document kind placed in every data argument this
        /// class builds.
        /// </summary>
        protected virtual PurchaseOrderTypeEnum PurchaseOrderType
        {
            get { return PurchaseOrderTypeEnum.PurchaseOrder; }
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            var preferredFields = new Dictionary<string, int>
            {
                { "DocumentNo", 1 },
                { "DocumentDate", 2 },
                { "SupplierDocumentNo", 3 },
                { "SupplierName", 4 },
                { "DocumentStatus", 5 },
                { "TotalGrossValue", 6 }
            };

            return SetDefaultFieldsToList(allFields, preferredFields);
        }

        protected override string CaptionText
        {
            get { return "Purchase Orders"; }
        }
    }

    public class ReturnsPurchaseOrderBrowse : PurchaseOrderBrowse<POReturnDTO, POReturnDetailDTO>
    {
        public ReturnsPurchaseOrderBrowse(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<BrowseGetDataArgs, List<OrderDTO>> getSelectedFunc,
            IBrowseServiceBaseParams orderBrowseBaseAggregate)
            : base(getDataFunc, metadataFunc, getSelectedFunc, orderBrowseBaseAggregate)
        {
            // Runs before the browse is shown. It refreshes the clear-headers choice and picks the
            // status filter: Live when the ignore-complete option is set, otherwise NotCompleted.
            // Returning true lets display go on.
            BeforeDisplay = args =>
            {
                DontClearheaders = TransactionsExOptions.GetDontClearOption(OptionsConfigurationService);

                OrderStatusFetchEnum = OptionsConfigurationService.GetBooleanValue("DownloadIgnoreCompletePOsInReturnsOrders") ? OrderStatusFetchEnum.Live : OrderStatusFetchEnum.NotCompleted;
                return true;
            };

            UseMultiSelectionDelegate = () => true;
        }

        protected override bool DefaultMultiSelection
        {
            get { return true; }
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            ViewModel.AlwaysGetSelectedData = true;
        }

        protected override bool UseTraderToLimitSelection
        {
            // Trader limiting always applies in browse mode, and applies in download mode only
            // when multi-selection is allowed.
            get { return !IsDownload || ViewModel.IsMultiSelectionAllowed; }
        }

        protected override void InternalCopyResultsAfterClear(IList selectedData, int startIndex)
        {
            // Both options are read once per copy and then applied to every selected return.
            var copyReturnedToPOReturnQuantities = OptionsConfigurationService.GetBooleanValue("CopyDispatchedQtyToReturnQty");

            var removeComments = OptionsConfigurationService.GetBooleanValue("RemoveCommentsWhenDownloadingSalesOrders");

            foreach (var dr in selectedData)
            {
                var dto = dr as POReturnDTO;
                // Any item that is not a POReturnDTO stops the whole copy with an exception, and
                // the base copy then never runs.
                if (dto == null) throw new Exception("Selected items from browse aren't of type POReturnDTO");

                if (removeComments)
                {
                    // ToList takes a snapshot of the comment lines, so they can be removed from
                    // the list being filtered without breaking the enumeration.
                    foreach (var sd in dto.POReturnDetailList.Where(x => x.LineType == LineType.NormalComment || x.LineType == LineType.FreeTextComment).ToList())
                    {
                        dto.POReturnDetailList.Remove(sd);
                    }
                }

                dto.DocumentDate = null;

                foreach (var detail in dto.POReturnDetailList)
                {
                    var d = detail;
                    // With the copy option on, a line with ReceiptReturnQuantity 5 gets
                    // LineQuantity 5, and a line with no value gets 0. With the option off, every
                    // LineQuantity becomes null.
                    d.LineQuantity = !copyReturnedToPOReturnQuantities ? (double?)null : (d.ReceiptReturnQuantity ?? 0);
                }
            }

            // Runs last, so the base copies the returns after they have been adjusted above.
            base.InternalCopyResultsAfterClear(selectedData, startIndex);
        }
    }

    public class BuyingUnitsBrowse : BuyingSellingUnitsBaseBrowse
    {
        private readonly IPurchaseOrderAPI _orderAPI;

        public BuyingUnitsBrowse(IPurchaseOrderAPI orderAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            _orderAPI = orderAPI ?? throw new ArgumentNullException(nameof(orderAPI));
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            // Reads the stock code on the current row. A null value becomes an empty string, which
            // is then passed to GetStockItemUnits.
            var selectionByCode = (SpreadsheetIOAPI.GetValue<PurchaseOrderDetailDTO>(Index, x => x.Code) ?? "").ToString();
            return _orderAPI.GetStockItemUnits(selectionByCode);
        }
    }
}
