/*
 * Keeps the thread principal captured at connect time and puts it back on the current thread
 * before Sage calls, so work on another thread runs under the connected identity.
 */
using System;
using System.Security.Principal;
using System.Threading;
using Prilelia.Sage200.Server.Types;
using log4net;


namespace Prilelia.Sage200.Server.Core
{
    public class SessionContext : ISessionContext
    {
        private object _context;

        public void CacheContext()
        {
            _context = Thread.CurrentPrincipal;
        }

        public void Clear()
        {
            _context = null;
        }

        public void SetContext()
        {
            if (_context == null)
                throw new Exception("Not connected");

            Thread.CurrentPrincipal = (IPrincipal) _context;
        }

        /// <summary>
        /// Restores the cached principal as a side effect whenever it returns true.
        /// </summary>
        public bool IsConnected()
        {
            if (_context != null)
            {
                SetContext();
                return true;
            }

            return false;
        }
    }
}
