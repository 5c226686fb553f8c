/*
 * Gives the inherited trader options service the fixed application name used for supplier options.
 */
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class SupplierOptionsService : TraderOptionsService
    {
        protected override string ApplicationName
        {
            get { return "Sage200SupplierExcelerator"; }
        }
    }
}
