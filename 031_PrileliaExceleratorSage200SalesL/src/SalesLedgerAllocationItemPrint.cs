/*
 * Sales-ledger print item for allocation transactions. It supplies the default report layout and,
 * for the base printing class, gathers the primary-range value of every allocation row on the
 * sheet as strings.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Types;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class SalesLedgerAllocationItemPrint : LedgerAllocation.LedgerAllocationItemPrint<SalesAllocationDTO>
    {
        public SalesLedgerAllocationItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ILedgerAllocationAPI ledgerAllocationAPI)
            : base(layoutItemPrintParams, ledgerAllocationAPI)
        {
        }
        protected override string DefaultLayout => @"sales\Sales Ledger Transactions Report.report";
        
        /// <summary>
        /// Flattens the sheet's bank-allocation children into allocation rows, skips null rows and
        /// evaluates PrimaryRange on each one, compiling it per row. Returns null when the loaded
        /// sheet is not a MainBusinessDTO.
        /// </summary>
        protected override List<string> GetAllValuesOnSheet()
        {
            var items = this.ExceleratorServicesBase.LoadSheet() as MainBusinessDTO;

            if (items != null)
            {
                return items.Children.Cast<SalesBankAllocationDTO>()
                    ?.SelectMany(x => x.Children.Cast<SalesAllocationDTO>())
                    ?.Where(x => x != null)
                    ?.Select(x => this.PrimaryRange.Compile().Invoke(x).ToString())
                    ?.ToList();
            }

            return null;
        }
        }
}
