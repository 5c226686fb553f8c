using Prilelia.Excelerator.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    /// <summary>
    /// The price list module's item print. S200ExceleratorBase asks every module for one; this
    /// module has no print (its Excelerator offers none and its server prints nothing), so there
    /// is nothing to print.
    /// </summary>
    public class SupplierPriceListItemPrint : IItemPrint
    {
        public void PrintItems()
        {
        }
    }
}
