/*
 * Return header shaped like QuotationDTO, except that its SupplyFrom override carries the field
 * text Return To and its detail lines are ReturnItemDTO entries held in a ReturnItemList.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class ReturnDTO : SalesOrderDTOBase
    {
        private string _SupplyFrom;
        private ReturnItemList _invoiceItemList;

        public ReturnDTO() : base(){ }


        /// <summary>
        /// Overrides the base SupplyFrom, so the value is held in this class's own field.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Return To", 20)]
        public override string SupplyFrom
        {
            get { return _SupplyFrom; }
            set { _SupplyFrom = value; }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Return Detail Lines", SpecialProperties.IsListProperty)]
        public ReturnItemList ReturnItemList
        {
            get {
                // The list is created with this return as parent on first read, so Children never
                // yields null.
                if (_invoiceItemList == null)
                { _invoiceItemList = new ReturnItemList(this); }
                return _invoiceItemList;
            }
            set { 
                _invoiceItemList = value;
                // Assigning a list re-parents it to this return.
                _invoiceItemList.SetParent(this);
            }
        }

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                return  ReturnItemList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
    }
}
