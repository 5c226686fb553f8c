/*
 * Runs a modal login dialog for a Sage application connection. Saved credentials are loaded in the
 * background and used to connect and list companies while the window plays its intro; afterwards
 * the code either enters a company or shows the error. Handlers placed on the view model link
 * cancel, company selection, manual login and failure back to the window and the base-class
 * services. After the dialog closes, the news page is shown if its fetch ended within five
 * seconds, and the view model is returned for the caller to inspect.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Models;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.LoginUI;
using ISageApplication = Prilelia.Sage200.Server.Types.ISageApplication;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.UI
{
    public class LoginController : LoginControllerBase
    {
        public LoginController(ISettingsService newsSettingsService, IApplicationConnectionSettingsService userPwdSettingsService, ISageApplication sageApplication)
            : base(newsSettingsService, userPwdSettingsService, sageApplication)
        { }

        /// <summary>
        /// Blocks until the dialog closes, either by Close on cancel or by Hide after a successful
        /// login; the returned view model has IsAuthenticated set only if AfterLoginHandler ran.
        /// </summary>
        public UserPasswordViewModelBase Logon()
        {
            LoginResult loginResult;
            Task<(LoginResult, UserPasswordViewModelBase)> loginTask = null;
            var source = new CancellationTokenSource();
            var getWebPageAndSettingsTask = NewsPageHelper.GetWebPageAndSettings(NewsSettingsFileName, NewsWebPage, _newsSettingsService);
            var userPwdVM = new UserPasswordViewModel();
            // Credentials load on the thread pool, and the continuation tries them at once,
            // pairing the outcome with the credentials so the intro handler can copy them in on
            // success.
            var userPasswordTask = Task.Factory.StartNew(() => { return _userPwdSettingsService.GetSettings(); });
            loginTask = userPasswordTask.ContinueWith((upwdtsk, t) =>
            {
                var upwd = upwdtsk.Result;
                return (GetCompanies(upwd.UserName, upwd.Password), upwd);
            }, source.Token);

            LoginWindow loginWindow = new LoginWindow();
            var loginControl = new LoginControl(userPwdVM);
            loginWindow.DataContext = userPwdVM;
            loginWindow.HelpWebPage = HelpWebPage;
            loginWindow.LoginContent = loginControl;
            // Busy stays on until the background attempt reports back or a handler clears it.
            userPwdVM.SetIsBusy(true);

            // Handlers must be set before the dialog opens, because EnterCompany, reached from the
            // intro handler, calls SelectCompanyHandler.
            SetViewModelHandlers(loginWindow);

            loginWindow.IntroComplete += (o) =>
            {
                // Scheduled on the UI synchronization context so view model updates happen on the
                // window's thread; if the login task already finished, this runs straight after
                // the intro.
                loginTask.ContinueWith((taskRes) =>
                {
                    loginResult = taskRes.Result.Item1;
                    var userPassword = taskRes.Result.Item2;
                    if (loginResult.success)
                    {
                        userPwdVM.CopyFrom(userPassword);
                        // EnterCompany connects and fetches the company list again, using the
                        // copied credentials.
                        EnterCompany(userPwdVM);
                    }
                    else
                    {
                        userPwdVM.SetErrorMessage(loginResult.errorMessage);
                    }
                }, TaskScheduler.FromCurrentSynchronizationContext());
            };
            loginWindow.ShowDialog();

            // For example, if the news fetch needs six seconds, Wait returns false and the page is
            // not shown.
            TimeSpan timeout = TimeSpan.FromMilliseconds(5000);
            if (getWebPageAndSettingsTask.Wait(timeout))
            {
                ShowWebPage(getWebPageAndSettingsTask);
            }
            return userPwdVM;
        }

        protected virtual void SetViewModelHandlers(LoginWindow loginWindow)
        {
            var loginControl = (LoginControl)loginWindow.LoginContent;
            // The cast assumes the control's DataContext is a UserPasswordViewModel; anything else
            // throws InvalidCastException.
            var userPwdVM = (UserPasswordViewModel)loginControl.DataContext;       // get the back door to the VM
            userPwdVM.CancelHandler = () =>
            {
                loginWindow.Close();
            };
            userPwdVM.SelectCompanyHandler = () =>
            {
                _sageApplication.SetActiveCompany(userPwdVM.Company, string.Empty);
                if (userPwdVM.AutoLogin)
                {
                    if (string.IsNullOrWhiteSpace(userPwdVM.UserName))
                    {
                        userPwdVM.SetErrorMessage("User name required");
                        userPwdVM.SetEnterLogin();
                        userPwdVM.SetIsBusy(false);
                        return false;
                    }

                    userPwdVM.SetIsBusy(true);
                    // Blocking on Result is possible here because LoginHandler uses
                    // ConfigureAwait(false), so its completion does not need this thread's
                    // context.
                    var loginRes = userPwdVM.LoginHandler(userPwdVM.UserName, userPwdVM.Password, userPwdVM.RememberMe).Result;     // so when this returns all will be complete.
                    userPwdVM.SetIsBusy(false);
                    if (loginRes.success)
                    {
                        userPwdVM.AfterLoginHandler(userPwdVM, loginRes);
                    }
                    else
                    {
                        userPwdVM.SetErrorMessage(loginRes.errorMessage);
                    }
                    return loginRes.success;
                }
                // Without auto-login, choosing a company only moves the view to the credentials
                // step.
                userPwdVM.SetEnterLogin();
                userPwdVM.SetIsBusy(false);
                return false;
            };
            userPwdVM.AfterLoginHandler = (f, loginResult) =>       // successful login... hang on to the credentials, set authenticated and exit the login loginWindow.
            {
                f.IsAuthenticated = loginResult.success;        // this returns the login to the caller letting them know that this login was SUCCESSFUL!
                AfterLogin(loginWindow);
            };
            userPwdVM.LoginHandler = async (string userName, string password, bool rememberMe) =>
            {
                return await Task.Run(() =>
                {
                    LoginResult res;
                    try
                    {
                        var connected = _sageApplication.Connect(userName, password);
                        // Settings are saved only when remember-me is ticked and Connect returned
                        // true.
                        if (rememberMe & connected)    // worked
                        {
                            _userPwdSettingsService.SaveSettings(userPwdVM);
                        }
                        res = new LoginResult() { success = connected };
                    }
                    catch (Exception ex)
                    {
                        // Unlike GetCompanies, the full exception text, including the stack trace,
                        // becomes the message.
                        res = new LoginResult { success = false, errorMessage = ex.ToString() };
                    }
                    return res;
                }).ConfigureAwait(false);
            };
            userPwdVM.LoginFailedHandler = (s) =>
            {
                loginWindow.Fail();
            };
        }

        protected LoginResult EnterCompany(UserPasswordViewModel userPwdVM)
        {
            var loginResult = GetCompanies(userPwdVM.UserName, userPwdVM.Password);
            if (loginResult.success)
            {
                // A single company is picked automatically; with auto-login the Company already on
                // the view model is kept. With three companies and no auto-login, the list is
                // filled for the user to choose.
                if (loginResult.companies.Count == 1 || userPwdVM.AutoLogin)
                {
                    if (!userPwdVM.AutoLogin)
                    {
                        userPwdVM.Company = loginResult.companies[0].Name;
                    }
                    userPwdVM.SelectCompanyHandler();
                }
                else
                {
                    foreach (var company in loginResult.companies)
                    {
                        userPwdVM.Companies.Add(company);
                    }
                    userPwdVM.SetEnterCompany();
                }
            }
            else
            {
                userPwdVM.SetErrorMessage(loginResult.errorMessage);
            }
            return loginResult;
        }

        private LoginResult GetCompanies(string user, string password)
        {
            var result = new LoginResult();
            try
            {
                // The returned flag is ignored, so success depends only on no exception being
                // thrown by Connect or GetAvailableCompanies.
                var connected = _sageApplication.Connect(user, password);               // throws an error here.
                result.companies = _sageApplication.GetAvailableCompanies();
                result.success = true;
                return result;
            }
            catch (Exception ex)
            {
                // The inner exception's message is preferred, because it usually holds the
                // underlying cause.
                result.errorMessage = ex.InnerException == null ? ex.Message : ex.InnerException.Message;
                result.success = false;
                return result;
            }
        }

        protected void AfterLogin(LoginWindow frmLogin)
        {
            // Hiding the window ends ShowDialog, so Logon resumes with the authenticated view
            // model.
            frmLogin.Hide();
        }
    }
}
