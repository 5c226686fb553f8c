using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Types.Models;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.UI;
using Prilelia.Sage200.Server.Core;

namespace Prilelia.Excelerator.Sage200.Authentication.Core
{
    /// <summary>
    /// Logs the user on to Sage 200 through the login window (LoginController), with the login
    /// details the user asked to be remembered, and off again. A successful logon makes the
    /// company logged on to the menu's company.
    /// </summary>
    public class AuthenticationProvider
    {
        private readonly SageApplication _sageApplication;
        private readonly IProductState _productState;

        public AuthenticationProvider(SageApplication sageApplication, IProductState productState)
        {
            _sageApplication = sageApplication ?? throw new ArgumentNullException(nameof(sageApplication));
            _productState = productState ?? throw new ArgumentNullException(nameof(productState));
        }

        /// <summary>
        /// Whether the user is logged on, and to which company.
        /// </summary>
        public (bool, CompanyDetailDTO) Logon()
        {
            var loginController = new LoginController(null, new AuthenticationSettingsService(), new SageApplicationLogin(_sageApplication));
            var login = loginController.Logon();
            if (!login.IsAuthenticated)
            {
                return (false, null);
            }
            var activeCompany = _sageApplication.GetActiveCompanyName();
            var company = _sageApplication.GetAvailableCompanies().FirstOrDefault(x => x.Name == activeCompany);
            _productState.Settings["MenuSelectedCompany"] = company;
            return (true, company);
        }

        public bool Logout()
        {
            var isLoggedOut = _sageApplication.Disconnect();
            if (isLoggedOut)
            {
                _productState.Settings["MenuSelectedCompany"] = null;
            }
            return isLoggedOut;
        }

        /// <summary>
        /// The Sage application as the login window drives it: the application connects as the
        /// Windows user Sage 200 knows, so the user name and password are not checked again.
        /// </summary>
        private class SageApplicationLogin : Prilelia.Sage200.Server.Types.ISageApplication
        {
            private readonly SageApplication _application;

            public SageApplicationLogin(SageApplication application)
            {
                _application = application;
            }

            public string ActiveUserName => _application.ActiveUserName;

            public int ActiveUserNumber => _application.ActiveUserNumber;

            public int SageVersion => _application.SageVersion;

            public bool Connect(string userName, string password) => _application.Connect(userName, password);

            public bool Connect() => _application.Connect();

            public bool IsSage2013AndHigher() => _application.SageVersion >= 2013;

            public bool SetActiveCompany(string companyName, string password) => _application.SetActiveCompany(companyName);

            public bool Disconnect() => _application.Disconnect();

            public string GetActiveCompanyName() => _application.GetActiveCompanyName();

            public List<CompanyDetailDTO> GetAvailableCompanies() => _application.GetAvailableCompanies();
        }
    }
}
