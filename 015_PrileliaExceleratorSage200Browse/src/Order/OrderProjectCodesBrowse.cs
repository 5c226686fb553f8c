using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// Project code picker for order lines of the given order type ("SOP", "POP"): the code and
    /// title go into the project accounting ranges the expression names.
    /// </summary>
    public class OrderProjectCodesBrowse<TDetail, THeader> : ProjectCodesBrowseBase<TDetail>
        where TDetail : OrderStandardItemDTO where THeader : OrderDTO
    {
        public OrderProjectCodesBrowse(IBrowseServiceParams browseServiceParams, string orderTypeCode,
            Expression<Func<TDetail, object>> projAccExpression)
            : base(browseServiceParams, orderTypeCode + "ProjectCodes", projAccExpression)
        {
        }
    }
}
