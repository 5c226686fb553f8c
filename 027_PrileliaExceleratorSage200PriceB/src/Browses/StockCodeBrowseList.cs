/*
 * Reuses StockCodeBrowse's settings file, data fetch and default columns. Only the field map
 * changes, so the same three browse columns fill PriceBandsDetailDTO properties instead of
 * PriceBandsBaseDTO ones.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    public class StockCodeBrowseList : StockCodeBrowse, IStockCodeBrowseList
    {
        public StockCodeBrowseList(ISTBrowseServiceParams stParams) : base(stParams)
        {
        }
        /// <summary>
        /// These are the parent's Code, Name and SalesPrice columns; only the DTO type in the
        /// property paths differs, so the keys name PriceBandsDetailDTO members.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                return new Dictionary<string, string>
                {
                    { ExUtils.GetFullPropertyName<PriceBandsDetailDTO>(x => x.StockItemCode), "Code" },
                    { ExUtils.GetFullPropertyName<PriceBandsDetailDTO>(x => x.StockItemDescription), "Name" },
                    { ExUtils.GetFullPropertyName<PriceBandsDetailDTO>(x => x.StandardPrice), "SalesPrice" },
                };
            }
        }
    }
}
