/*
 * Answers whether the current Sage user may perform a named action, by loading the user's feature
 * targets through SAADesktopAPI once, keeping their Action names in a list, and testing
 * membership. Reset drops the list so the next IsAllowed call reloads it.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.MMS.SAA.Client;

namespace Prilelia.Sage200.Server.Core
{
    public class AuthorisationCheck : IAuthorisationCheck,IReset
    {
        #region Constructors
        public AuthorisationCheck()
        {
        }
        private static readonly log4net.ILog logger = log4net.LogManager.GetLogger("Logger");
        #endregion

        #region Methods
        public void Reset()
        {
            _allowedList = null;
        }
        public bool IsAllowed(string actionType)
        {
            logger?.Debug("Checking permissions for " + actionType);
            // The list is loaded lazily on first use and reused until Reset; Contains uses
            // ordinal, case-sensitive string comparison.
            if (_allowedList == null)
            {
                var list = SAADesktopAPI.GetFeatureTargetsForUser();
                _allowedList = list.Select(t => t.Action).ToList();
            }
            var allowed = _allowedList.Contains(actionType);
            string text = allowed ? "Allowed" : "Denied";
            logger?.Debug("Permissions for " + actionType + " " + text);
            return allowed;
        }
        #endregion

        #region Fields
        private List<string> _allowedList;
        #endregion
    }
}
