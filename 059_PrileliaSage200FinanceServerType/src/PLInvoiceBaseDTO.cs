/*
 * Holds the PLInvoiceList that serves as the child collection of a ledger DTO. The getter creates
 * the list on first read and passes this object to its constructor. Children returns the same
 * instance.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System;
using System.Runtime.Serialization;


namespace Prilelia.Sage200.Finance.Server.Types
{
    public class PLInvoiceBaseDTO : LedgerBaseDTO
    {
        #region Definition
        private PLInvoiceList _plInvoiceList;
        #endregion

        public PLInvoiceBaseDTO() { }

        [DataMember]
        [DTOField("PLInvoices", SpecialProperties.AllowSubFormExtraColumns)]
        public PLInvoiceList PLInvoiceList
        {
            get
            {
                // The list is built on first read, so this getter never returns null, and because
                // there is no setter every list it returns was built around this DTO.
                if (_plInvoiceList == null)
                {

                    _plInvoiceList = new PLInvoiceList(this);
                }
                return _plInvoiceList;
            }
        }

        /// <summary>
        /// Reading Children goes through PLInvoiceList, so it also creates the list if it is
        /// missing.
        /// </summary>
        public override IChildrenList Children
        {
            get
            {
                return this.PLInvoiceList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
    }
}
