/*
 * Supplies sales-ledger allocation metadata for the spreadsheet by binding the shared
 * ledger-allocation base to sales bank, allocation and allocation-detail types. It holds a
 * customer browse, decides from the sheet's Account row count and a stored option whether a check
 * applies, and forwards account selections from a browse view model to the traders-allocation
 * download.
 */
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Interfaces;
using Prilelia.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.CustomFilters;
using Prilelia.Excelerator.HorizontalDirection;
using Prilelia.Excelerator.Browses;
using Prilelia.Sage200.Finance.SalesLedger;
using Prilelia.Excelerator.Controls;
using Prilelia.Sage200.Finance.Server.Types.APARCommon.MultiCurrencyConversions;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Core.ExceptionHandling;
using Prilelia.Excelerator.Core;
using API = Prilelia.Excelerator.API;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class StandardExcelMetadataSource : LedgerAllocationExcelMetaDataSource<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>, IExcelMetaDataSource
    {
         
        private IBrowse _customerBrowse;
        protected override string LedgerAllocationHeaderDescription { get; set; } = "Receipts And Allocation Details";

        public IBrowse CustomerBrowse 
        {
            get { return _customerBrowse; }
            set { _customerBrowse = value; }
        }

        public StandardExcelMetadataSource() : base()
        {
        }

        private bool ShouldCheckBD()
        {
            // True only with more than one Account row and the DownloadOnAccountSelection option
            // off; three rows with the option false gives true, while a single row always gives
            // false.
            return (base.SpreadsheetIOAPI.GetRowCount<SalesAllocationDTO>(x=> x.Account) > 1) 
                && !((ExceleratorBase)(Excelerator as Excelerator)).OptionsConfigurationProvider.GetBooleanValue("DownloadOnAccountSelection");
        }

        private void AccountSelectionChangedCommand_ExecuteCommand(BasicBrowseViewModel vm, int idx)
        {
            (Excelerator as Excelerator).InternalDownloadTradersAllocation(false, vm.SelectedData.ToList(), vm.CurrentVisibleFields.ToList(), idx);
        }

    }
}
