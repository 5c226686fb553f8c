/*
 * Base permission check for trader modules in which every check, from amending status to browsing
 * or checking a named type, answers false. Each check is virtual, so a subclass can grant access
 * using the stored authorisation check, which this class keeps but never calls.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types.Interfaces;
using System;

namespace Prilelia.Sage200.Finance.Server
{
    public class TraderModuleAccessCheck : ITraderModuleAccessCheck
    {
        protected IAuthorisationCheck _authorisationCheck;

        public TraderModuleAccessCheck(IAuthorisationCheck authorisationCheck)
        {
            _authorisationCheck = authorisationCheck ?? throw new ArgumentNullException(nameof(authorisationCheck));
        }

        /// <summary>
        /// This class holds no state to clear.
        /// </summary>
        public void Reset()
        {
        }

        public virtual bool CanAmendStatus()
        {
            return false;
        }

        public virtual bool CanAmend()
        {
            return false;
        }

        public virtual bool CanDelete()
        {
            return false;
        }

        public virtual bool CanAdd()
        {
            return false;
        }

        public virtual bool CanEnquire()
        {
            return false;
        }

        public virtual bool CanBrowse()
        {
            return false;
        }

        public virtual bool NeedAccess()
        {
            return false;
        }

        public virtual bool IsAllowed(string typeName)
        {
            return false;
        }
    }
}
