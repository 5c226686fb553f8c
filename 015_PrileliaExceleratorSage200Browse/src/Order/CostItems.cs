/*
 * Project items browse for order detail lines. It passes the project type string and the
 * expression choosing the detail property straight to the base, along with a fixed settings file
 * name.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;


namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class CostItems<TDetail> : ProjectItems<TDetail> where TDetail : OrderStandardItemDTO
    {
        /// <summary>
        /// Used as the settings file name for every instance, whatever project type is passed.
        /// </summary>
        const string UseSettingsFileName = "SOPCostProjectItems";

        public CostItems(IBrowseServiceParams orderBrowseAggregate, string PCType, Expression<Func<TDetail, object>> projAccExpression) : base(orderBrowseAggregate, PCType, UseSettingsFileName, projAccExpression)
        {
        }
    }
}
