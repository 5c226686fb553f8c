/*
 * Invoice header that adds a document type and owns an InvoiceItemList of detail lines, exposed
 * both by name and through Children.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.DTO.Base.Attributes;


namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class InvoiceDTO : SalesOrderDTOBase 
    {
        private string _DocumentType;
        private InvoiceItemList _invoiceItemList;

        public InvoiceDTO()
            : base()
        {
        }

        /// <summary>
        /// Free text; the field text names Invoice as the default, but nothing here sets that
        /// value, so it stays null until assigned.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Document Type: Invoice(Default) or Credit Note")]
        public string DocumentType
        {
            get { return _DocumentType; }
            set { _DocumentType = value; }
        }
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Invoice Detail Lines", SpecialProperties.IsListProperty)]
        public InvoiceItemList InvoiceItemList
        {
            get {
                // Creates the line list with this invoice as parent on first read, so Children
                // never returns null and repeated reads share one list.
                if (_invoiceItemList == null)
            { _invoiceItemList = new InvoiceItemList(this); }
                return _invoiceItemList;
            }
            set { 
                _invoiceItemList = value;
                // Re-parents an assigned list so that it records this invoice as its owner.
                _invoiceItemList.SetParent(this);
            }
        }

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                return InvoiceItemList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

    }
}
