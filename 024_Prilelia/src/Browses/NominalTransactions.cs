/*
 * Browses posted nominal transactions for one nominal code and writes the chosen ones into the
 * spreadsheet. NominalTransactionsBase holds the shared nominal code, the reconciliation proxy
 * used for both the full and the selected-data fetch, the field list and the row writer. Its view
 * model builds fetch args that carry the current code and the fully-allocated toggle.
 * NominalTransactions reads the code from row 1 of the sheet once the view model is set up and
 * stops if the account reference is blank. It then copies each result through the shared writer.
 * Multi-selection is on and selected rows are removed.
 */
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.UI.NominalReconciliation;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;

namespace Browses
{
    public class NominalTransactions : NominalTransactionsBase
    {
        public NominalTransactions(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams,
                 string settingsFileName, INominalReconciliationAPI proxy)
                 : base(browseExceleratorBaseParams, settingsFileName, proxy)
        {

            // The code is read when this callback runs, after view model setup, not in the
            // constructor. Each run replaces the previous NominalCodeDTO with a new one.
            AfterViewModelInitialise = (BrowseBaseNew<BrowseSettings> br) =>
            {

                _nominalCodeDTO = new NominalCodeDTO();
                // All three header values come from row 1. Only the account reference is checked
                // below; a blank cost centre or department is accepted.
                _nominalCodeDTO.AccountReference = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.AccountReference, "").ToString();

                _nominalCodeDTO.CostCentre = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.CostCentre, "").ToString();

                _nominalCodeDTO.Department = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.Department, "").ToString();

                // A blank or whitespace reference throws, so the caption is not set and the
                // exception leaves the callback.
                if (!string.IsNullOrWhiteSpace(_nominalCodeDTO.AccountReference))
                { SetHeadingMsg(_nominalCodeDTO); return true; }
                else throw new Exception("Please enter account reference");

            };
        }
        protected override void CopyResult(int lineIndex, object resultSet)
        {
            // The incremented row is lost because lineIndex is passed by value here, so the caller
            // picks the next row.
            PopulateNominalReconciliationDetail((NominalAccountItemsDetailDTO)resultSet, ref lineIndex);
        }
    }

    public class NominalTransactionsBase : BrowseExceleratorBase
    {
        /// <summary>
        /// Set by the derived classes and read by SetHeadingMsg and both data-arg builders. Args
        /// built while it is still null carry a null code.
        /// </summary>
        protected NominalCodeDTO _nominalCodeDTO;
        public INominalReconciliationAPI Proxy { get; set; }



        public NominalTransactionsBase(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams,
       string settingsFileName, INominalReconciliationAPI proxy) : base(browseExceleratorBaseParams, settingsFileName)
        {
            Proxy = proxy;
            UseMultiSelectionDelegate = () => true;
        }

        protected override bool DefaultMultiSelection => true;
        protected override bool RemoveOnSelected => true;


        /// <summary>
        /// Available fields come from the metadata of NominalAccountItemsDetailDTO and are computed
        /// on a worker thread.
        /// </summary>
        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() => InternalGetAvailableFieldsDTO<NominalAccountItemsDetailDTO>());
        }
        /// <summary>
        /// TransactionID is always requested because PrimaryColumnValue keys each row on it.
        /// </summary>
        protected override List<string> MandatoryFields => new[] { "TransactionID" }.ToList();

        protected override string PrimaryColumnValue(object dto)
        {
            // The as-cast yields null for a null dto or any other type, and the property access
            // then throws.
            return (dto as NominalAccountItemsDetailDTO).TransactionID.ToString();
        }

        /// <summary>
        /// Maps NominalReconciliationDetailDTO property paths to field names. A new dictionary is
        /// built on every read.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new Dictionary<string, string>
    {
     { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.Narrative), "Narrative" },
        { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.InstrumentDate), "InstrumentDate" },

        { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.TransactionID), "TransactionID" },

        { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.Source), "Source" },
        { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.Debit), "Debit" },
        { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.Credit), "Credit" },
         { ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.OutstandingAmount), "OutstandingAmount" }

    };


        /// <summary>
        /// The proxy is called with the args unchanged, and the results are boxed into a new
        /// List&lt;object&gt;.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
                      dataArgs =>
                      Task.Run<List<object>>(() =>
                      Proxy.GetPostedNominalAccountsByParameters(dataArgs).ToList()
                      .Select(x => (object)x).ToList());

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc =>
        dataArgs =>
        {
            // The direct cast needs NLTransactionsDataServiceArgs, which CreateGetSelectedDataArgs
            // supplies; any other type throws. Args built from urns carry no nominal code, so the
            // current one is attached here.
            NLTransactionsDataServiceArgs nldataArgs = (NLTransactionsDataServiceArgs)dataArgs;
            nldataArgs.NominalCode = _nominalCodeDTO;
            return Task.Run<List<object>>
            (() => Proxy.GetPostedNominalAccountsByParameters(nldataArgs).ToList()
            .Select(x => (object)x).ToList());
        };

        /// <summary>
        /// Writes one item on rowIndex and moves it down one row, so repeated ref calls fill
        /// consecutive rows. A null item writes nothing but still advances, keeping later rows in
        /// step with their input positions.
        /// </summary>
        protected void PopulateNominalReconciliationDetail(NominalAccountItemsDetailDTO NominalReconciliationDTO, ref int rowIndex)
        {

            if (NominalReconciliationDTO == null)
            {
                rowIndex++;
                return;
            }

            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.Reference, NominalReconciliationDTO.Reference);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.TransNarrative, NominalReconciliationDTO.Narrative);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.Source, NominalReconciliationDTO.Source);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.TransDate, NominalReconciliationDTO.InstrumentDate);
            // Debit and Credit are written as nullable doubles, while OutstandingAmount is written
            // as text.
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.Debit, (double?)NominalReconciliationDTO.Debit);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.Credit, (double?)NominalReconciliationDTO.Credit);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.TransactionID, NominalReconciliationDTO.TransactionID);
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(rowIndex, x => x.OutstandingAmount, NominalReconciliationDTO.OutstandingAmount.ToString());

            rowIndex++;
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            // Each fetch arg takes the current _nominalCodeDTO and the view model's
            // fully-allocated toggle. The as-cast relies on ViewModelFactory returning an
            // NLReconTransVM.
            ViewModel.CreateBrowseDataArgs = flds =>
                 new NLTransactionsDataServiceArgs(_nominalCodeDTO, flds)
                 { ShowFullyAllocatedTransactions = ((ViewModel as NLReconTransVM).ShowFullyAllocatedTransactions) };

            ViewModel.CreateGetSelectedDataArgs = (urns, flds) => new NLTransactionsDataServiceArgs(urns, flds);
        }

        protected void SetHeadingMsg(NominalCodeDTO nominalCodeDTO)
        {
            // For example, account 4000, cost centre AB and department 10 give the caption
            // "Nominal Account  account 4000, cost centre : AB, department : 10 Items...", with
            // two spaces after Account.
            string codes = $" account {nominalCodeDTO.AccountReference}, cost centre : {nominalCodeDTO.CostCentre}, department : {nominalCodeDTO.Department}";

            ViewModel.Caption = $"Nominal Account {codes} Items...";

        }

        protected override BasicBrowseViewModel ViewModelFactory()
        {
            // Must be an NLReconTransVM, because InitialiseViewModel reads its
            // ShowFullyAllocatedTransactions.
            return new NLReconTransVM(this, EventPublisher);

        }
    }
}
