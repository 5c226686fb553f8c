/*
 * Root DTO for sales invoices, owning a lazily created SalesInvoiceList that also serves as its
 * Children. Tree code can read and replace the list through either property.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesInvoice
{
    /// <summary>
    /// IsReference makes the data contract serializer keep object identity, writing a shared
    /// instance once and letting cycles round-trip.
    /// </summary>
    [DataContract(IsReference = true)]
    public class SalesInvoiceBaseDTO : LedgerBaseDTO
    {
        public SalesInvoiceBaseDTO()
        { }

        [DataMember]
        [DTOField("SalesInvoices", SpecialProperties.Link)]
        public SalesInvoiceList SalesInvoiceList
        {
            get
            {
                if (_salesInvoiceList == null)
                {
                    _salesInvoiceList = new SalesInvoiceList(this);
                }
                return _salesInvoiceList;
            }
            set
            {
                _salesInvoiceList = value;
                _salesInvoiceList.SetParent(this);
            }
        }
        SalesInvoiceList _salesInvoiceList;

        public override IChildrenList Children
        {
            get { return this.SalesInvoiceList; }
            // The cast fails for any IChildrenList that is not a SalesInvoiceList.
            set { this.SalesInvoiceList = (SalesInvoiceList) value; }
        }
    }
}
