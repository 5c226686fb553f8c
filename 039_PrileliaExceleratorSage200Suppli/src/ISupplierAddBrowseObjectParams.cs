using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Suppliers.Browses;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    /// <summary>
    /// The supplier lookup browses, on top of the trader, master and Sage 200 browse parameters for
    /// SupplierDTO.
    /// </summary>
    public interface ISupplierAddBrowseObjectParams :
        ITraderAddBrowseObjectsParams<SupplierDTO>,
        IMasterAddBrowseObjectsParams<SupplierDTO>,
        IS200AddBrowseObjectsParams
    {
        PaymentGroups PaymentGroupsBrowse { get; set; }

        FactorHouses FactorHousesBrowse { get; set; }
    }
}
