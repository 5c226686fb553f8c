/*
 * A single PL invoice DTO holding two nullable Y/N flags and a PLInvoiceDetailList that serves as
 * its children. The getter creates the detail list on first read with this object passed in. A
 * list assigned through the setter is tied to this invoice by SetParent. Either way, the list
 * reached through PLInvoiceDetailList or Children is linked back to this DTO.
 */
using System;
using System.Collections.Generic;

using System.Runtime.Serialization;

using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class PLInvoiceDTO : LedgerDTO
    {
        #region Definition
        /// <summary>
        /// A null flag means no answer was given, which is kept apart from Y and N.
        /// </summary>
        private bool? _RequireAuthorisation;
        private PLInvoiceDetailList _plInvoiceDTOList;
        private bool? _IsVATAdjustmentDocumentExpected;

        #endregion

        public PLInvoiceDTO()
        {
            // Starting at null lets the PLInvoiceDetailList getter build the list on first read.
            _plInvoiceDTOList = null;
        }

        [DataMember]
        [DTOField("Require authorisation?(Y/N)", 1)]
        public bool? RequireAuthorisation
        {
            get { return _RequireAuthorisation; }
            set { _RequireAuthorisation = value; }
        }
        public override IChildrenList Children
        {
            get
            {
                return this.PLInvoiceDetailList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        [DataMember]
        [DTOField("PL Invoice List", SpecialProperties.AllowSubFormExtraColumns)]
        public PLInvoiceDetailList PLInvoiceDetailList
        {
            get
            {
                if (_plInvoiceDTOList == null)
                {
                    _plInvoiceDTOList = new PLInvoiceDetailList(this);
                }

                return _plInvoiceDTOList;
            }
            // SetParent is called directly on the assigned value, so the value must not be null.
            set
            {
                // The field is stored before SetParent runs, so the getter returns the new list
                // from then on.
                _plInvoiceDTOList = value;
                _plInvoiceDTOList.SetParent(this);
            }
        }

        [DataMember]
        [DTOField("VAT Adjustment Document Expected?(Y/N)")]
        public bool? IsVATAdjustmentDocumentExpected
        {
            get { return _IsVATAdjustmentDocumentExpected; }
            set { _IsVATAdjustmentDocumentExpected = value; }
        }
    }
}
