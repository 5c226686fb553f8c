/*
 * Defines two licence services that differ only in the product code strings they report. The first
 * reports separate standard and enterprise codes, and the second reports one code for both.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.PLInvoice.Server
{
    public class PLinvoiceExLicence : LicenceService
    {

        #region Methods

        public PLinvoiceExLicence()
        {

        }


        #endregion

        #region Property

        /// <summary>
        /// Gets the identifier for the licence
        /// </summary>
        public override string ProductCode
        {
            get
            {
                return "ES200PLISTPR";
            }
        }

        public override string EnterpriseProductCode
        {
            get
            {
                return "ES200PLIENPR";
            }
        }

        #endregion
    }


    public class PLInvoiceLicence : LicenceService
    {

        #region Methods

        public PLInvoiceLicence()
        {

        }

        #endregion

        #region Property

        /// <summary>
        /// Gets the identifier for the licence
        /// </summary>
        public override string ProductCode
        {
            get
            {
                return "Sage200PLInvoiceAPI";
            }
        }

        public override string EnterpriseProductCode
        {
          // Returns the same code as ProductCode, so this class does not tell the standard and
          // enterprise editions apart.
          get { return "Sage200PLInvoiceAPI" ; } 
        }

        #endregion
    }
}
