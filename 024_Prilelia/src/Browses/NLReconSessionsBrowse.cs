/*
 * Shows nominal reconciliation sessions in a browse where more than one row can be selected, then
 * copies the chosen sessions to the spreadsheet. Rows come from the proxy's unfiltered session
 * list, and the available fields are described from NominalReconciliationBrowseDTO. Once rows are
 * selected, each one becomes a NominalCodeAndSession key. The keys are wrapped in
 * NLReconDataServiceArgs, and GetSelectedDataFunc uses them to fetch full sessions with their
 * transactions. InternalCopyResults then writes those fetched objects, not the browse rows, into
 * the sheet.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Browses
{
    /// <summary>
    /// NLReconSessionsBrowse
    /// </summary>
    public class NLReconSessionsBrowse : BrowseExceleratorBase
    {
        /// <summary>
        /// Protected so that NLReconSessionsForNLCodeBrowse can run its own filtered queries on the
        /// same proxy.
        /// </summary>
        protected INominalReconciliationAPI _Proxy;

        public NLReconSessionsBrowse( IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName, INominalReconciliationAPI proxy ) : base( browseExceleratorBaseParams, settingsFileName )
        {
            _Proxy = proxy;
        }

        /// <summary>
        /// Each selected session becomes its own key in the second-phase fetch below.
        /// </summary>
        protected override bool GetAllowMultiSelection() => true;

        /// <summary>
        ///  NL Sessions
        /// </summary>
        public List<string> SelectedNominalReconciliation { get; private set; }

        /// <summary>
        /// Copies the selected reconciliation sessions to Excel.
        /// </summary>
        protected override void InternalCopyResults(IList selectedData )
        {
            // Clears every range first; this matches the ClearAll option used to choose the
            // starting row.
            SpreadsheetIOAPI.ClearAllRanges();
            int writeRow = GetStartingPoint( DownloadClearOptionEnum.ClearAll );
            foreach( object item in selectedData.Cast<object>() )
            {
                // writeRow is passed by reference so the call can move it on, and the next item
                // then starts below the one just written.
                SpreadsheetIOAPI.PutDTOToSheet( item, ref writeRow );
            }
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // Makes the base fetch the full data for the selection, not just the browse rows.
            ViewModel.AlwaysGetSelectedData = true;

            // Cast will throw InvalidCastException unless every selected row is the
            // NominalCodeAndSession key that GetSecondPhaseKey produces.
            ViewModel.CreateGetSelectedDataArgs = ( selrows, flds ) => new NLReconDataServiceArgs(
                                                                                                   selrows.Cast<NominalCodeAndSession>()
                                                                                                          .ToList(), flds );
            ViewModel.GetSecondPhaseKey = x =>
                                          {
                                              // A hard cast: the row must be a
                                              // NominalReconciliationBrowseDTO, or an
                                              // InvalidCastException is thrown.
                                              NominalReconciliationBrowseDTO acct = ( NominalReconciliationBrowseDTO ) x;
                                              // NominalCodeDTO takes its arguments in the order
                                              // account, department, cost centre, and the session
                                              // ID is added to that code to form the key.
                                              return new NominalCodeAndSession( new NominalCodeDTO( acct.AccountNumber,
                                                                                                    acct.Department,
                                                                                                    acct.CostCentre ),
                                                                                acct.SessionID );
                                          };
        }

        /// <summary>
        /// Runs the synchronous proxy call on the thread pool and upcasts the results to object to
        /// fit the base signature.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc => dataArgs => Task.Run( () => _Proxy.GetNLReconciliationSessionWithTrans( dataArgs ).Select<NominalReconciliationDTO, object>( x => x ).ToList());
        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) => Task.Run(InternalGetAvailableFieldsDTO<NominalReconciliationBrowseDTO>);

        /// <summary>
        /// Ignores the args and loads every session the proxy returns.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => o => Task.Run( () => _Proxy.GetNLReconciliationSessions().Select( x => (object) x ).ToList() );
    }
}
