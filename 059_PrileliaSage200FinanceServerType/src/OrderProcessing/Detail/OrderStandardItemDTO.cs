using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    /// <summary>
    /// Stock item order line, the line class of sales and purchase orders: the additional charge
    /// line's code and prices plus the warehouse and the line totals. Its LineType says
    /// which kind of line it holds.
    /// </summary>
    [DataContract]
    public abstract class OrderStandardItemDTO : OrderAdditionalChargeDTO
    {
        private SupplierProjectAccountingDTO _supplierProjectAccountingDTO;

        protected OrderStandardItemDTO() : base()
        {
        }

        [DataMember]
        [DTOField("Warehouse")]
        public string Warehouse { get; set; }

        /// <summary>
        /// Server side only: the warehouse item the line is taken from.
        /// </summary>
        [IgnoreDataMember]
        public object WarehouseItem { get; set; }

        [DataMember]
        [DTOField("Unit Weight", SpecialProperties.Calculated)]
        public decimal? SellingUnitWeight { get; set; }

        [DataMember]
        [DTOField("Line Net Value", SpecialProperties.Calculated)]
        public decimal? LineNet { get; set; }

        [DataMember]
        [DTOField("Line Tax Value", SpecialProperties.Calculated)]
        public decimal? LineTaxValue { get; set; }

        [DataMember]
        [DTOField("Line Gross Value", SpecialProperties.Calculated)]
        public decimal? LineGross { get; set; }

        [DataMember]
        [DTOField("Despatched/Received Quantity", SpecialProperties.Calculated)]
        public decimal? DespatchReceiptQuantity { get; set; }

        [DataMember]
        [DTOField("Invoiced/Credited Quantity", SpecialProperties.Calculated)]
        public decimal? InvoiceCreditQuantity { get; set; }

        [DataMember]
        [DTOField("Line Complete?", SpecialProperties.Calculated)]
        public bool? Complete { get; set; }

        /// <summary>
        /// The code of a stock item or charge line, else the description of a text line.
        /// </summary>
        public string CodeOrDescription
        {
            get { return string.IsNullOrWhiteSpace(Code) ? ItemDescription : Code; }
        }

        /// <summary>
        /// Never null on read: the project analysis of the purchase order generated for the line.
        /// </summary>
        [DataMember]
        [DTOField("Supplier Project Accounting", SpecialProperties.Internal)]
        public SupplierProjectAccountingDTO SupplierProjectAccountingDTO
        {
            get
            {
                if (_supplierProjectAccountingDTO == null)
                {
                    _supplierProjectAccountingDTO = new SupplierProjectAccountingDTO();
                }
                return _supplierProjectAccountingDTO;
            }
            set { _supplierProjectAccountingDTO = value; }
        }
    }
}
