/*
 * Lists the lines held by the given invoice for selection, with several lines pickable at once and
 * picked lines dropped from the list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Invoicing.View;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Invoicing.Browses
{
    /// <summary>
    /// The lines of one invoice or credit note, to pick those to delete; at least one line must
    /// stay (InvoiceDetailBrowseVM).
    /// </summary>
    public class InvoiceDetailsBrowse : OrderDetailsBrowse<InvoiceItemDTO>
    {
        /// <summary>
        /// The invoice passed in is what Order holds, and GetSourceData casts it back to
        /// InvoiceDTO.
        /// </summary>
        public InvoiceDetailsBrowse(INewBrowseParams newBrowseParams, InvoiceDTO order) : base(newBrowseParams, order)
        {
        }

        protected override bool DefaultMultiSelection => true;

        protected override bool RemoveOnSelected => true;

        protected override BasicBrowseViewModel ViewModelFactory() => new InvoiceDetailBrowseVM<InvoiceItemDTO>(Order, this, EventPublisher);

        /// <summary>
        /// This reads the invoice already in memory, not the server. Task.Run only fits the
        /// asynchronous signature the base expects.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
            args => Task.Run(() => ((InvoiceDTO)Order).Children.Cast<object>().ToList());
    }
}
