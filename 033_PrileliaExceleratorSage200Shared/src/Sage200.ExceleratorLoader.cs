/*
 * Builds the Excel ribbon for the Sage200 modules. It adds Login and Logout buttons, a company
 * drop-down and a CRM Settings button alongside the base menu. The login handler authenticates
 * through AuthenticationProvider, fills the drop-down and stores the chosen company in the shared
 * product state under "MenuSelectedCompany". EnableDisableButtons switches between the logged-out
 * layout and the logged-in layout, and also sets whether the module groups are visible. Changing
 * the company publishes CompanyChangedEvent and writes the company into the saved authentication
 * settings. The session and the SageApplication are static and created lazily, so every loader
 * instance shares them.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Threading.Tasks;
using AddinExpress.MSO;
using Autofac;
using Autofac.Events;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Models;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Sage200.Authentication.Core;
using Prilelia.Excelerator.Sage200.Standard.CRM;
using Prilelia.Excelerator.Sage200.Standard.Core;
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.Standard;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Microsoft.Office.Interop.Excel;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Shared
{
    /// <summary>
    ///     sage 200 excel Add-In.
    /// </summary>
    public class Sage200ExceleratorLoader : StandardExceleratorLoaderBase
    {
        /// <summary>
        /// Guards the Disposed subscription so that repeated CreateMenuItems calls still attach
        /// OnRibbonDisposed only once.
        /// </summary>
        private bool _disposedHandlerAdded;
        /// <summary>
        /// The placeholder is filled by InternalGetCaption. With one excelerator it becomes
        /// "Excelerators", and with more than one a prefix is inserted before that word.
        /// </summary>
        private const string Caption = "{0}Excelerators";      
        private ADXRibbonButton _loginRibbonButton;
        private ADXRibbonButton _logoutRibbonButton;
        private ADXRibbonDropDown _adxCompanyDropDown;
        private string _menuSelectedCompany;
        /// <summary>
        /// This field and the session context are static, so they are shared by all instances.
        /// GetSageApplication and GetSessionContext each create them on first use.
        /// </summary>
        private static Prilelia.API.Types.Interfaces.ISageApplication _sageApplication;
        private static ISessionContext _sessionContext;
        private readonly IProductState _productState;
        /// <summary>
        /// Set by EnableDisableButtons to the opposite of its argument, so it is true only in the
        /// logged-in layout.
        /// </summary>
        private bool _defaultGroupVisibility;

        protected override string ControlGroup()
        {
            return "Sage200Group_{0}";
        }

        /// <summary>
        ///     Gets the ribbon caption.
        /// </summary>
        protected override string RibbonCaption
        {
            get { return InternalGetCaption(); }
        }

        /// <summary>
        ///     Gets Tag prefix.
        /// </summary>
        protected override string TagPrefix
        {
            get { return "Sage200Excelerator"; }
        }

        /// <summary>
        ///     Gets Command bar popup caption.
        /// </summary>
        protected override string CommandBarPopupCaption
        {
            get { return InternalGetCaption(); }
        }

        protected override bool DefaultGroupVisibility
        {
            get { return _defaultGroupVisibility;}
        }

        /// <summary>
        ///     Gets Caption.
        /// </summary>
        /// <returns>The string.</returns>
        private string InternalGetCaption()
        {
            return !HasMoreThanOneExcelerators ? string.Format(Caption, string.Empty) : string.Format(Caption, "Sage 200 ");
        }

        public Sage200ExceleratorLoader(IPaneProvider panesProvider, IAssemblyLoader assemblyLoader, IExConfiguration eExConfiguration, ModuleRibbonLoader moduleRibbonLoader,IEventPublisher eventPublisher,IProductState productState, IModuleOrderProvider moduleOrderProvider) : base(panesProvider, assemblyLoader, eExConfiguration, moduleRibbonLoader, eventPublisher, moduleOrderProvider)
        {
            // A null product state is rejected at once, because the login, CRM and company-change
            // paths all use it.
            _productState = productState ?? throw new ArgumentNullException(nameof(productState));
        }

        /// <summary>
        ///     Create menu.
        /// </summary>
        /// 
        protected override void CreateMenuItems()
        {
            // If the tab is missing or hidden, no Sage200 controls are created and the button
            // fields stay null.
            if (ExceleratorRibbonTab == null || !ExceleratorRibbonTab.Visible) return;

            _loginRibbonButton = CreateRibbonButton("Login", "Connect to Sage 200", 15, false, ClickHandler);
            _logoutRibbonButton = CreateRibbonButton("Logout", "Disconnect from Sage 200", 16, false, ClickHandler);
            _adxCompanyDropDown = CreateCompanySelectionDropDown();
            // The login, logout and company controls are added before the base menu items, and CRM
            // Settings is added after them.
            base.CreateMenuItems();
            CreateRibbonButton("CRM Settings", "Set CRM web service and login details", 2, false, OnCRMSettings);

            // Removing the handler before adding it leaves exactly one subscription, even if the
            // flag was never set.
            if (_disposedHandlerAdded || ExceleratorRibbonTab == null) return;
            ExceleratorRibbonTab.Disposed -= OnRibbonDisposed;
            ExceleratorRibbonTab.Disposed += OnRibbonDisposed;
            _disposedHandlerAdded = true;
            
        }

        private void OnCRMSettings(object sender, IRibbonControl control, bool pressed)
        {
            var provider = new CrmSettingsEntryProvider(_productState);
            provider.ShowSettings();
        }

        private ADXRibbonDropDown CreateCompanySelectionDropDown()
        {
            // The Id joins TagPrefix, the MenuOptions index and the current ControlIndex.
            // ControlIndex is then incremented so the next control gets a different Id. The
            // drop-down stays hidden until login.
            var adxCompanyDropDown = new ADXRibbonDropDown(ModuleRibbonLoader.Component)
            {
                SizeString = "wwwwwwwwwwwwwwwwwwww",
                ScreenTip = "Select Sage company",
                SuperTip = "Select the Sage company you are using for the dropdown list",
                Visible = false,
                Ribbons = ADXRibbons.adxrExcelWorkbook,
                Id = TagPrefix + "_" + (int)ExceleratorItemIndex.MenuOptions + "_" + ControlIndex
            };

            AdxExRibbonGroup.Controls.Add(adxCompanyDropDown);
            ControlIndex += 1;

            // A single placeholder item gives the drop-down a selection before any companies
            // exist. The login handler clears it before adding the real companies.
            ADXRibbonItem ri = CreateRibbonDropdownItem(adxCompanyDropDown, "Dummy");
            adxCompanyDropDown.SelectedItemId = ri.Id;

            adxCompanyDropDown.OnAction += CompanyChangeHandler;

            return adxCompanyDropDown;
        }

        private async void CompanyChangeHandler(object sender, IRibbonControl control, string selectedId, int selectedIndex)
        {
            // The selected index is used on the company list, which relies on the drop-down having
            // been filled from that list in the same order during login.
            var companyToLoad = _sageApplication.GetAvailableCompanies()[selectedIndex];

            //check company is not the current one to avoid opening the settings box when a company has not actually changed
            if ((_menuSelectedCompany ?? "") == (companyToLoad.Name ?? "")) return;

            // The whole company object is stored, and only its name is kept locally for the
            // comparison above.
            _productState.Settings["MenuSelectedCompany"] = companyToLoad;

            _menuSelectedCompany = companyToLoad.Name;

            // What was cached for the company before goes.
            EventPublisher.Publish(new Prilelia.Sage200.Types.CompanyChangedEvent());

            var settingsService = new AuthenticationSettingsService();
            // The settings are loaded on a background task. The continuation then writes the
            // selected company name into them and saves them.
            var task = Task.Factory.StartNew(() => settingsService.GetSettings());
            var cancellationTokenSource = new CancellationTokenSource();

            await task.ContinueWith((upwdtsk, _) =>
            {
                UserPasswordViewModelBase upwd = upwdtsk.Result;
                upwd.Company = _menuSelectedCompany;
                settingsService.SaveSettings(upwd);
            }, cancellationTokenSource.Token, cancellationTokenSource.Token).ConfigureAwait(false);
        }

        /// <summary>
        ///     Load ribbon.
        /// </summary>
        public override void LoadRibbon()
        {
            // The image list is set before the base ribbon loads. EnableDisableButtons(true) then
            // starts in the logged-out layout, with Login shown, Logout and the drop-down hidden,
            // and the module groups hidden.
            SetCustomImageList();
            base.LoadRibbon();
            EnableDisableButtons(true);
        }

        private void SetCustomImageList()
        {
            //Unlike the icons within the buttons of the togglegroups, the other icons are 32x32 pxs
            CustomImageList.ImageSize = new System.Drawing.Size(new System.Drawing.Point(32, 32));
            // Every module definition shares the same 32x32 image list.
            foreach (ExceleratorModuleDef moduleDef in ModuleDefinitionList)
                moduleDef.CustomImageList = CustomImageList;
        }

        private void CommandBarButtonHandler(object sender)
        {
            InternalLoginHandler(sender);
        }

        private void ClickHandler(object sender, IRibbonControl control, bool pressed)
        {
            InternalLoginHandler(sender);
        }

        protected override bool CanHandleContextMenu()
        {
            // A visible Login button means no one is logged in, so the user is told and the
            // context menu is refused.
            if (_loginRibbonButton.Visible)
            {
                EventPublisher.Publish(new InformationEvent("You are not logged in. Please login and try again.", "Login error..."));
                return false;
            }

            return true;
        }

        private ISessionContext GetSessionContext()
        {
            if (_sessionContext == null)
                _sessionContext = new SessionContext();

            return _sessionContext;
        }

        private SageApplication GetSageApplication()
        {
            if (_sageApplication == null)
            {
                // An AssemblyResolver is constructed once, just before the first SageApplication
                // is built.
                new AssemblyResolver();
                _sageApplication = new SageApplication(GetSessionContext());            
            }
            
            return (SageApplication)_sageApplication;
        }

        /// <summary>
        ///     Event handler.
        /// </summary>
        /// <param name="sender">Sender.</param>
        private void InternalLoginHandler(object sender)
        {
            try
            {
                // A new provider is built on each click around the shared application and product
                // state.
                var authenticationProvider = new AuthenticationProvider(GetSageApplication(), _productState);
                // The action depends on which button was clicked; any other sender does nothing.
                if (sender.Equals(_loginRibbonButton))
                {
                    var (isAuthenticated, companyDetailDto) = authenticationProvider.Logon();

                    ExceleratorLoader.Logger?.Debug("Logon completed.");

                    // After a successful logon this passes false, which hides Login and shows
                    // Logout and the drop-down.
                    EnableDisableButtons(!isAuthenticated);
                    ChangeTabCaption(isAuthenticated);

                    if (_adxCompanyDropDown != null && isAuthenticated)
                    {
                        //only need to populate the companies here IF it's successfully logged in
                        _adxCompanyDropDown.Items.Clear();
                        var selItem = default(ADXRibbonItem);

                        ExceleratorLoader.Logger?.Debug("Getting companies for the drop down.");
                        var companies = GetSageApplication().GetAvailableCompanies();
                        if (companies != null)
                        {
                            foreach (var theCompany in companies)
                            {
                                ADXRibbonItem adxRibbonItem = CreateRibbonDropdownItem(_adxCompanyDropDown, theCompany.Name);
                                // Names are compared with null treated as empty. If no name
                                // matches the logged-on company, the drop-down selection is left
                                // unset.
                                if ((theCompany.Name ?? "") == (companyDetailDto.Name ?? ""))
                                    selItem = adxRibbonItem;
                            }
                            if (selItem != null)
                                _adxCompanyDropDown.SelectedItemId = selItem.Id;
                        }

                        //enable browsing now we have logged in
                        SetBrowseEnabled(true);

                        _productState.Settings["MenuSelectedCompany"] = companyDetailDto;

                        _adxCompanyDropDown.Visible = true;
                    }
                }
                else if (sender.Equals(_logoutRibbonButton))
                {
                    bool isSuccess = authenticationProvider.Logout();
                    SetBrowseEnabled(false);
                    // A successful logout passes true, which restores the logged-out layout. A
                    // failed logout keeps the logged-in layout and its caption.
                    EnableDisableButtons(isSuccess);
                    ChangeTabCaption(!isSuccess);
                }
            }
            catch (Exception exc)
            {
                // Any failure during login or logout goes to AppExceptionHandler instead of
                // reaching the ribbon.
                AppExceptionHandler(exc);
            }
        }

        protected override string BrowseHelpPage => "https://help.addin-docs.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";

        private void SetActiveCompanyInCompanyDropDown()
        {
            // The first item whose caption matches the selected company becomes the selection. If
            // none matches, the selection does not change.
            int loopTo = _adxCompanyDropDown.Items.Count - 1;
            for (int i = 0; i <= loopTo; i++)
            {
                if ((_adxCompanyDropDown.Items[i].AsRibbonItem.Caption ?? "") == (_menuSelectedCompany ?? ""))
                {
                    _adxCompanyDropDown.SelectedItemId = _adxCompanyDropDown.Items[i].AsRibbonItem.Id;
                    return;
                }
            }
        }

        /// <summary>
        ///     Called after logon/logoff.
        /// </summary>
        /// <param name="isAuthenticated">Whether user is authenticated.</param>
        private void ChangeTabCaption(bool isAuthenticated)
        {
            // The company name in parentheses is added only when the user is authenticated and
            // Excel's version is below 12. For example, a version of "16.0" adds nothing. When the
            // version is exactly 15, the caption is upper-cased.
            string caption = RibbonCaption + " & " + (isAuthenticated && Conversions.ToDouble(((_Application)ExcelApp).Version) < 12d ?  ("(" + _menuSelectedCompany + ")") : "");
            ExceleratorRibbonTab.Caption = Conversions.ToDouble(((_Application)ExcelApp).Version) == 15d ? caption.ToUpper() : caption;
        }

        /// <summary>
        ///     Called to disable buttons once logged on.
        /// </summary>
        /// <param name="value">Value.</param>
        private void EnableDisableButtons(bool value)
        {
            // The buttons are changed only when the tab is visible, but group visibility is
            // updated on every call.
            if (ExceleratorRibbonTab != null && ExceleratorRibbonTab.Visible)
            {
                _loginRibbonButton.Visible = value;
                _logoutRibbonButton.Visible = !value;
                _adxCompanyDropDown.Visible = !value;
            }

            _defaultGroupVisibility = !value;
            SetExceleratorVisibility();
        }

        private void OnRibbonDisposed(object sender, EventArgs e)
        {
            try
            {
                // A hidden Login button means a session is open, so the session is logged out when
                // the ribbon is disposed.
                if (!_loginRibbonButton.Visible)
                {
                    var login = new AuthenticationProvider(GetSageApplication(), _productState);
                    login.Logout();
                }
            }
            catch (Exception)
            {
                //Protect Office from shutting down in case of an exception
            }
        }

        protected override void ShowInfo(IControlContainer infoContainer)
        {
            // The info view is given the module list and the same assembly loader this loader
            // uses.
            var loadInformation = new Sage200LoadInformation(ModuleDefinitionList);
            loadInformation.AssemblyLoader = AssemblyLoader;
            infoContainer.Show(loadInformation);
        }

        protected override string HelpUrl => "https://help.addin-docs.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";
    }
}
