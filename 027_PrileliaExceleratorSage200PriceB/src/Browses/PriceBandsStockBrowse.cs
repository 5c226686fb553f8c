using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// Stock items through the stock browse services, picked by code; the price band download
    /// wizard uses it to choose the items to download.
    /// </summary>
    public class PriceBandsStockBrowse : BrowseMetadataFeedBased, IPriceBandsStockBrowse
    {
        public PriceBandsStockBrowse(ISTBrowseServiceParams stParams)
            : base(stParams.STBrowseServices.StockByFieldsAsObjects, stParams.STBrowseServices.GetStockMetadata, stParams, "PriceBandsStockBrowse")
        {
            Caption = "Stock Items";
        }

        protected override bool DefaultMultiSelection => true;

        protected override List<string> MandatoryFields => new List<string> { StockItemSchema.Code };
    }
}
