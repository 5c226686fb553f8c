/*
 * Hands out the CRM web service held by a CrmServiceProvider and, when disposed, logs that
 * provider off if it is still connected.
 */
using System;
using Prilelia.Sage200.CrmService;

namespace Prilelia.Sage200.Server.Core
{
    public class ServiceInstanceProvider : IServiceInstanceProvider
    {
        private CrmServiceProvider _crmServiceProvider;
        private bool _disposedValue;

        internal ServiceInstanceProvider(CrmServiceProvider crmServiceProvider)
        {
            _crmServiceProvider = crmServiceProvider;
        }
        public WebService GetInstance()
        {
            return _crmServiceProvider.Service;
        }

        /// <summary>
        /// Always throws NotSupportedException when read.
        /// </summary>
        public bool IsCrmLinked { get => throw new NotSupportedException(); }

        protected virtual void Dispose(bool disposing)
        {
            // Only the first disposal can log off. Later calls, and a first call with disposing
            // false, just set the flag.
            if (!_disposedValue)
            {
                if (disposing)
                {
                    if (_crmServiceProvider.IsConnected)
                        _crmServiceProvider.Logoff();
                     
                }
            }
            _disposedValue = true;
        }
      
        public void Dispose()
        {
            Dispose(true);
        }
    }
}
