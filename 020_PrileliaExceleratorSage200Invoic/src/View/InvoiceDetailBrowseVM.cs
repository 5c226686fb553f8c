/*
 * View model for an order's detail browse that blocks OK while its validation statuses fail.
 * Whenever SourceData changes, the callback records a failing "all_selected" status if the
 * collection is empty, and clears it otherwise. If SourceData is null, the condition is false, so
 * the status is cleared.
 */
using System.Collections.Generic;
using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Wpf.Core;
using System.ComponentModel;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.Invoicing.View
{
    public class InvoiceDetailBrowseVM<TDetail> :
        OrderDetailsBrowseVM<TDetail>
        where TDetail : OrderDetailBaseDTO
    {
        public InvoiceDetailBrowseVM(OrderDTO orderDTO, IBrowseService browseService, IEventPublisher eventPublisher)
            : base(orderDTO, browseService, eventPublisher)
        {
            PropertyChangedSubscription
                .Create(this, nameof(SourceData), Callback);
        }

        /// <summary>
        /// OK needs both the base rules and a valid state, so the "all_selected" failure disables
        /// it.
        /// </summary>
        protected override bool AllowOK()
        {
            return base.AllowOK() && IsValid;
        }
        private void Callback(object sender, PropertyChangedEventArgs e)
        {

            if (SourceData?.Count == 0)
            {
                AdjustStatusList("all_selected", new List<ValidationResult> { new ValidationResult(false, "You cannot select all the lines to delete.")});
            }
            else
                AdjustStatusList("all_selected", null);
        }
    }
}
