/*
 * Holds the credentials and login status of the login dialog: user name, password, company,
 * remember-me and auto-login flags, authentication state, and a coloured status message. Every one
 * of these except AutoLogin raises change notifications. CopyFrom lets a derived dialog start from
 * the values of another instance.
 */
using System.Windows.Media;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class UserPasswordViewModelBase : BaseViewModel
    {
        public UserPasswordViewModelBase()
        {
        }

        /// <summary>
        /// Copy constructor; a null source throws inside CopyFrom.
        /// </summary>
        public UserPasswordViewModelBase(UserPasswordViewModelBase copyFrom)
        {
            CopyFrom(copyFrom);
        }

        /// <summary>
        /// Copies the five credential values only. IsAuthenticated, Message and MessageColour keep
        /// their own values, and each assignment raises its own change notification.
        /// </summary>
        public void CopyFrom(UserPasswordViewModelBase copyFrom)
        {
            UserName = copyFrom.UserName;
            Password = copyFrom.Password;
            Company = copyFrom.Company;
            RememberMe = copyFrom.RememberMe;
            AutoLogin = copyFrom.AutoLogin;
        }

        private string _userName;

        public string UserName
        {
            get => _userName;
            set => SetPropertyValue(value, ref _userName);
        }

        private string _password;
        public string Password
        {
            get => _password;
            set => SetPropertyValue(value, ref _password);
        }

        private string _company;

        public string Company
        {
            get => _company;
            set => SetPropertyValue(value, ref _company);
        }

        private bool _rememberMe;

        public bool RememberMe
        {
            get => _rememberMe;
            set => SetPropertyValue(value, ref _rememberMe);
        }

        /// <summary>
        /// AutoLogin is a plain field, so it raises no change notification.
        /// </summary>
        public bool AutoLogin;

        private bool _isAuthenticated;

        /// <summary>
        /// The derived login view model listens for changes of this property to refresh its company
        /// and button bindings.
        /// </summary>
        public bool IsAuthenticated
        {
            get => _isAuthenticated;
            set => SetPropertyValue(value, ref _isAuthenticated);
        }

        private string _message;

        public string Message
        {
            get => _message;
            set => SetPropertyValue(value, ref _message);
        }

        private Brush _messageColour;

        public Brush MessageColour
        {
            get => _messageColour;
            set => SetPropertyValue(value, ref _messageColour);
        }



    }
}
