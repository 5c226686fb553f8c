/*
 * Stores the login choices as a settings record under SettingsId through the base JSON settings
 * service. GetSettings maps the stored record onto the login view model, unprotecting the
 * password; SaveSettings maps the view model back, protecting the password first. Both sides build
 * their DataProtection with the same key, SettingsId. Changing that constant therefore loses both
 * the stored record and the ability to read any password already saved.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Sage200.Standard;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.Sage200.Authentication.Core
{
    /// <summary>
    /// The user's Sage 200 login as the login remembers it: user, company and the remember-me and
    /// auto-login choices, kept in the user's "Sage200Authentication" settings; the password is
    /// kept protected for the current Windows user.
    /// </summary>
    public class AuthenticationSettingsService : ExceleratorJsonSettingsService, IApplicationConnectionSettingsService
    {
        /// <summary>
        /// Serves both as the settings id and as the DataProtection key.
        /// </summary>
        private const string SettingsId = "Sage200Authentication";

        /// <summary>
        /// The stored shape: Password holds the protected text, never the plain password.
        /// </summary>
        private class AuthenticationSettings
        {
            public string UserName { get; set; }
            public string Password { get; set; }
            public string Company { get; set; }
            public bool RememberMe { get; set; }
            public bool AutoLogin { get; set; }
        }

        public UserPasswordViewModelBase GetSettings()
        {
            // When nothing is stored, a new record is used, so the strings come back null and both
            // flags false.
            var settings = GetSettings<AuthenticationSettings>(SettingsId, new TaskServiceArgs()) ?? new AuthenticationSettings();
            var password = string.Empty;
            // An empty stored password skips unprotecting, and an empty string is returned.
            if (!string.IsNullOrEmpty(settings.Password))
            {
                try
                {
                    // Any exception thrown here leaves the password empty, while the other fields
                    // are still returned.
                    password = new DataProtection { Key = SettingsId }.UnProtect(settings.Password);
                }
                catch (System.Exception)
                {
                    // Protected by another user or damaged: the user enters it again.
                }
            }
            return new UserPasswordViewModelBase
            {
                UserName = settings.UserName,
                Password = password,
                Company = settings.Company,
                RememberMe = settings.RememberMe,
                AutoLogin = settings.AutoLogin
            };
        }

        public void SaveSettings(UserPasswordViewModelBase userPasswordViewModel)
        {
            // Every field is written as given. A null password is protected as an empty string, so
            // a later read unprotects it to "".
            SaveSettings(SettingsId, new AuthenticationSettings
            {
                UserName = userPasswordViewModel.UserName,
                Password = new DataProtection { Key = SettingsId }.Protect(userPasswordViewModel.Password ?? string.Empty),
                Company = userPasswordViewModel.Company,
                RememberMe = userPasswordViewModel.RememberMe,
                AutoLogin = userPasswordViewModel.AutoLogin
            }, new TaskServiceArgs());
        }
    }
}
