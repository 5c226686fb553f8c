/*
 * Project item browse for order revenue lines. It passes the project-costing type, the settings
 * file name and the expression that picks TDetail's project field straight to ProjectItems, and
 * adds no behaviour of its own.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class RevenueItems<TDetail> : ProjectItems<TDetail> where TDetail: OrderStandardItemDTO
    {
        private const string UseSettingsFileName = "SOPCostProjectItems";

        public RevenueItems(IBrowseServiceParams orderBrowseAggregate, string PCType, string settingsFileName, Expression<Func<TDetail, object>> projAccExpression) : base(orderBrowseAggregate, PCType, settingsFileName, projAccExpression)
        {
        }
    }
}
