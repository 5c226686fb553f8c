using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.Invoicing
{
    /// <summary>
    ///  The invoice service class that handles the interaction between the Excelerator and the spreadsheet.
    /// </summary>
    public class InvoicingExceleratorService : OrderExceleratorService<InvoiceDTO, InvoiceItemDTO, InvoiceBaseDTO>
    {
        /// <summary>
        /// The default contructor.
        /// </summary>
        /// <param name="servicesBaseParams"> </param>
        public InvoicingExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }
}
