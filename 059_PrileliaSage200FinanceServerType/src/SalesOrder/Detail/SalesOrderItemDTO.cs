/*
 * Base sales order line type that adds fulfilment text, a quantity to allocate and two flags to
 * OrderStandardItemDTO. It is the parent type of the invoice, quotation and return line types.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class SalesOrderItemDTO : OrderStandardItemDTO
    {
        public SalesOrderItemDTO()
            : base()
        {

        }
     
        /// <summary>
        /// Free text with a named Length of 25; no values are checked here.
        /// </summary>
        private string _Fulfilment;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Fulfilment", Length = 25)]
        public string Fulfilment
        {
            get { return _Fulfilment; }
            set { _Fulfilment = value; }
        }

        /// <summary>
        /// Nullable decimal, so a line with no quantity to allocate can send null instead of 0.
        /// </summary>
        private decimal? _AllocatedQuantity;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Quantity to Allocate")]
        public decimal? AllocatedQuantity
        {
            get { return _AllocatedQuantity; }
            set { _AllocatedQuantity = value; }
        }

        /// <summary>
        /// Non-nullable, so it serializes as false unless it is set.
        /// </summary>
        private bool _IsAdditionalLine;
        [System.Runtime.Serialization.DataMember()]
        public bool IsAdditionalLine
        {
            get
            {
                return _IsAdditionalLine;
            }
            set
            {
                _IsAdditionalLine = value;
            }
        }

        /// <summary>
        /// Has no DataMember attribute, so this flag is not serialized and stays false on any copy
        /// produced by deserialization.
        /// </summary>
        private bool _GeneratePOForThisLine;
        public bool GeneratePOForThisLine
        {
            get
            {
                return _GeneratePOForThisLine;
            }
            set
            {
                _GeneratePOForThisLine = value;
            }
        }

    }
}
