/*
 * Licence service for the payments module that supplies a standard product code to the base
 * licence service and an empty enterprise product code; its constructor adds nothing beyond the
 * base constructor.
 */
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBPaymentsLicence : LicenceService
    {
        public override string ProductCode => "ES200CBRSTPR";

        public CBPaymentsLicence()
        {
            
        }

        public override string EnterpriseProductCode
        {
            get
            {
                return string.Empty;
            }
        }
    }
}
