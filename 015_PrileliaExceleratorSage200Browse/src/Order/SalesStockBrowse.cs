/*
 * Stock browse for sales order lines that extends the base mapping of sheet ranges to stock fields
 * with the sales nominal account. MergeDictionary combines the base mappings with three extra
 * keys. These keys are full property paths on OrderFreeTextDTO's nominal account: account
 * reference, department and cost centre. Each is paired with the matching sales nominal field of
 * the stock item schema, so those ranges are populated from the item's sales nominal values.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class SalesStockBrowse: NewStockBrowse<OrderStandardItemDTO>
    {
        public SalesStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {

        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
            => MergeDictionary(base.RangesAndFieldsToPopulate, new Dictionary<string, string>()
            {
                { ExUtils.GetFullPropertyName((OrderFreeTextDTO o) => o.NominalAccountDTO.AccountReference), StockItemSchema.SalesNominalCode },
                { ExUtils.GetFullPropertyName((OrderFreeTextDTO o) => o.NominalAccountDTO.Department), StockItemSchema.SalesNominalDepartment },
                { ExUtils.GetFullPropertyName((OrderFreeTextDTO o) => o.NominalAccountDTO.CostCentre), StockItemSchema.SalesNominalCostCentre }
            });
    }
}
