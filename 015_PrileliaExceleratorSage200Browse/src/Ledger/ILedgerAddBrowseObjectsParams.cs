/*
 * Parameters for adding lookup browses to ledger detail rows of type TDetail, on top of the shared
 * base set. Project codes, project items, nominal accounts, tax codes and transaction analysis are
 * bound to TDetail. Departments, cost centres and document types are not.
 */
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    public interface ILedgerAddBrowseObjectsParams<TDetail> : IS200AddBrowseObjectsParams where TDetail : LedgerDetailDTO
    {
        ProjectCodes<TDetail> ProjectCodesBrowse { get; set; }
        ProjectItems<TDetail> ProjectItemsBrowse { get; set; }
        NominalAccountsForNominalAnalysis<TDetail> NominalAccountsBrowse { get; set; }
        TaxCodesBrowseBaseGeneric<TDetail> TaxCodesBrowse { get; set; }
        NL.Departments DepartmentsBrowse { get; set; }
        NL.CostCentres CostCentresBrowse { get; set; }
        TransactionAnalysis<TDetail> TransactionAnalysisBrowse { get; set; }
        DocumentTypesBrowse DocumentTypesBrowse { get; set; }
    }
}
