/*
 * Loads the nominal reconciliation sheet into one DTO and rejects an empty session list. The
 * progress indicator is hidden whether the load succeeds or throws.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Master;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;

namespace Prilelia.Excelerator.Sage200.Services.NominalReconciliation
{
    public class NominalReconciliationExceleratorService : ExceleratorServicesBase
    {
        public NominalReconciliationExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) :base(servicesBaseParams)
        {
        }

        protected override MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                var nominalReconciliation = SpreadsheetIOAPI
                    .LoadSheet<NominalReconciliationBaseDTO>();

                HideProgress();

                // Only a non-null, empty Children list is rejected. A null list passes through and
                // is returned.
                if (nominalReconciliation.Children != null && nominalReconciliation.Children.Count == 0)
                    throw new Exception("No Nominal Reconciliation session found. Perhaps you are missing a account?");

                return nominalReconciliation;
            }
            finally
            {
                // Runs even when LoadSheet or the empty-session check throws, so the progress
                // indicator is never left showing.
                HideProgress();
            }
        }
    }
}
