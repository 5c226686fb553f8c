#region using directives

using System.Collections.Generic;

using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

#endregion

namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Browse
{
    /// <summary>
    /// The New Browse Window containing stock items to choose from
    /// </summary>
    public class SupplierPriceListStockBrowse : NewStockBrowse
    {
        /// <summary>
        /// Lists the stock items; the same call fetches the rows picked.
        /// </summary>
        public SupplierPriceListStockBrowse(ISTBrowseServiceParams stBrowseServiceParams, string settingsFileName)
            : base(stBrowseServiceParams.STBrowseServices.StockByFieldsAsObjects, stBrowseServiceParams.STBrowseServices.GetStockMetadata,
                stBrowseServiceParams.STBrowseServices.StockByFieldsAsObjects, stBrowseServiceParams, settingsFileName)
        {
        }

        #region Read-only Properties

        /// <summary>
        /// These Ranges and Fields will be populated automatically when the Browse window is used.
        /// The Range name is the key, the field name is the value.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new Dictionary<string, string>
{
    {
        ExUtils.GetFullPropertyName((StockItemSupplierDTO x) => x.StockItemCode),
        StockItemSchema.Code
    },
    {
        ExUtils.GetFullPropertyName((StockItemSupplierDTO x) => x.StockName), StockItemSchema.Name
    }
};

        #endregion
    }
}
