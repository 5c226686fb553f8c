namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    /// <summary>
    /// Keeps the price list options under their own application name.
    /// </summary>
    public class SupplierPriceListOptionsService : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200SupplierPriceListExcelerator";
    }
}
