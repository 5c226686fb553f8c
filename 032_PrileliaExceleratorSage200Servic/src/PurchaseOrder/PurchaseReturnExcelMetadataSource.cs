/*
 * Builds spreadsheet metadata for purchase returns on top of the POP base source. GetMetaData
 * takes the base result and adds a display group for the originating purchase order. It renames
 * the delivery address group and the SupplyFrom field for returns, adds header and detail ranges
 * for order numbers, quantities and line numbers, and empties the type-name map before returning.
 * The header description prefix is "Return", and the landed cost hook is overridden to add
 * nothing.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    public class PurchaseReturnExcelMetadataSource : POPBaseExcelMetadataSource<POReturnBaseDTO, POReturnDTO,
        POReturnDetailDTO>
    {
        /// <summary>
        /// Key of the display group that holds the order-reference ranges below. It is registered
        /// in GroupHeadingsList inside GetMetaData.
        /// </summary>
        private const string PODetailsRangeGroup = "PurchaseOrderDetails";

        public PurchaseReturnExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        protected override string HeaderDescriptionPreFix { get; } = "Return";

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = base.GetMetaData();

            // Registers the heading for PODetailsRangeGroup, which every range added below with
            // that key is shown under. Its text marks the group as download only.
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(PODetailsRangeGroup, "Purchase Order Details(Download only)"));
            // Indexes the group keyed by the inherited OrderDeliveryAddress, so that group must
            // already be present in the list the base returned.
            metaData.GroupHeadingsList[OrderDeliveryAddress].Description = "Return From Address";
            var metLst = metaData.MetaDataFields;
            var supplyFromMetaDataField =
                metLst.Item<POReturnDTO>(x => x.SupplyFrom);
            // With this value the tooltip reads "Location to Return From".
            var customRange = "Return From";
            supplyFromMetaDataField.OverrideRangeName = customRange;
            supplyFromMetaDataField.RangeHeading = customRange;
            supplyFromMetaDataField.Description = customRange;
            supplyFromMetaDataField.Tooltip = "Location to " + customRange;

            //Ensure these are not uploaded
            metLst.Add<POReturnDetailDTO>(x => x.PurchaseReturnQuantity, HeadDetailInd.Detail, PODetailsRangeGroup, "Order qty");
            metLst.Item<POReturnDTO>(x => x.RequestDeliveryDate)
                .RangeHeading("Despatch Date")
                .Description("Despatch Date")
                .Tooltip(
                    "The expected despatch date");

            // The header order number is download only. Its tooltip states that the detail-level
            // order number supersedes it, since that range lets one return draw on several orders.
            metLst.Add<POReturnDTO>(x => x.ReturnsPurchaseOrderNo, HeadDetailInd.Header, PODetailsRangeGroup, "Order no. (Header)")
                .RangeHeading("Order no.")
                .IsDownloadOnly()
                .Tooltip(
                    "This is populated by the purchase order download or browse.  This is not saved.  It is superseded by the equivalent detail range which allows multiple orders per return.");
            metLst.Add<POReturnDetailDTO>(x => x.ReturnsPurchaseOrderQty, HeadDetailInd.Detail, PODetailsRangeGroup, "Order qty")
                .Tooltip("The original order quantity")
                .RangeHeading("Orig Ord Qty")
                .IsDownloadOnly();
            // Besides being download only, the detail order number is kept out of the mirror
            // download.
            metLst.Add<POReturnDetailDTO>(x => x.ReturnsPurchaseOrderNo, HeadDetailInd.Detail, PODetailsRangeGroup, "Order no.")
                .DontAddToMirrorDownload()
                .Tooltip(
                    "This is populated by the purchase order download or browse.  This is not saved.")
                .IsDownloadOnly();
            metLst.Add<POReturnDetailDTO>(x => x.OriginalLineNumber, HeadDetailInd.Detail, PODetailsRangeGroup, "The original order line number")
                .IsDownloadOnly()
                .RangeHeading("Orig Line No.")
                .Tooltip(
                    "The original order line number - populated by the download/browse and not saved.");
            // Moves the existing ReceiptReturnQuantity field into the purchase order details group
            // instead of adding a new field.
            metLst.Item<POReturnDetailDTO>(x => x.ReceiptReturnQuantity).DisplayGroup = PODetailsRangeGroup;

            metaData.TypeNameMap.Clear();

            return metaData;
        }

        /// <summary>
        /// The empty body means no landed cost ranges are added to return metadata.
        /// </summary>
        protected override void AddLandedCost(ExcelBasicMetaData metaData)
        {
            //This is not used in Sage
        }
    }
}
