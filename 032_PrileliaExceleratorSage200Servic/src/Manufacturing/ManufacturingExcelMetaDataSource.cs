/*
 * Extends the stock spreadsheet metadata with manufacturing and MRP settings for a stock item. The
 * base class defines the stock fields first. This override then appends header-level fields, each
 * read through the stock record's ManufacturingDTO and placed in the inherited Manufacturing
 * group.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Services.Stock;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.Manufacturing
{

    /// <summary>
    /// Manufacturing Excel meta data source
    /// </summary>
    public class ManufacturingExcelMetaDataSource : StockExcelMetadataSource
    {
        /// <summary>
        /// Manufacturing MetaData source
        /// </summary>
        /// <param name="optionsConfigurationService">Options configuation service</param>
        /// <param name="versionFunc">Function to return the version of Excelerator</param>
        public ManufacturingExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) 
            : base(optionsConfigurationService, versionFunc)
        {
        }

        protected override void DefineModuleMetadata(ExcelBasicMetaData metaData)
        {
            // The base call must run first so that the stock fields exist before the manufacturing
            // ones are appended after them.
            base.DefineModuleMetadata(metaData);

            var meta = metaData.MetaDataFields;

            // Each entry maps a property path under StockDto.ManufacturingDTO to a header range in
            // the Manufacturing group; the last argument is the label shown for it, and labels
            // ending in Y/N take yes-or-no answers.
            meta.Add<StockDto>(x => x.ManufacturingDTO.CanCancelWorksOrders, HeadDetailInd.Header, Manufacturing, "Can Cancel Work Orders(Y/N)?");
            meta.Add<StockDto>(x => x.ManufacturingDTO.CanCancelPurchaseOrders, HeadDetailInd.Header, Manufacturing, "Can Cancel Purchase Orders(Y/N)?");
            meta.Add<StockDto>(x => x.ManufacturingDTO.AggregateDays, HeadDetailInd.Header, Manufacturing, "Aggregate Demand (dyas)");
            meta.Add<StockDto>(x => x.ManufacturingDTO.Linked, HeadDetailInd.Header, Manufacturing, "Allow Linked Under MRP(Y/N)?");
            meta.Add<StockDto>(x => x.ManufacturingDTO.RecommendationLocation, HeadDetailInd.Header, Manufacturing, "MRP Recommendation Location");
            meta.Add<StockDto>(x => x.ManufacturingDTO.ReplenishmentLocation, HeadDetailInd.Header, Manufacturing, "MRP Component Replenishment");
            meta.Add<StockDto>(x => x.ManufacturingDTO.WorksOrderBatchMaxQty, HeadDetailInd.Header, Manufacturing, "Max. Batch Size");
            meta.Add<StockDto>(x => x.ManufacturingDTO.ApplyReorderLevelAfterMaximum, HeadDetailInd.Header, Manufacturing, "Reapply Reorder Rule(Y/N)?");
            // The replenishment option, multiple quantity and horizon days are registered as three
            // separate header ranges, and nothing here ties one value to another.
            meta.Add<StockDto>(x => x.ManufacturingDTO.MrpReplenishmentRulesType, HeadDetailInd.Header, Manufacturing, "MRP Replenishment Option");
            meta.Add<StockDto>(x => x.ManufacturingDTO.MrpReplenishmentMultipleValue, HeadDetailInd.Header, Manufacturing, "Multiple Quantity");
            meta.Add<StockDto>(x => x.ManufacturingDTO.ReplenishmentHorizonDays, HeadDetailInd.Header, Manufacturing, "Replenishment Horizon(days)");
        }
    }
}
