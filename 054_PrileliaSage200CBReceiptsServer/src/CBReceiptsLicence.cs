/*
 * Licence service for the receipts module that supplies a standard product code to the base
 * licence service and an empty enterprise product code; its constructor adds nothing beyond the
 * base constructor. The standard code is the same string used by the payments and extended
 * receipts licences.
 */
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.CBReceipts.Server.Validation.Detail;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using static Sage.Accounting.Application;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptsLicence : LicenceService
    {
        public CBReceiptsLicence()
        {
            
        }
        public override string ProductCode => "ES200CBRSTPR";

        public override string EnterpriseProductCode
        {
            get
            {
                return string.Empty;
            }
        }
    }
}
