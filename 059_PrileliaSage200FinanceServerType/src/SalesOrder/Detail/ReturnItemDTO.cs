/*
 * Return line that extends SalesOrderItemDTO with four DisplayOnly fields describing a sales order
 * line: quantity, price, order number and original line number. All four are serialized along with
 * the inherited fields.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ReturnItemDTO : SalesOrderItemDTO
    {
        public ReturnItemDTO()
            : base()
        {

        }

        /// <summary>
        /// Quantity is a nullable double while price is a nullable decimal, so each can be null
        /// independently of the other.
        /// </summary>
        private double? _ReturnsSalesOrderQty;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Order Line Quantity", SpecialProperties = SpecialProperties.DisplayOnly)]
        public double? ReturnsSalesOrderQty
        {
            get { return _ReturnsSalesOrderQty; }
            set { _ReturnsSalesOrderQty = value; }
        }

        private decimal? _ReturnsSalesOrderPrice;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Order Line Price", SpecialProperties = SpecialProperties.DisplayOnly)]
        public decimal? ReturnsSalesOrderPrice
        {
            get { return _ReturnsSalesOrderPrice; }
            set { _ReturnsSalesOrderPrice = value; }
        }

        /// <summary>
        /// The only field in this class that sets a named Length, here 30.
        /// </summary>
        private string _ReturnsSalesOrderNo;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Order Number", Length = 30, SpecialProperties = SpecialProperties.DisplayOnly)]
        public string ReturnsSalesOrderNo
        {
            get { return _ReturnsSalesOrderNo; }
            set { _ReturnsSalesOrderNo = value; }
        }

        /// <summary>
        /// A non-nullable int, so an unset value serializes as 0 rather than null.
        /// </summary>
        private int _OriginalLineNumber;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Original order line number", SpecialProperties = SpecialProperties.DisplayOnly)]
        public int OriginalLineNumber
        {
            get { return _OriginalLineNumber; }
            set { _OriginalLineNumber = value; }
        }
    }
}
