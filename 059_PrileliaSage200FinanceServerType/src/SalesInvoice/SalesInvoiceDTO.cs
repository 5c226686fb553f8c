/*
 * Sales invoice DTO whose children are its tax and nominal analysis lines. They are held in a
 * SalesInvoiceDetailList that is created on first read and re-parented on assignment.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesInvoice
{
    [DataContract]
    public class SalesInvoiceDTO : LedgerDTO
    {
        public SalesInvoiceDTO()
        {
            // Leaves the list unallocated, so the first read of SalesInvoiceDetailList builds it
            // with this invoice as parent.
            _taxAndNominalAnalysisDTOList = null;
        }

        public override IChildrenList Children
        {
            get { return SalesInvoiceDetailList; }
            set { throw new System.NotImplementedException(); }
        }

        [DataMember]
        [DTOField("Tax and Nominal Analysis List", SpecialProperties.Link)]
        public SalesInvoiceDetailList SalesInvoiceDetailList
        {
            get
            {
                if (_taxAndNominalAnalysisDTOList == null)
                {
                    _taxAndNominalAnalysisDTOList = new SalesInvoiceDetailList(this);
                }
                return _taxAndNominalAnalysisDTOList;
            }
            // A null value fails here because SetParent is called on it immediately.
            set
            {
                _taxAndNominalAnalysisDTOList = value;
                _taxAndNominalAnalysisDTOList.SetParent(this);
            }
        }
        private SalesInvoiceDetailList _taxAndNominalAnalysisDTOList;
    }
}
