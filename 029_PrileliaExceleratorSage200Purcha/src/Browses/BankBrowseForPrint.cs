/*
 * Lists the banks from the allocation API whose codes appear in _banks and preselects all of them
 * for printing. GetData does the filtering, CreateBrowseForm moves the visible records into the
 * selection once the base form is built, and CopyResults maps a chosen bank onto the code and name
 * ranges of a PurchaseBankAllocationDTO row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Browses.SL;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Browses
{
    /// <summary>
    /// Bank picker for printing that lists only the banks named in _banks and preselects every
    /// visible one.
    /// </summary>
    public class BankBrowseForPrint : Banks
    {
        private readonly ILedgerAllocationAPI _purchaseLedgerAllocationAPI;

        /// <summary>
        /// Bank codes to show: GetData keeps a bank only when its Id equals one of these strings
        /// exactly, with the same case.
        /// </summary>
        private List<string> _banks = new List<string>();

        public BankBrowseForPrint(ILedgerAllocationAPI purchaseLedgerAllocationAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _purchaseLedgerAllocationAPI = purchaseLedgerAllocationAPI ?? throw new ArgumentNullException(nameof(purchaseLedgerAllocationAPI));
        }

        /// <summary>
        /// Writes the bank's Id to the BankCode range and its Description to the BankName range of
        /// row useIndex.
        /// </summary>
        protected override void CopyResults(int useIndex, BankDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<PurchaseBankAllocationDTO>(useIndex, x => x.BankCode, resultSet.Id);
            SpreadsheetIOAPI.PutValue<PurchaseBankAllocationDTO>(useIndex, x => x.BankName, resultSet.Description);
        }

        protected override IList<BankDTO> GetData()
        {
            return _purchaseLedgerAllocationAPI.GetBanks().Where(b => _banks.Contains(b.Id)).ToList();
        }

        protected override void CreateBrowseForm()
        {
            base.CreateBrowseForm();
            // Every visible record is moved into the selected list, so a user who confirms
            // straight away keeps every listed bank.
            ItemSource.MoveAllRecords(EnumCopies.CopyAllVisibleFromOtherToSelected);
        }

        /// <summary>
        /// Left empty so the base copy step writes nothing back to the sheet.
        /// </summary>
        protected override void InternalCopyResults()
        {
        }
    }
}
