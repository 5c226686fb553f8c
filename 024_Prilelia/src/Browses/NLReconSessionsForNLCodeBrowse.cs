/*
 * Narrows the session browse to one nominal code, which is given at construction. That code
 * filters the proxy query, and the fields are described from
 * NominalReconciliationSessionBrowseDTO. The code also appears in the caption. Selection, the
 * second-phase fetch and the copy to Excel are inherited unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;

namespace Browses
{
    /// <summary>
    /// NLReconSessionsForNLCodeBrowse
    /// </summary>
    public class NLReconSessionsForNLCodeBrowse : NLReconSessionsBrowse
    {
        private readonly NominalCodeDTO _nominalCodeDTO;

        public NLReconSessionsForNLCodeBrowse( IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName, INominalReconciliationAPI proxy, NominalCodeDTO nominalCode ) : base( browseExceleratorBaseParams, settingsFileName, proxy )
        {
            _nominalCodeDTO = nominalCode;
        }

        /// <summary>
        /// Ignores the args, and returns only the sessions for the nominal code given at
        /// construction.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => o => Task.Run( () => Task.Run( () => _Proxy.GetNLReconciliationSessions( _nominalCodeDTO ).Select( x => (object)x ).ToList() ) );

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) => Task.Run(InternalGetAvailableFieldsDTO<NominalReconciliationSessionBrowseDTO>);

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // Example: account 4000, cost centre A, department B gives the caption "Nominal
            // Account  account 4000, cost centre : A, department : B Items...". The double space
            // comes from the leading space in the format string.
            string nominalCodeString = string.Format( " account {0}, cost centre : {1}, department : {2}",
                                                      _nominalCodeDTO.AccountReference, _nominalCodeDTO.CostCentre,
                                                      _nominalCodeDTO.Department );
            ViewModel.Caption = $"Nominal Account {nominalCodeString} Items...";
        }

        /// <summary>
        /// NominalReconciliationVM and the NominalAccounts registration take this delegate so they
        /// can build one browse for each chosen account.
        /// </summary>
        public new delegate NLReconSessionsForNLCodeBrowse Factory( NominalCodeDTO nominalCode );
    }
}
