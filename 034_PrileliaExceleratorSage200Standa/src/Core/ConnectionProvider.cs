using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.Interfaces;
using ISageApplication = Prilelia.API.Types.Interfaces.ISageApplication;

namespace Prilelia.Excelerator.Sage200.Standard.Core
{
    /// <summary>
    /// Makes the module's Sage 200 session ready for a call: connected, with the company the
    /// sheet names (or, without one, the company chosen on the menu) as the active company.
    /// </summary>
    public class ConnectionProvider : IConnectionProvider
    {
        private readonly ISageApplication _sageApplication;
        private readonly ISessionContext _sessionContext;
        private readonly ICompanyNameProvider _companyNameProvider;

        public ConnectionProvider(ISageApplication sageApplication, ISessionContext sessionContext, ICompanyNameProvider companyNameProvider)
        {
            _sageApplication = sageApplication ?? throw new ArgumentNullException(nameof(sageApplication));
            _sessionContext = sessionContext ?? throw new ArgumentNullException(nameof(sessionContext));
            _companyNameProvider = companyNameProvider ?? throw new ArgumentNullException(nameof(companyNameProvider));
        }

        public void OpenConnection()
        {
            if (!_sessionContext.IsConnected())
            {
                _sageApplication.Connect();
            }
            var companyName = _companyNameProvider.GetCurrentCompanyName();
            if (_sageApplication.GetActiveCompanyName() != companyName)
            {
                _sageApplication.SetActiveCompany(companyName);
            }
        }
    }
}
