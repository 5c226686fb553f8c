/*
 * Wraps the Sage 200 Application object to connect, choose the active company and read user and
 * version details. Connect invokes the application's public parameterless Connect through
 * reflection and then captures the thread principal in the session context. Later Sage calls
 * restore that principal with SetContext first. SetActiveCompany and GetActiveCompanyName throw
 * when nothing was captured, while Disconnect then does nothing. Disconnect clears the captured
 * principal.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Models;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Utility;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using Sage.Common.Collections.Generic;

namespace Prilelia.Sage200.Server.Core
{
    public class SageApplication : API.Types.Interfaces.ISageApplication
    {
        /// <summary>
        /// Created lazily by GetApplication. Several members read this field directly, so they
        /// expect Connect or another GetApplication caller to have run first.
        /// </summary>
        private Application _application;
        private ISessionContext _sessionContext;

        public SageApplication(ISessionContext sessionContext)
        {
            _sessionContext = sessionContext ?? throw new ArgumentNullException(nameof(sessionContext));
            
        }

        private Application GetApplication()
        {
            if (_application == null)
                _application = new Application();

            return _application;
        }

        public ISessionContext GetSessionContext()
        {
            return _sessionContext;
        }

        /// <summary>
        /// Static, so every instance shares the company list, which is filled once per process.
        /// </summary>
        private static List<CompanyDetailDTO> _availableCompanies;
        private static readonly ILog log = LogManager.GetLogger("Logger");
        private static readonly ILog logger = LogManager.GetLogger("Logger");

        /// <summary>
        /// The credentials are ignored; the connection relies on the parameterless Connect.
        /// </summary>
        public virtual bool Connect(string userName, string password)
        {
            return Connect();
        }

        public bool Disconnect()
        {
            try
            {
                logger.Debug("Disconnecting...");
                // IsConnected also restores the cached principal, so the application disconnect
                // runs under it. When nothing was cached the method returns true without doing
                // anything.
                if (_sessionContext.IsConnected())
                {
                    _sessionContext.SetContext();
                    GetApplication().Disconnect();
                    _sessionContext.Clear();
                    logger.Debug("Disconnected.");
                }

                return true;
            }
            catch (Exception ex)
            {
                logger.Error("disconnect Error", ex);
                throw;
            }
        }

        public bool SetActiveCompany(string companyName)
        {
            _sessionContext.SetContext();

            if (string.IsNullOrEmpty(companyName))
            {
                throw new Exception("Company name is required.");
            }

            // Remembered so the previous company can be put back when the switch fails with
            // Ex10652Exception.
            var activeCompany = _application.ActiveCompany;
            try
            {
                logger.Debug("Setting Company:" + companyName);
                foreach (var obj in (BindingArrayList<object>)_application.Companies)
                {
                    var c = (Company)obj;
                }

                // Only the first company whose name matches exactly, case-sensitively, is
                // activated. With no match the loop falls through to the invalid-name exception,
                // which the general handler below logs and rethrows.
                foreach (var company in _application.Companies.Cast<Company>()
                    .Where(company1 => (company1.Name ?? "") == (companyName ?? "")))
                {
                    GetApplication().ActiveCompany = company;
                    logger.Debug("Company set:" + (company.Name));
                    return true;
                }


                throw new Exception("Invalid company name'" + companyName + "'");
            }
            catch (Sage.Accounting.Exceptions.Ex10652Exception cex)
            {
                GetApplication().ActiveCompany = activeCompany;

                throw new Exception("Invalid user name or password");
            }
            catch (Exception ex)
            {
                // Catches an exception with that type name from any other namespace and restores
                // the previous company the same way.
                if (ex.GetType().Name == "Ex10652Exception")
                {
                    _application.ActiveCompany = activeCompany;
                    throw new Exception("Invalid user name or password");
                }

                logger?.Error("Set Active Company Error", ex);
                throw;
            }
        }

        public string GetActiveCompanyName()
        {
            _sessionContext.SetContext();
            return _application.ActiveCompany.Name;
        }

        public string ClientPath
        {
            get
            {
                // The value is read through reflection on the Application type and converted with
                // the Visual Basic Conversions helpers; ActiveUserName and ActiveUserNumber follow
                // the same pattern.
                return Conversions.ToString(typeof(Application).GetProperty("ClientPath",
                    BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance).GetValue(_application,
                    null));
            }
        }

        public string ActiveUserName
        {
            get
            {
                return Conversions.ToString(typeof(Application).GetProperty("ActiveUserName",
                    BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance).GetValue(_application,
                    null));
            }
        }

        public int ActiveUserNumber
        {
            get
            {
                return Conversions.ToInteger(typeof(Application).GetProperty("ActiveUserNumber",
                    BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance).GetValue(_application,
                    null));
            }
        }


        public int SageVersion => Application.VersionMajor;
        public int SageBuildVersion => Application.VersionBuild;

        public List<CompanyDetailDTO> GetAvailableCompanies()
        {
            // After the first call the cached list is returned without restoring the session
            // context. Later connects or company changes do not refresh it.
            if (_availableCompanies == null)
            {
                _sessionContext.SetContext();
                _availableCompanies = GetApplication().Companies.ConvertToCompanyList();
                return _availableCompanies;
            }

            return _availableCompanies;
        }

        public bool Connect()
        {
            try
            {
                logger.Debug("Getting Connect method from Application");

                // since database credentials are supplied by connector, actual connect of sage system must happen in a way without user involvement -> access method "Copnnect" via reflection 
                MethodInfo methodConnect =
                    GetApplication().GetType().GetMethod("Connect", BindingFlags.Instance | BindingFlags.Public,
                        null, new Type[] { }, null);

                if (methodConnect == null)
                {
                    logger.Debug("Unable to find Connect method from Application");
                    throw new Exception("Connect - Method not found");
                }

                // Any exception thrown inside Sage's Connect surfaces wrapped in a
                // TargetInvocationException, which the handler below logs and rethrows.
                methodConnect.Invoke(GetApplication(), null);

                // Must follow the connect call, because the principal captured here is what
                // SetContext restores for every later call.
                _sessionContext.CacheContext();
                logger.Info("Connected to Sage 200.");
                logger.Debug("Current principal type " + Thread.CurrentPrincipal.GetType().FullName);
                logger.Debug("Available companies: " + GetApplication().Companies.Count.ToString());
                logger.Debug("Client Path:" + ClientPath + " ");
                return true;
            }
            catch (Exception ex)
            {
                logger.Error("Sage 200 Connect Error", ex);
                throw;
            }
        }
    }
}
