/*
 * Quotation header that overrides SupplyFrom with its own backing field and owns a
 * QuotationItemList of detail lines, exposed through Children.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.DTO.Base.Attributes;


namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class QuotationDTO : SalesOrderDTOBase
    {
        private string _SupplyFrom;
        private QuotationItemList _quotationItemList;

        public QuotationDTO()
            : base()
        {
        }

        /// <summary>
        /// Overrides the base SupplyFrom, so reads and writes go to this class's own _SupplyFrom
        /// field.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Supply From", 20)]
        public override string SupplyFrom
        {
            get { return _SupplyFrom; }
            set { _SupplyFrom = value; }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Quotations Detail Lines", SpecialProperties.IsListProperty)]
        public QuotationItemList QuotationItemList
        {
            get {
                // Built lazily with this quotation as parent; later reads return the same
                // instance.
                if (_quotationItemList == null)
            { _quotationItemList = new QuotationItemList(this); }
                return _quotationItemList;
            }
            set { 
                _quotationItemList = value;
                // An assigned list is re-parented to this quotation, so the list and its owner
                // point at each other.
                _quotationItemList.SetParent(this);
            }
        }

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                return  QuotationItemList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
    }
}
