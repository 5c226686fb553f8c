/*
 * Binds the generic order sheet service to three sales document kinds: sales orders, quotations
 * and returns. Each kind is bound through its own triple of full DTO, item DTO and base DTO. None
 * of the three classes adds members; each only passes its parameters to the base constructor, so
 * their behaviour comes from OrderExceleratorService and the type arguments.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.SalesOrder
{
    public class SalesOrderExceleratorService : OrderExceleratorService<SalesOrderDTO, SalesOrderItemDTO, SalesOrderBaseDTO>
    {
        public SalesOrderExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }

    public class SalesQuotationExceleratorService : OrderExceleratorService<QuotationDTO, QuotationItemDTO, QuotationBaseDTO>
    {
        public SalesQuotationExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }

    public class SalesReturnsExceleratorService : OrderExceleratorService<ReturnDTO, ReturnItemDTO, ReturnBaseDTO>
    {
        public SalesReturnsExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }
}
