/*
 * Builds sales quotation metadata on the SOP base source. It adds opportunity fields through an
 * injected helper, relabels SupplyFrom and empties the type-name map. Three hooks are overridden
 * with empty bodies, so payment, sales order lookup and order status ranges are left out.
 */
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System;

namespace Prilelia.Excelerator.Sage200.Services.SalesOrder
{
    public class SalesQuotationExcelMetadataSource : SOPExcelMetadataSourceBase<QuotationBaseDTO, QuotationDTO,
        QuotationItemDTO>
    {
        /// <summary>
        /// Set once in the constructor. It must not be null, because GetMetaData calls it
        /// unconditionally.
        /// </summary>
        protected IOpportunityMetaData OpportunityMetaData { get; }

        public SalesQuotationExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService,
            Func<int> versionFunc, IOpportunityMetaData opMetaData)
            : base(optionsConfigurationService, versionFunc)
        {
            this.OpportunityMetaData = opMetaData;
        }

        protected override string HeaderDescriptionPreFix { get; } = "Quotation";

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = base.GetMetaData();

            // Attaches the opportunity fields to the inherited OrderHeader group of the metadata
            // just built.
            this.OpportunityMetaData.AddOpportunityMetaData(metaData, OrderHeader);

            var metLst = metaData.MetaDataFields;
            var supplyFromMetaDataField =
                metLst.Item<QuotationDTO>(x => x.SupplyFrom);
            // The tooltip becomes "Location to Supply From".
            var customRange = "Supply From";
            supplyFromMetaDataField.OverrideRangeName = customRange;
            supplyFromMetaDataField.RangeHeading = customRange;
            supplyFromMetaDataField.Description = customRange;
            supplyFromMetaDataField.Tooltip = "Location to " + customRange;

            // Cleared after all field changes, so the returned metadata carries an empty type-name
            // map.
            metaData.TypeNameMap.Clear();

            return metaData;
        }

        protected override void AddPaymentsRanges(ExcelBasicMetaData metaData)
        {
            //No payments to add to quotations
        }

        protected override void AddSalesOrderRanges(ExcelBasicMetaDataList metaData)
        {
            //No sales order lookup to add to Quotations.
        }

        protected override void AddOrderStatusRanges(ExcelBasicMetaData metaData)
        {
            //No status to add to Quotations.
        }
    }
}
