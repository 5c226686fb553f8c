using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// Project item picker for order lines of the given order type ("SOP", "POP"): the items of
    /// the project code on the line's row, written to its project accounting ranges.
    /// </summary>
    public class OrderProjectItemsBrowse<TDetail> : ProjectItems<TDetail> where TDetail : OrderStandardItemDTO
    {
        public OrderProjectItemsBrowse(IBrowseServiceParams browseServiceParams, string settingsFileName = "", string orderTypeCode = "SOP")
            : base(browseServiceParams, orderTypeCode,
                string.IsNullOrEmpty(settingsFileName) ? orderTypeCode + "ProjectItems" : settingsFileName, x => x.ProjectAccountingDTO)
        {
        }
    }
}
