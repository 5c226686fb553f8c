/*
 * Gives the base ledger allocation print its default report path and the primary-range value of
 * every allocation line loaded from the sheet.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation
{
    /// <summary>
    /// Prints the transactions report for the suppliers of the allocation lines on the sheet.
    /// </summary>
    public class PurchaseLedgerAllocationItemPrint : LedgerAllocation.LedgerAllocationItemPrint<PurchaseAllocationDTO>
    {
        public PurchaseLedgerAllocationItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ILedgerAllocationAPI ledgerAllocationAPI)
            : base(layoutItemPrintParams, ledgerAllocationAPI)
        {
        }

        protected override string DefaultLayout => @"purchase\Purchase Ledger Transactions Report.report";

        protected override List<string> GetAllValuesOnSheet()
        {
            var items = ExceleratorServicesBase.LoadSheet() as MainBusinessDTO;

            // Returns null when the sheet does not load as a MainBusinessDTO. Otherwise the child
            // lines of every bank allocation are flattened into one list, so two banks with 3 and
            // 2 lines give 5 values. A child of any other type throws InvalidCastException.
            return items?.Children.Cast<PurchaseBankAllocationDTO>()
                .SelectMany(x => x.Children.Cast<PurchaseAllocationDTO>())
                .Select(x => PrimaryRange.Compile().Invoke(x).ToString())
                .ToList();
        }
    }
}
