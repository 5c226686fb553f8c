/*
 * Sets up a price-band stock-item browse on top of PriceBandsStockBrowse. It gives the browse its
 * own settings file, runs the inherited data fetch through Task.Run, sets Code, Name and
 * SalesPrice as the default columns, and maps those columns to PriceBandsBaseDTO properties.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    public class StockCodeBrowse : PriceBandsStockBrowse, IStockCodeBrowse
    {
        public StockCodeBrowse(ISTBrowseServiceParams stParams) : base(stParams)
        {
        }

        /// <summary>
        /// StockCodeBrowseList does not override this, so it shares this settings file.
        /// </summary>
        protected override string SettingsFileName => "PriceBandsStockCodeBrowseSettings.xml";

        /// <summary>
        /// Task.Run moves the inherited GetDataFunc call onto a thread-pool thread.
        /// </summary>
        protected override System.Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc => (BrowseGetDataArgs getDataArgs)
            => Task.Run(() => this.GetDataFunc(getDataArgs));

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<Prilelia.DTO.Base.MetaData.BrowseMetadata> allFields)
        {
            // The values set column order: Code is 1, Name is 2, SalesPrice is 3.
            var defaultPropertyToOrderDictionary = new Dictionary<string, int>()
            {
                { StockItemSchema.Code, 1 },
                { StockItemSchema.Name, 2 },
                { StockItemSchema.SalesPrice, 3 }
            };

            return base.SetDefaultFieldsToList(allFields, defaultPropertyToOrderDictionary);
        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                // Each key is a full PriceBandsBaseDTO property path and each value is the browse
                // column that fills it; the dictionary is rebuilt on every get.
                return new Dictionary<string, string>
                {
                    { ExUtils.GetFullPropertyName<PriceBandsBaseDTO>(x => x.StockItemCode), "Code" },
                    { ExUtils.GetFullPropertyName<PriceBandsBaseDTO>(x => x.StockItemDescription), "Name" },
                    { ExUtils.GetFullPropertyName<PriceBandsBaseDTO>(x => x.StandardPrice), "SalesPrice" },
                };
            }
        }
    }
}
