/*
 * Adjusts purchase order spreadsheet metadata. It takes the field list built by the POP base
 * source for the purchase order header, order and detail types, then relabels the SupplyFrom
 * field. The constructor passes the options service and version callback straight to the base.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using System;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    public class POExcelMetadataSource : POPBaseExcelMetadataSource<PurchaseOrderBaseDTO, PurchaseOrderDTO,
        PurchaseOrderDetailDTO>
    {
        public POExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Changes the base result in place and returns it. With customRange set to "Supply To",
        /// the tooltip reads "Location to Supply To".
        /// </summary>
        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = base.GetMetaData();
            var metLst = metaData.MetaDataFields;
            var supplyFromMetaDataField =
                metLst.Item<PurchaseOrderDTO>(x => x.SupplyFrom);
            var customRange = "Supply To";
            supplyFromMetaDataField.OverrideRangeName = customRange;
            supplyFromMetaDataField.RangeHeading = customRange;
            supplyFromMetaDataField.Description = customRange;
            supplyFromMetaDataField.Tooltip = "Location to " + customRange;

            return metaData;
        }
    }
}
