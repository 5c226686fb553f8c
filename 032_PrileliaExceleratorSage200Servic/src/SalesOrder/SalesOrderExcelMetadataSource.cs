/*
 * Extends the shared sales order metadata for sales order sheets. It starts from the metadata
 * built by the base class and adds order status ranges only when the version delegate returns 19
 * or more. It then appends three detail fields that are download only and relabels the SupplyFrom
 * field. GetMetaData rebuilds all of this on each call, so the version delegate is read again
 * every time.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System;

namespace Prilelia.Excelerator.Sage200.Services.SalesOrder
{
    public class SalesOrderExcelMetadataSource : SOPExcelMetadataSourceBase<SalesOrderBaseDTO, SalesOrderDTO, SalesOrderItemDTO>
    {
        public SalesOrderExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base(optionsConfigurationService, versionFunc) { }

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = base.GetMetaData();

            if (_versionFunc() >= 19)
            {
                AddOrderStatusRanges(metaData);
            }

            var mdf = metaData.MetaDataFields;

            mdf.Add<SalesOrderItemDTO>(d => d.DespatchReceiptQuantity, _headerDetail, OrderHeaderDetail).IsDownloadOnly();
            mdf.Add<SalesOrderItemDTO>(d => d.InvoiceCreditQuantity, _headerDetail, OrderHeaderDetail).IsDownloadOnly();
            mdf.Add<SalesOrderItemDTO>(d => d.Complete, _headerDetail, OrderHeaderDetail).IsDownloadOnly();

            var supplyFrom = mdf.Item<SalesOrderDTO>(x => x.SupplyFrom);
            // The chained assignment gives the range name, heading and description the same text,
            // and the tooltip below reads Description, so the tooltip becomes "Location to Supply
            // From".
            supplyFrom.OverrideRangeName = supplyFrom.RangeHeading = supplyFrom.Description = "Supply From";
            supplyFrom.Tooltip = $"Location to {supplyFrom.Description}";

            return metaData;
        }
    }
}
