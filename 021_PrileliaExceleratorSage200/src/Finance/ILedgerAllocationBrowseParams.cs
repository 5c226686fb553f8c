/*
 * Declares the browse objects a ledger allocation screen must supply on top of the general
 * add-browse parameters. Each browse is a read-write property typed by the bank, header or detail
 * type that a concrete ledger fixes, so one screen can serve more than one ledger.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.CashAllocation;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses.LedgerAllocation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public interface ILedgerAllocationBrowseParams<TBank, THeader, TDetail> : IS200AddBrowseObjectsParams
        where TBank : BankAllocationBaseDTO
        where THeader : TraderAllocationDTO
        where TDetail : AllocationDetailDTO

    {
        /// <summary>
        /// The namespace prefix selects the ledger-allocation version of the nominal accounts
        /// browse, which is typed on the allocation header.
        /// </summary>
        Browses.LedgerAllocation.NominalAccounts<THeader> NominalAccountsBrowse { get; set; }

        Departments<THeader> DepartmentsBrowse { get; set; }

        CostCentres<THeader> CostCentresBrowse { get; set; }

        /// <summary>
        /// This browse is typed on LedgerDetailDTO, not on TDetail.
        /// </summary>
        TransactionAnalysis<LedgerDetailDTO> TransactionAnalysisBrowse { get; set; }

        Banks<TBank> BanksBrowse { get; set; }

        Currencies<THeader> CurrenciesBrowse { get; set; }
    }
}
