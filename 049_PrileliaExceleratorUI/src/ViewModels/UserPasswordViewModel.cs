/*
 * Drives a login dialog through its credential-entry, company-choice, busy and error states, while
 * the caller supplies the actual login, company selection, cancellation and password storage as
 * delegates. Login reads the password through GetPassword and runs LoginHandler while busy. It
 * then calls AfterLoginHandler on success, or shows the error and calls LoginFailedHandler on
 * failure. SetEnterLogin, SetEnterCompany, SetIsBusy and SetErrorMessage each set a group of
 * visibility and enable flags, and the busy-ellipse flag also starts or stops FaderStoryboard. A
 * change of IsAuthenticated refreshes the company and button bindings and hides the busy ellipse.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Prilelia.API.Types.Models;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class UserPasswordViewModel : UserPasswordViewModelBase
    {
        /// <summary>
        /// SetPassword receives every new Password value. GetPassword is read at the start of Login
        /// and replaces Password.
        /// </summary>
        public Action<string> SetPassword;
        public Func<string> GetPassword;
        private bool showRememberMe;
        private bool enableRememberMe;
        private IPrileliaCommand _loginCommand;
        private bool _isBusy;
        private bool loginButtonVisibility;
        private bool cancelButtonVisibility;
        private bool showLoginDetails;
        private bool _showCompany;
        private bool _showBusyEllipse;
        private bool _companyButtonEnabled;
        private bool _okButtonEnabled;
        private bool _isEnabled = true;
        private ICommand _selectCompanyCommand;
        private ICommand _cancelCommand;
        public bool NoUserNameAndPasswordInput = false;

        /// <summary>
        /// The credentials are copied from the given instance by the base constructor before the
        /// subscriptions below are made, so that copy triggers none of them.
        /// </summary>
        public UserPasswordViewModel(UserPasswordViewModelBase userPasswordViewModelBase) : base(
            userPasswordViewModelBase)
        {
            Initialise();
        }

        public UserPasswordViewModel()
        {
            Initialise();
        }

        private void Initialise()
        {
            PropertyChangedSubscription.Create(this, "IsAuthenticated", (_, e) =>
            {
                RaiseOnPropertyChanged("ShowCompany");
                RaiseOnPropertyChanged("LoginButtonVisibility");
                RaiseOnPropertyChanged("CancelButtonVisibility");
                // Writes the field and raises the notification by hand, bypassing the
                // ShowBusyEllipse setter, so FaderStoryboard is not stopped here.
                _showBusyEllipse = false;
                RaiseOnPropertyChanged("ShowBusyEllipse");
            });

            PropertyChangedSubscription.Create(this, "UserName", (_, e) =>
            {
                // LoginCommand can only run with a non-blank UserName, so its can-execute state is
                // re-checked on every change.
                LoginCommand.RaiseCanExecuteChanged();
            });

            PropertyChangedSubscription.Create(this, "Password", (_, e) =>
            {
                // This also fires when Login assigns Password from GetPassword, so the value read
                // back is passed straight on to SetPassword.
                SetPassword?.Invoke(Password);
            });

            CancelButtonCaption = "Cancel";
        }

        private CompanyDetailDTO _selectedCompany;
        private string cancelButtonCaption;


        /// <summary>
        /// Picks the first company whose Name equals Company, with null treated as empty on both
        /// sides. For example, Company "B" with names A and B selects B, and a null Company matches
        /// a company with a null name. If nothing matches and nothing was selected before, the
        /// first company is used; an existing selection is kept otherwise.
        /// </summary>
        public void SetSelectedCompany()
        {
            if (Companies != null)
            {
                foreach (var company in Companies)
                {
                    if ((company.Name ?? "") == (Company ?? ""))
                    {
                        SelectedCompany = company;
                        break;
                    }

                    if (company.Name == Company)
                        SelectedCompany = company;
                }

                if (SelectedCompany == null && Companies.Count > 0)
                    SelectedCompany = Companies[0];
            }
        }

        /// <summary>
        /// LoginHandler is called with the user name, the password and the remember-me flag, and
        /// its result decides between the success and error paths in Login.
        /// </summary>
        public Func<string, string, bool, System.Threading.Tasks.Task<LoginResult>> LoginHandler { get; set; }
        public Action<UserPasswordViewModel, LoginResult> AfterLoginHandler { get; set; }
        public Action<string> LoginFailedHandler { get; set; }

        public Func<bool> SelectCompanyHandler { get; set; }
        public Action CancelHandler { get; set; }

        /// <summary>
        /// The ShowBusyEllipse setter also calls Begin on the storyboard, and clearing Message
        /// removes any earlier error text.
        /// </summary>
        public void StartEllipseAnimation()
        {
            FaderStoryboard.Begin();
            ShowBusyEllipse = true;
            Message = null;
        }

        public bool ShowRememberMe
        {
            get => showRememberMe;
            set => SetPropertyValue(value, ref showRememberMe);
        }

        public bool EnableRememberMe
        {
            get => enableRememberMe;
            private set => SetPropertyValue(value, ref enableRememberMe);
        }

        public string RememberMeCaption => "Remember me?";

        /// <summary>
        /// Created on first read. The command can only execute while UserName is not blank.
        /// </summary>
        public IPrileliaCommand LoginCommand => _loginCommand ?? (_loginCommand = new AsyncCommand(async _ =>
        {
            await this.Login();
        }, _ => !string.IsNullOrWhiteSpace(UserName)));


        /// <summary>
        /// The credential-entry state: login details, login and cancel buttons shown, company
        /// choice hidden, and the cancel caption reset to "Cancel" after an error.
        /// </summary>
        public void SetEnterLogin()
        {
            IsBusy = false;
            ShowCompany = false;
            ShowLoginDetails = true;
            ShowBusyEllipse = false;
            ShowRememberMe = true;
            OKButtonEnabled = true;
            LoginButtonVisibility = true;
            CancelButtonVisibility = true;
            CancelButtonCaption = "Cancel";
        }

        /// <summary>
        /// The company-choice state: the company list is shown and the login button and login
        /// details are hidden.
        /// </summary>
        public void SetEnterCompany()
        {
            IsBusy = false;
            ShowCompany = true;
            ShowLoginDetails = false;
            ShowBusyEllipse = false;
            ShowRememberMe = true;
            CompanyButtonEnabled = true;
            LoginButtonVisibility = false;
            CancelButtonVisibility = true;

            /* Restore the last chosen company */
            SetSelectedCompany();
        }

        /// <summary>
        /// Cancel stays visible while busy only if ShowCancelButtonWhenBusy is set. For example,
        /// with isBusy true and that flag false, Cancel is hidden.
        /// </summary>
        public void SetIsBusy(bool isBusy)
        {
            IsBusy = isBusy;
            ShowBusyEllipse = isBusy;
            EnableRememberMe = !isBusy;
            CancelButtonVisibility = !IsBusy || ShowCancelButtonWhenBusy;
        }

        public bool IsBusy
        {
            get => _isBusy;
            private set => SetPropertyValue(value, ref _isBusy);
        }

        /// <summary>
        /// The error state disables OK, the company button and remember-me, and relabels Cancel as
        /// "Close". LoginFailedHandler is called without a null check, so it must be set.
        /// </summary>
        public void SetErrorMessage(string message)
        {
            IsBusy = false;
            MessageColour = new SolidColorBrush(Colors.Red);
            Message = message;
            ShowBusyEllipse = false;
            CompanyButtonEnabled = false;
            OKButtonEnabled = false;
            EnableRememberMe = false;
            LoginFailedHandler(message);
            CancelButtonVisibility = true;
            CancelButtonCaption = "Close";
        }

        /// <summary>
        /// A blank user name returns a failed result without touching any state or handler. If
        /// LoginHandler throws, SetIsBusy(false) is not reached and the dialog stays in its busy
        /// state.
        /// </summary>
        public async System.Threading.Tasks.Task<LoginResult> Login()
        {
            if (string.IsNullOrWhiteSpace(UserName))
                return new LoginResult {success = false};

            Password = GetPassword();
            SetIsBusy(true);
            var result = await LoginHandler(UserName, Password, RememberMe);
            SetIsBusy(false);

            if (result.success)
                AfterLoginHandler(this, result);
            else
                SetErrorMessage(result.errorMessage);
            return result;
        }


        private void OnCancel()
        {
            CancelHandler();
        }


        public RelayCommand OKCommand { get; set; }

        public bool LoginButtonVisibility
        {
            get => loginButtonVisibility;
            private set => SetPropertyValue(value, ref loginButtonVisibility);
        }

        public bool ShowCancelButtonWhenBusy { get; set; }

        public bool CancelButtonVisibility
        {
            get => cancelButtonVisibility;
            private set => SetPropertyValue(value, ref cancelButtonVisibility);
        }

        public bool ShowLoginDetails
        {
            get { return showLoginDetails; }
            private set
            {
                SetPropertyValue(value, ref showLoginDetails);
            }
        }

        public bool ShowCompany
        {
            get => _showCompany;
            set => SetPropertyValue(value, ref _showCompany);
        }

        /// <summary>
        /// The storyboard is started or stopped on every assignment, and a null storyboard is
        /// skipped.
        /// </summary>
        public bool ShowBusyEllipse
        {
            get => _showBusyEllipse;
            private set
            {
                SetPropertyValue(value, ref _showBusyEllipse);
                if (value)
                    FaderStoryboard?.Begin();
                else
                    FaderStoryboard?.Stop();
            }
        }

        public bool CompanyButtonEnabled
        {
            get => _companyButtonEnabled;
            private set => SetPropertyValue(value, ref _companyButtonEnabled);
        }

        public bool OKButtonEnabled
        {
            get => _okButtonEnabled;
            private set => SetPropertyValue(value, ref _okButtonEnabled);
        }

        public bool IsEnabled => _isEnabled;


        /// <summary>
        /// Created on first read. It needs a non-null SelectedCompany, copies that company's name
        /// into Company, shows the busy state, and stores the handler's result in IsAuthenticated,
        /// whose subscription then updates the buttons and hides the ellipse.
        /// </summary>
        public ICommand SelectCompanyCommand
        {
            get
            {
                if (_selectCompanyCommand == null)
                    _selectCompanyCommand = new RelayCommand(_ =>
                    {
                        Company = SelectedCompany.Name;
                        SetIsBusy(true);
                        IsAuthenticated = SelectCompanyHandler();

                    });

                return _selectCompanyCommand;
            }
        }

        /// <summary>
        /// Calls CancelHandler first and only then clears IsAuthenticated, which fires the
        /// IsAuthenticated subscription.
        /// </summary>
        public ICommand CancelCommand
        {
            get
            {
                if (_cancelCommand == null)
                    _cancelCommand = new RelayCommand(o =>
                    {
                        CancelHandler();
                        IsAuthenticated = false;
                    });

                return _cancelCommand;
            }
        }

        public Storyboard FaderStoryboard { get; set; }

        private ObservableCollection<CompanyDetailDTO> _companies = new ObservableCollection<CompanyDetailDTO>();

        /// <summary>
        /// A replacement list selects its first company only when nothing is selected yet.
        /// Assigning null throws when Count is read.
        /// </summary>
        public ObservableCollection<CompanyDetailDTO> Companies
        {
            get => _companies;
            set
            {
                _companies = value;
                RaiseOnPropertyChanged("Companies");

                if (SelectedCompany == null && _companies.Count > 0)
                    SelectedCompany = _companies[0];
            }
        }

        public CompanyDetailDTO SelectedCompany
        {
            get => _selectedCompany;
            set => SetPropertyValue(value, ref _selectedCompany);
        }

        public string CancelButtonCaption {
            get => this.cancelButtonCaption;

            set
            {
                this.SetPropertyValue<string>(value, ref cancelButtonCaption);
            }
        }
    }
}
