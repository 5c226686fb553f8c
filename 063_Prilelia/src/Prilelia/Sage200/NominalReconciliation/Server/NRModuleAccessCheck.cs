namespace Prilelia.Sage200.NominalReconciliation.Server
{
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Server.Types.Interfaces;

    /// <summary>
    /// This class provides module access information.
    /// </summary> 
    public class NRModuleAccessCheck : ModuleAccessCheckBase
    {
        /// <summary>
        /// Class Constructor
        /// </summary>
        public NRModuleAccessCheck(IAuthorisationCheck authorisationCheck) : base(authorisationCheck)
        {
        }
        /// <summary>
        /// Test if the module allows amendments
        /// </summary>
        /// <returns>Always returns true</returns>
        public override bool CanAmend()
        {
            // Amendment is never restricted by this module beyond what the base authorisation
            // check applies.
            return true;
        }

        /// <summary>
        /// Test if the module lets you enquire
        /// </summary>
        /// <returns>Always returns true</returns>
        public override bool CanEnquire()
        {
            // Enquiry is never restricted by this module; any authorisation gating comes from the
            // base class and the injected check.
            return true;
        }
    }
}
