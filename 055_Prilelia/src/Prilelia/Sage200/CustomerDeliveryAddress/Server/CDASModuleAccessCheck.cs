/*
 * Answers the module's amend and enquire permission questions by asking the injected authorisation
 * check about one form key.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
    internal class CDASModuleAccessCheck : ModuleAccessCheckBase
    {
        public CDASModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {

        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.CustomerDeliveryAddressesForm");
        }

        /// <summary>
        /// Uses the same key as CanAmend, so for a given user the two answers are always the same.
        /// </summary>
        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.CustomerDeliveryAddressesForm");
      }
   }
}
