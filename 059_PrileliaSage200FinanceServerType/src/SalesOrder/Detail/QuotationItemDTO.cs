/*
 * Detail line type for quotations; it inherits every field from SalesOrderItemDTO and only gives
 * the contract its own type name.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class QuotationItemDTO : SalesOrderItemDTO
    {
        public QuotationItemDTO()
            : base()
        {
        }
      
    }
}
