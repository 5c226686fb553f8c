/*
 * Parameters for adding lookup browses to a trader record of type T, combining the master-record
 * parameters with the shared base set. The departments, nominal accounts and payment terms basis
 * browses are typed by T; the rest are not. Every member shown here can be read and set.
 */
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public interface ITraderAddBrowseObjectsParams<T> : IMasterAddBrowseObjectsParams<T>, IS200AddBrowseObjectsParams where T : TraderDTO
    {
        Trader.AccountTypes AccountTypesBrowse { get; set; }
        NL.CostCentres CostCentresBrowse { get; set; }
        CountryCodes CountryCodesBrowse { get; set; }
        CreditBureaus CreditBureausBrowse { get; set; }
        CreditPositions CreditPositionsBrowse { get; set; }
        Currencies CurrenciesBrowse { get; set; }
        Trader.Departments<T> DepartmentsBrowse { get; set; }
        Trader.NominalAccounts<T> NominalAccountsBrowse { get; set; }
        OrderPriorities OrderPrioritiesBrowse { get; set; }
        Roles RolesBrowse { get; set; }
        Salutations SalutationsBrowse { get; set; }
        TaxCodesBrowseBase TaxCodesBrowse { get; set; }
        Trader.AnalysisCodesBrowse AnalysisCodesBrowse { get; set; }
        PaymentTermsBasis<T> PaymentTermsBasisBrowse { get; set; }
        ActiveStatus ActiveStatusBrowse { get; set; }
    }
}
