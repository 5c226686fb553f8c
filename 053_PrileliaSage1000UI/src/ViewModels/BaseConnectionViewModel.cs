/*
 * Holds the connection settings edited in a database connection dialog and keeps one flag,
 * IsMandatoryFieldsValid, that says whether the form is complete enough to use. Derived classes
 * supply the load and save work through LoadConnectionTask and SaveConnectionTask.
 * LoadConnectionSettings runs the load under the base class's monitoring and posts its errors to
 * the status list. Every status-list change, and every change to UserName or UseTrustedConnection,
 * recomputes the flag from the current validation results, so it follows both field validation and
 * the login choice.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.Services;

namespace Prilelia.Sage1000.UI.ViewModels
{
    /// <summary>
    /// Abstract base; the generic subclass adds the Test and Save commands and builds the model
    /// sent to the service.
    /// </summary>
    public abstract class BaseConnectionViewModel : ValidationWithAsyncViewModel
    {
        private bool _isMandatoryFieldsValid;
        private string _header;
        private string _Server;
        private string _Database;
        private string _userName;
        private SecureString _Password;
        private bool _useTrustedConnection;
        private bool _savePassword;
        private bool _multiSubnetFailover;
        /// <summary>
        /// Supplied by derived classes; its args carry the ValidationResults posted after the load,
        /// and its returned model is not used by LoadConnectionSettings itself.
        /// </summary>
        protected abstract Func<TaskServiceArgs, Task<DBConnectionModel>> LoadConnectionTask { get; }
        protected abstract Func<TaskServiceArgs, Task> SaveConnectionTask { get; }

        public virtual ISage1000ConnectionService Sage1000ConnectionService { get; set; }
        /// <summary>
        /// Set to true just before the load delegate is awaited and back to false after its errors
        /// are posted.
        /// </summary>
        protected bool IsLoadingSettings;


        public async Task LoadConnectionSettings()
        {
            await RunMonitoredAsyncBeforeWindow(async serviceArgs =>
                                                    {
                                                        IsLoadingSettings = true;
                                                        await LoadConnectionTask(serviceArgs);
                                                        // Load errors are posted under the key
                                                        // "LoadConnectionParamsAsync", and posting them also
                                                        // recomputes IsMandatoryFieldsValid through the
                                                        // override below.
                                                        AdjustStatusList("LoadConnectionParamsAsync", CreateValidationResultsFromErrorList(serviceArgs.ValidationResults));
                                                        IsLoadingSettings = false;
                                                    }, new TaskServiceArgs());

        }

        /// <summary>
        /// Copies a loaded model into the bound properties so their setters raise notifications and
        /// run their checks; IntegratedSecurity maps to UseTrustedConnection.
        /// </summary>
        protected virtual void CopyFromServiceResult(DBConnectionModel res)
        {
            Server = res.Server;
            Database = res.Database;
            UserName = res.UserName;
            Password = res.Password;
            UseTrustedConnection = res.IntegratedSecurity;
            SavePassword = res.SavePassword;
            MultiSubnetFailover = res.MultiSubnetFailover;
        }


        public bool IsMandatoryFieldsValid
        {
            get { return _isMandatoryFieldsValid; }
            set { SetPropertyValue(value, ref _isMandatoryFieldsValid, "IsMandatoryFieldsValid"); }
        }

        private bool MandatoryFieldsCompleted()
        {
            // True when no property holds a result whose exact type is
            // MandatoryFieldValidationResult (GetType is compared, so subclasses do not match) and
            // a login is given. For example, Server and Database filled but UserName blank and
            // UseTrustedConnection false gives false; setting UseTrustedConnection to true then
            // gives true.
            return !_validationResults.Select(err => err.Value).Any(x => x.Any(y => y.GetType() == typeof(MandatoryFieldValidationResult))) &&
                (!string.IsNullOrWhiteSpace(UserName) || UseTrustedConnection);
        }

        protected override void AdjustStatusList(string propertyName, IEnumerable<ValidationResult> errorsToAdd)
        {
            base.AdjustStatusList(propertyName, errorsToAdd);
            // Recomputed after every status change so the flag reflects the updated
            // _validationResults.
            IsMandatoryFieldsValid = MandatoryFieldsCompleted();
        }

        public string Header
        {
            get { return _header; }
            set { SetPropertyValue(value, ref _header, "Header"); }
        }
        public string Server
        {
            get { return _Server; }
            set { SetAndValidateMandatoryString(value, ref _Server, "A server must be entered", "Server"); }
        }

        public string Database
        {
            get { return _Database; }
            set { SetAndValidateMandatoryString(value, ref _Database, "A database name must be entered", "Database"); }
        }

        public string UserName
        {
            get { return _userName; }
            set
            {
                SetPropertyValue(value, ref _userName, "UserName");
                // UserName has no mandatory check of its own, so the flag is recomputed here; a
                // blank name passes only with a trusted connection.
                IsMandatoryFieldsValid = MandatoryFieldsCompleted();
            }
        }

        public SecureString Password
        {
            get { return _Password; }
            set { SetPropertyValue(value, ref _Password, "Password"); }
        }

        private string SecureStringToString(SecureString value)
        {
            IntPtr valuePtr = IntPtr.Zero;
            try
            {
                valuePtr = Marshal.SecureStringToGlobalAllocUnicode(value);
                return Marshal.PtrToStringUni(valuePtr);
            }
            finally
            {
                Marshal.ZeroFreeGlobalAllocUnicode(valuePtr);
            }
        }



        public bool UseTrustedConnection
        {
            get { return _useTrustedConnection; }
            set
            {
                SetPropertyValue(value, ref _useTrustedConnection, "UseTrustedConnection");
                IsMandatoryFieldsValid = MandatoryFieldsCompleted();
            }
        }

        public bool SavePassword
        {
            get { return _savePassword; }
            set { SetPropertyValue(value, ref _savePassword, "SavePassword"); }
        }

        public bool MultiSubnetFailover
        {
            get { return _multiSubnetFailover; }
            set { SetPropertyValue(value, ref _multiSubnetFailover, "MultiSubnetFailover"); }
        }

    }

}
