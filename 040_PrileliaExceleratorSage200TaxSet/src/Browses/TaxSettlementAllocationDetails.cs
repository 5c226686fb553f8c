/*
 * Provides the browse listing a tax settlement account's outstanding items for allocation. On
 * view-model initialisation, the callback reads the trader. It stops with a message when Result is
 * blank. Otherwise it sets the caption and a factory for the data-source arguments. When data is
 * requested, GetSourceData sends those arguments to the credit note API and returns its allocation
 * details. Settings are stored under the TaxSettlementAllocation name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.TaxSettlement.Browses
{
    public class TaxSettlementAllocationDetails : AllocationDetails<TaxSettlementAccountDTO,TaxSettlementDetailDTO>
    {
        private readonly IOptionsConfigurationService _optionsConfigurationService;
        private readonly ITaxSettlementCreditNoteAPI _allocAPI;
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="allocAPI"></param>
        /// <param name="exceleratorBaseParams"></param>
        /// <param name="optionsConfigurationService"></param>
        public TaxSettlementAllocationDetails(ITaxSettlementCreditNoteAPI allocAPI, IBrowseExceleratorBaseParams exceleratorBaseParams,IOptionsConfigurationService optionsConfigurationService) : base(null, null, exceleratorBaseParams)
        {
            this._allocAPI = allocAPI;
            this._optionsConfigurationService = optionsConfigurationService;
            AfterViewModelInitialise =
               c =>
               {
                   var add = GetTrader();
                   // When Result is blank, the trader-missing message is shown and false is
                   // returned, so the caption and data-source factory are not set.
                   if (string.IsNullOrWhiteSpace(Result.ToString()))
                   {
                       ShowTraderMissingMessage();
                       return false;
                   }
                   ViewModel.Caption = $"Outstanding items for account {add}";
                   // The factory is given the requested fields (flds) and builds arguments from
                   // the trader and the DownloadTolerance option, which is read as a double.
                   ViewModel.CreateBrowseDataArgs = flds => new TaxSettlementOutstandingItemsDSArgs(add, _optionsConfigurationService.GetDoubleValue("DownloadTolerance"), flds);
                   return true;
               };
            _settingsFileName = "TaxSettlementAllocation";

        }

        /// <summary>
        /// Runs the API call on a worker thread and casts each allocation detail to object for the
        /// generic browse.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => (Prilelia.DTO.Base.Models.BrowseGetDataArgs getDataArgs) => Task.Run(() => (from object d in (_allocAPI.GetOutStandingItems(getDataArgs)).AllocationDetails select d).Cast<object>().ToList());
    }
}
