/*
 * Extends the purchase ledger allocation Excel metadata source with a supplier browse. After the
 * base search runs, it shows the browse unless its skip rule applies. When an item in the browse
 * is confirmed, the selected accounts and visible fields are passed to the download of trader
 * allocations.
 */
using Prilelia.Excelerator.Browses;
using Prilelia.Excelerator.Interfaces;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using System.Linq;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Core;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation
{
    public class StandardExcelMetadataSource : LedgerAllocationExcelMetaDataSource<PurchaseBankAllocationDTO,
        PurchaseAllocationDTO, PurchaseAllocationDetailDTO>, IExcelMetaDataSource
    {
        public IBrowse SupplierBrowse { get; set; }
        protected override string LedgerAllocationHeaderDescription { get; set; } =
            "Payments And Allocation Details";

        #region Methods
        public override void OnSearched(string entityName = null)
        {
            base.OnSearched(entityName);

            // With three account rows and the option off, the browse is skipped. With one row, it
            // is shown whatever the option says.
            if (ShouldSkipSupplierBrowse())
                return;

            SupplierBrowse?.Show();
        }

        private bool ShouldSkipSupplierBrowse()
        {
            // Both parts must hold to skip: more than one Account row, and the
            // "DownloadOnAccountSelection" option false.
            return SpreadsheetIOAPI.GetRowCount<PurchaseAllocationDTO>(x => x.Account) > 1 &&
                   !((Excelerator as Excelerator)!.OptionsConfigurationProvider as IOptionsConfigurationProvider)!.GetBooleanValue("DownloadOnAccountSelection");
        }

        private void SupplierBrowse_OnItemOkClicked(BasicBrowseViewModel vm, int idx)
        {
            // The selection and visible fields are copied to lists before the download, and the
            // browse index is passed along unchanged.
            var accounts = vm.SelectedData;
            (Excelerator as Excelerator)!.InternalDownloadTradersAllocation(false, 
                accounts.ToList(),
                vm.CurrentVisibleFields!.ToList(),
                idx);
        }

        #endregion



        #region Ctor

        public StandardExcelMetadataSource()
        {
        }

        #endregion
    }
}
