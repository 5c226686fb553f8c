/*
 * Lists nominal reconciliation allocations fetched through Proxy and writes the chosen row's
 * allocated amount back into the spreadsheet. The view model comes from ViewModelFactory.
 * InitialiseViewModel then gives it a factory for data args built from _nominalCodeDTO and
 * TransactionIDs, so TransactionIDs must be set before initialisation, because the caption reads
 * its first entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Sage200.UI.NominalReconciliation;

namespace Browses
{
    public class AllocationsBrowse : BrowseExceleratorBase
    {
        public INominalReconciliationAPI Proxy { get; set; }

        public NominalCodeDTO _nominalCodeDTO = null;
        public List<Int64> TransactionIDs = null;
        private NLReconAllocationsVM nlReconAllocationsVM = null;

        public AllocationsBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(browseExceleratorBaseParams, settingsFileName) { }

        protected override bool GetAllowMultiSelection()
        {
            // Only one row can be picked, so CopyResult writes one line at a time.
            return false;
        }

        protected override void CopyResult(int lineIndex, object resultSet)
        {
            var r = (NLReconciliationAllocationsDTO)resultSet;

            // A null allocated amount writes null into the detail row's AllocatedAmount cell;
            // otherwise the value's default ToString text is written.
            SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(lineIndex, x => x.AllocatedAmount, r.AllocatedAmount.HasValue ? r.AllocatedAmount.Value.ToString() : null);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                // Runs the synchronous proxy call on a worker thread and boxes each DTO to object,
                // as the base class expects.
                return dataArgs => Task.Run(() => Proxy.GetNLReconciliationAllocationsByParameters(dataArgs).ToList().Select(x => (object)x).ToList());
            }
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(InternalGetAvailableFieldsDTO<NLReconciliationAllocationsDTO>);
        }

        protected override BasicBrowseViewModel ViewModelFactory()
        {
            nlReconAllocationsVM = new NLReconAllocationsVM(this, EventPublisher);
            return nlReconAllocationsVM;
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            // The lambda reads both fields each time args are built, so later changes to them
            // still take effect.
            ViewModel.CreateBrowseDataArgs = flds =>
            {
                return new NLTransactionsDataServiceArgs(_nominalCodeDTO, flds) { TransactionIDsToDownload = TransactionIDs};
            };

            SetHeadingMsg();
        }

        protected void SetHeadingMsg()
        {
            // A null or empty TransactionIDs throws here; IDs {512} give "Allocations for URN
            // 512".
            ViewModel.Caption = string.Format("Allocations for URN {0}", TransactionIDs[0]);
        }
    }
}
