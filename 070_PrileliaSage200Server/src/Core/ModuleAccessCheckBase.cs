/*
 * Base for module permission checks. Subclasses decide amend and enquire rights, add and delete
 * follow amend by default, browse is denied by default, and per-type checks defer to the injected
 * authorisation check.
 */
using System;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.DTO.Base.Interfaces;
using log4net;

namespace Prilelia.Sage200.Server.Core
{
    public abstract class ModuleAccessCheckBase : IModuleAccessCheck, IReset
    {
        protected readonly IAuthorisationCheck _authorisationCheck;

        public ModuleAccessCheckBase(IAuthorisationCheck authorisationCheck)
        {
            _authorisationCheck = authorisationCheck ?? throw new ArgumentNullException(nameof(authorisationCheck));
        }


        public abstract bool CanAmend();
        public abstract bool CanEnquire();

        public virtual bool CanDelete()
        {
            return CanAmend();
        }

        public virtual bool CanAdd()
        {
            return CanAmend();
        }

        public virtual bool CanBrowse()
        {
            return false;
        }

        /// <summary>
        /// Empty, so IReset.Reset changes no state in this class.
        /// </summary>
        private void ResetPermission()
        {
        }

        void IReset.Reset()
        {
            ResetPermission();
        }

        public virtual bool NeedAccess()
        {
            return true;
        }

        /// <summary>
        /// Passes the type name unchanged to the authorisation check.
        /// </summary>
        public virtual bool IsAllowed(string typeName)
        {
            return _authorisationCheck.IsAllowed(typeName);
        }
    }
}
