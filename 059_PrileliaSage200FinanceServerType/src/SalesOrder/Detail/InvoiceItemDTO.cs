/*
 * Detail line type for invoices; it adds nothing to SalesOrderItemDTO beyond its own data contract
 * type name.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class InvoiceItemDTO : SalesOrderItemDTO
    {
        public InvoiceItemDTO()
            : base()
        {
        }
    }
}
