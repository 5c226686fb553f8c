/*
 * Holds one lazily created CRM web service client and its logon state. Settings are re-read from
 * CrmSettings on every access, and a link exists only when both URL and UserName are non-blank.
 * Reading Service logs on when needed, creating the client with the configured URL and storing the
 * returned session id in its session header. Logoff sends that id back and clears the connected
 * flag.
 */
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.CrmService;
namespace Prilelia.Sage200.Server.Core
{
    public class CrmServiceProvider : ICrmServiceProvider
    {
        #region Properties
        public ICRMSettings CrmSettings { get; set; }
        #endregion
        #region Fields
        private bool _isConnected;
        private WebService _crmService;
        private CRMSettingsDTO _crmSettingsDto;
        #endregion

        #region Internal Properties
        /// <summary>
        /// Each read runs Logon first; when the CRM is not linked, the returned client can still be
        /// null.
        /// </summary>
        internal WebService Service
        {
            get
            {
                Logon();
                return _crmService;
            }
        }
        internal bool IsConnected
        {
            get { return _isConnected; }
        }
        #endregion

        #region Internal Methods
        /// <summary>
        /// Does nothing when unlinked or already connected; otherwise the client is created once
        /// and its session header is replaced with the new session id.
        /// </summary>
        internal void Logon()
        {
            if (!IsCrmLinked)
                return;
            if (_isConnected)
                return;
            if (_crmService == null)
                CreateServiceInstance();

            var settings = ReadSetting();
            var request = _crmService.logon(settings.UserName, settings.Password);
            _crmService.SessionHeaderValue = new SessionHeader();
            _crmService.SessionHeaderValue.sessionId = request.sessionid;

            _isConnected = true;
        }
        internal void Logoff()
        {
            if (_isConnected && IsCrmLinked)
            {
                _crmService.logoff(_crmService.SessionHeaderValue.sessionId);
                _isConnected = false;
            }
        }
        #endregion

        #region Private Methods
        private void CreateServiceInstance()
        {
            if (IsCrmLinked && _crmService == null)
            {
           
                    _crmService = new WebService();
                    _crmService.Url = ReadSetting().URL;
         
            }
        }

        /// <summary>
        /// A null CrmSettings yields an empty DTO, which makes IsCrmLinked false and turns Logon
        /// and Logoff into no-ops.
        /// </summary>
        private CRMSettingsDTO ReadSetting()
        {
            if (CrmSettings == null)
            {
                return new CRMSettingsDTO();
            }
            _crmSettingsDto = CrmSettings.ReadSettings();
            return _crmSettingsDto;
        }
        #endregion
        public bool IsCrmLinked
        {
            get
            {
                var settings = ReadSetting();
                return !string.IsNullOrWhiteSpace(settings.URL) && !string.IsNullOrWhiteSpace(settings.UserName);
            }
        }

        public bool IsConnector => ReadSetting().UseConnector;

        /// <summary>
        /// Each call wraps this provider in a new ServiceInstanceProvider.
        /// </summary>
        public IServiceInstanceProvider ServiceInstanceProvider()
        {
            return new ServiceInstanceProvider(this);
        }
    }
}
