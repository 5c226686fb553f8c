/*
 * Lists the banks returned by the allocation API, keeping only those whose Id is in `_banks`. It
 * writes a chosen bank's Id and description into the BankCode and BankName cells of a sales bank
 * allocation row. Once the base form is built, every visible record is moved to the selected side.
 * The base copy step is replaced with an empty override.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Browses.SL;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Finance;
using System;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses
{
    public class BankBrowseForPrint : Banks
    {
        private readonly ILedgerAllocationAPI _salesLedgerAllocationAPI;

        private List<string> _banks = new List<string>();

        public BankBrowseForPrint(ILedgerAllocationAPI salesLedgerAllocationAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _salesLedgerAllocationAPI = salesLedgerAllocationAPI ?? throw new ArgumentNullException(nameof(salesLedgerAllocationAPI));
        }

        protected override void CopyResults(int useIndex, BankDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<SalesBankAllocationDTO>(useIndex, x => x.BankCode, resultSet.Id);
            SpreadsheetIOAPI.PutValue<SalesBankAllocationDTO>(useIndex, x => x.BankName, resultSet.Description);
        }

        protected override IList<BankDTO> GetData()
        {
            // `Contains` matches Ids exactly, and banks are returned in the order the API gives
            // them.
            return _salesLedgerAllocationAPI.GetBanks().Where((b) => _banks.Contains(b.Id)).ToList();
        }

        protected override void CreateBrowseForm()
        {
            base.CreateBrowseForm();

            // Runs after `base.CreateBrowseForm()`, so the records it moves already exist.
            ItemSource.MoveAllRecords(EnumCopies.CopyAllVisibleFromOtherToSelected);
        }

        /// <summary>
        /// The empty body means no base implementation runs for this step.
        /// </summary>
        protected override void InternalCopyResults()
        {
        }
    }
}
