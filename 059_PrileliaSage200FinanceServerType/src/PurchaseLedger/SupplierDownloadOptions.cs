
/*
 * Supplier download options built on the trader defaults; IncludeExtra appends the inherited Extra
 * group to Groups.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
{
    public class SupplierDownloadOptions : TraderDownloadOptions
    {
        public SupplierDownloadOptions() : base()
        {}

        public void IncludeExtra()
        {
            Groups.Add(Extra);
        }
    }
}
