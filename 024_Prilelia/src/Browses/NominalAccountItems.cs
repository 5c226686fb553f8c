/*
 * Browses the posted transaction items of a nominal code given at construction, instead of reading
 * the code from the sheet. Once the view model is initialised, the caption is set from that code.
 * Copying results clears the sheet's ranges and writes the code's account reference, cost centre
 * and department on the starting row. Each selected item then goes to the shared row writer, which
 * advances the row index by reference.
 */
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.UI.NominalReconciliation;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Browses
{
    public class NominalAccountItems : NominalTransactionsBase
    {
        public NominalAccountItems(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName, INominalReconciliationAPI proxy, NominalCodeDTO nominalCode)
            : base(browseExceleratorBaseParams, settingsFileName, proxy)
        {
            // The code is stored for later use: the AfterViewModelInitialise callback reads it,
            // and so do the fetch args built in the base class's InitialiseViewModel.
            _nominalCodeDTO = nominalCode;
            AfterViewModelInitialise = (BrowseBaseNew<BrowseSettings> br) =>
            {
                SetHeadingMsg(_nominalCodeDTO);
                return true;
            };

        }

        protected override void InternalCopyResults(IList selectedData)
        {
            SpreadsheetIOAPI.ClearAllRanges();
            // The header values and the first item share this row.
            // PopulateNominalReconciliationDetail then moves lineIndex down one row per item.
            int lineIndex = GetStartingPoint(DownloadClearOptionEnum.ClearAll);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDTO>(lineIndex, x => x.AccountReference, _nominalCodeDTO.AccountReference);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDTO>(lineIndex, x => x.CostCentre, _nominalCodeDTO.CostCentre);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDTO>(lineIndex, x => x.Department, _nominalCodeDTO.Department);

            // The cast throws if selectedData holds any other type. A null entry is allowed and
            // leaves an empty row, because the writer still advances the index.
            foreach (NominalAccountItemsDetailDTO itemDetail in selectedData)
            {
                PopulateNominalReconciliationDetail(itemDetail, ref lineIndex);
            }
        }
        protected override AdvBrowseForm BrowseFormFactory()
        {
            return new NLTranReconBrowseForm();
        }
    }
}
