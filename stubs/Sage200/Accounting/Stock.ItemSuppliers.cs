// Stand-in for the Sage 200 SDK (not the real SDK): what removing a supplier's price list line
// (a stock item supplier) warns about, as the supplier price list server part (075) expects:
// removing the item's last supplier, or else its preferred supplier, goes ahead only once the
// warning is allowed for the line.
using System.Linq;
using Sage.Accounting.Exceptions;

namespace Sage.Accounting.Stock
{
    public partial class StockItemSupplier
    {
        protected internal override void OnDeleting()
        {
            var suppliers = new StockItemSuppliers();
            suppliers.Query.Filters.Add(new ObjectStore.Filter("ItemID", ItemID));
            if (suppliers.Cast<StockItemSupplier>().Count() == 1)
                Application.AllowableWarnings.Raise(this, new DeleteLastSupplierException("The supplier is the last supplier of the item."));
            else if (Preferred)
                Application.AllowableWarnings.Raise(this, new PreferredSupplierDeletedException("The supplier is the preferred supplier of the item."));
            base.OnDeleting();
        }
    }
}
