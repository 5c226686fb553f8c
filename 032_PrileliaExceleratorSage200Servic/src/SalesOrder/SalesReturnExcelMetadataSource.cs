/*
 * Builds sales return metadata on the SOP base source. GetMetaData takes the base result and
 * requests order status ranges depending on the version. It adds a download group for the
 * originating sales order with header and detail order references, and relabels the hold, name and
 * supply location fields and the delivery address group for returns. It also adds a despatched
 * quantity range. Fulfilment is switched off, the header prefix is "Return", and the payment,
 * delivery date, sales order lookup and order status hooks are overridden to add nothing.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.SalesOrder
{
    public class SalesReturnExcelMetadataSource : SOPExcelMetadataSourceBase<ReturnBaseDTO, ReturnDTO,
        ReturnItemDTO>
    {
        /// <summary>
        /// Key of the display group for the order-reference ranges. It is registered in
        /// GroupHeadingsList inside GetMetaData.
        /// </summary>
        private const string SODetailsRangeGroup = "SalesOrderDetails";
        /// <summary>
        /// Only its initialiser sets this field, so ShowFulfilment always reports false.
        /// </summary>
        readonly bool _showFulfilment = false;

        public SalesReturnExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService,
            Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        protected override string HeaderDescriptionPreFix { get; } = "Return";

        protected override bool ShowFulfilment => this._showFulfilment;

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = base.GetMetaData();

            // The version comes from the callback passed to the constructor and is read on every
            // call. For example, 18 skips the call and 19 makes it.
            if (_versionFunc.Invoke() >= 19)
            {
                this.AddOrderStatusRanges(metaData);
            }

            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(SODetailsRangeGroup, "Sales Order Details(Download only)"));
            // Indexes the group keyed by the inherited OrderDeliveryAddress, so that group must
            // already exist in the base result.
            metaData.GroupHeadingsList[OrderDeliveryAddress].Description = "Return From Address";
            var metLst = metaData.MetaDataFields;

            //Ensure these are not uploaded
            metLst.Add<ReturnDTO>(x => x.ReturnsSalesOrderNo, HeadDetailInd.Header, SODetailsRangeGroup, "Order no. (Header)")
                .RangeHeading("Order no.")
                .Tooltip(
                    "This is populated by the sales order download or browse.  This is not saved.  It is superseded by the equivalent detail range which allows multiple orders per return.");
            metLst.Add<ReturnItemDTO>(x => x.ReturnsSalesOrderQty, HeadDetailInd.Detail, SODetailsRangeGroup, "Order qty")
                .Tooltip("The original order quantity");
            metLst.Add<ReturnItemDTO>(x => x.ReturnsSalesOrderNo, HeadDetailInd.Detail, SODetailsRangeGroup, "Order no.")
                .DontAddToMirrorDownload()
                .Tooltip(
                    "This is populated by the sales order download or browse.  This is not saved.");
            metLst.Add<ReturnItemDTO>(x => x.OriginalLineNumber, HeadDetailInd.Detail, SODetailsRangeGroup, "Order line number")
                .IsDownloadOnly()
                .Tooltip(
                    "The original order line number - populated by the download/browse and not saved.");
            metLst.Add<ReturnItemDTO>(x => x.ReturnsSalesOrderPrice, HeadDetailInd.Detail, SODetailsRangeGroup, "Order line price")
                .IsDownloadOnly()
                .Tooltip(
                    "The original order line price - populated by the download/browse and not saved.");
            // Item changes fields already present in the base list, while Add creates new ones.
            metLst.Item<ReturnDTO>(x => x.OnHold).Description = "Return On Hold(Y/N)";
            // RangeHeading(...) returns the field, so the Description assignment applies to the
            // same Name field.
            metLst.Item<ReturnDTO>(x => x.Name).RangeHeading("Return taken by").Description = "Return taken by";
            var supplyFromMetaDataField =
                metLst.Item<ReturnDTO>(x => x.SupplyFrom);
            // Gives the tooltip "Location to Return To".
            var customRange = "Return To";
            supplyFromMetaDataField.OverrideRangeName = customRange;
            supplyFromMetaDataField.RangeHeading = customRange;
            supplyFromMetaDataField.Description = customRange;
            supplyFromMetaDataField.Tooltip = "Location to " + customRange;
            // Added under the inherited OrderHeaderDetail group with the inherited _headerDetail
            // indicator. Its display group is replaced further down.
            metLst.Add<ReturnItemDTO>(d => d.DespatchReceiptQuantity, _headerDetail, OrderHeaderDetail)
                .IsDownloadOnly()
                .Tooltip("The sales order quantity despatched.  This is not saved.");

            metaData.TypeNameMap.Clear();
            // Runs after the Add above, so DespatchReceiptQuantity ends up in the sales order
            // details group rather than in OrderHeaderDetail.
            metLst.Item<ReturnItemDTO>(x => x.DespatchReceiptQuantity).DisplayGroup = SODetailsRangeGroup;

            return metaData;
        }

        protected override void AddPaymentsRanges(ExcelBasicMetaData metaData)
        {
            //No payments to be added to Sales Return Excelerator
        }

        protected override void AddDeliveryDates(ExcelBasicMetaData metaData)
        {
            //No Delivery Date for Sales Return
        }

        protected override void AddSalesOrderRanges(ExcelBasicMetaDataList metaData)
        {
            //No sales order lookup to be added to Sales Return Excelerator
        }

        protected override void AddDetailDeliveryDates(ExcelBasicMetaDataList metadataList)
        {
            //No Delivery Date for Sales Return
        }

        protected override void AddOrderStatusRanges(ExcelBasicMetaData metaData)
        {
            //No status to be added to Sales Return Excelerator
        }
    }
}
