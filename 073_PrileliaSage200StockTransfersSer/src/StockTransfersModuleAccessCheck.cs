/*
 * Grants add, amend, enquire and browse rights on the single authorisation key for the transfer
 * stock form. A user who has that key can do all four, and one who lacks it can do none.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.StockTransfers.Server
{
    public class StockTransfersModuleAccessCheck : ModuleAccessCheckBase
    {
        public StockTransfersModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.TransferStockForm");
        }

        /// <summary>
        /// The API server calls this check before every save and validate.
        /// </summary>
        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.TransferStockForm");
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.TransferStockForm");
        }

        public override bool CanBrowse()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.TransferStockForm");
        }
    }
}
