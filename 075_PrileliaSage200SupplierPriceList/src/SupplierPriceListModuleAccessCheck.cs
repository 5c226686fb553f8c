using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// A supplier's price list lines belong to the stock items, so the stock item forms decide:
    /// amending items allows changing and deleting lines, the stock list allows viewing them.
    /// </summary>
    public class SupplierPriceListModuleAccessCheck : ModuleAccessCheckBase
    {
        public SupplierPriceListModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.AmendItemDetailsForm");
        }

        public override bool CanDelete()
        {
            return CanAmend();
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.StockControlDesktopListForm");
        }
    }
}
