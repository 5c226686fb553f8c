' Extends the base loader to gate modules behind a login. It adds Login, Logout, Change Password,
' Open Template and Options controls to both the command bar popup and the ribbon, plus a company
' drop-down, and routes their clicks to the Internal* methods. A successful login maps each module
' definition to its matching server application and marks it authenticated. It then shows those
' modules and fills the company list, while logout hides the modules and clears per-company
' caches. EnableDisableButtons is called after each login and logout so that control states follow
' AuthenticationProvider.IsAuthenticated.
Imports System.IO
Imports System.Reflection
Imports AddinExpress.MSO
Imports Castle.Windsor
Imports Prilelia.Enterprise.Types
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Cache
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Enterprise.Common
Imports Prilelia.Excelerator.Enterprise.Common.Configuration
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.Excelerator.Enterprise.Common.Forms
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports Prilelia.Excelerator.Forms
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IP.Types
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Relies on both provider properties being assigned before any control handler runs, since nearly
''' every member dereferences AuthenticationProvider without a null check.
''' </summary>
Public Class EnterpriseExceleratorLoader
	Inherits ExceleratorLoader

	Property AuthenticationProvider As IAuthenticationProvider
	Property MessageHeaderProvider As IMessageHeaderProvider

#Region "Buttons & Items"

	Private _adxLoginButton As ADXCommandBarButton
	Private _adxLogoutButton As ADXCommandBarButton
	Private _adxLoginRibbonButton As ADXRibbonButton
	Private _adxLogoutRibbonButton As ADXRibbonButton
	Private _adxChangePasswordButton As ADXCommandBarButton
	Private _adxChangePasswordRibbonButton As ADXRibbonButton
	Private _adxOpenTemplateButton As ADXCommandBarButton
	Private _adxOpenTemplateRibbonButton As ADXRibbonButton
	Private _adxOptionsButton As ADXCommandBarButton
	Private _adxOptionsRibbonButton As ADXRibbonButton
	Private _adxCompanyDropDown As ADXRibbonDropDown
#End Region

	''' <summary>
	''' Filled at login in the same order as the company drop-down items, so CompanyChangeHandler
	''' can index it by the selected item position.
	''' </summary>
	Private _allowedCompanies As IList(Of PrileliaCompanyInterface)
	''' <summary>
	''' Holds the application for the module object currently being created; it is non-null only
	''' around the CreateObjectLogException call.
	''' </summary>
	Private _factoryApplication As ApplicationDetail
	''' <summary>
	''' Guards against attaching the BeforeCreateFactory handler more than once across repeated
	''' logins.
	''' </summary>
	Private _factoryHandlerAdded As Boolean

#Region "Enable/Disable"
	Private Sub EnableDisableButtons()
		' Command bar enabled states are only updated while the command bar is visible. The ribbon Login
		' and Logout buttons toggle visibility instead, so exactly one of them is shown.
		If ExceleratorCommandbar.Visible Then
			_adxLoginButton.Enabled = Not AuthenticationProvider.IsAuthenticated
			_adxOpenTemplateButton.Enabled = AuthenticationProvider.IsAuthenticated
			_adxLogoutButton.Enabled = AuthenticationProvider.IsAuthenticated
			_adxChangePasswordButton.Enabled = AuthenticationProvider.IsAuthenticated
		End If
			' Any exception from the ribbon updates is swallowed, so a failure part way leaves the
			' remaining ribbon states as they were.
			Try
				_adxLoginRibbonButton.Visible = Not AuthenticationProvider.IsAuthenticated
				_adxLogoutRibbonButton.Visible = AuthenticationProvider.IsAuthenticated
				_adxOpenTemplateRibbonButton.Enabled = AuthenticationProvider.IsAuthenticated
				_adxChangePasswordRibbonButton.Enabled = AuthenticationProvider.IsAuthenticated
				_adxCompanyDropDown.Visible = AuthenticationProvider.IsAuthenticated
			Catch ex As Exception
				'Do nothing.
			End Try
	End Sub

	''' <summary>
	''' Only ADXRibbonButton senders are dispatched, matched by reference against the stored
	''' buttons; other sender types are neither handled nor forwarded to the base handler.
	''' </summary>
	Public Overrides Sub RibbonButtonHandler(sender As Object, control As IRibbonControl, pressed As Boolean)
		Dim ribbonDropDown = TryCast(sender, ADXRibbonButton)
		If ribbonDropDown IsNot Nothing Then
			If ribbonDropDown.Equals(_adxLoginRibbonButton) Then
				InternalDoLogin()
				Return
			End If
			If ribbonDropDown.Equals(_adxLogoutRibbonButton) Then
				InternalDoLogout()
				Return
			End If
			If ribbonDropDown.Equals(_adxOptionsRibbonButton) Then
				InternalShowOptions()
				Return
			End If
			If ribbonDropDown.Equals(_adxOpenTemplateRibbonButton) Then
				InternalOpenTemplate()
				Return
			End If
			If ribbonDropDown.Equals(_adxChangePasswordRibbonButton) Then
				InternalChangePassword()
				Return
			End If
			MyBase.RibbonButtonHandler(sender, control, pressed)
		End If
	End Sub
	''' <summary>
	''' Matches command bar buttons by tag, built from ControlGroup; for example, Login matches the
	''' tag "EnterpriseGroup_Login". Unmatched buttons fall through to the base handler.
	''' </summary>
	Public Overrides Sub CommandButtonHandler(sender As Object)
		Dim commandButton = TryCast(sender, ADXCommandBarButton)
		If commandButton IsNot Nothing Then
			Dim tag = commandButton.Tag
			If tag = String.Format(ControlGroup(), "Login") Then
				InternalDoLogin()
				Return
			End If
			If tag = String.Format(ControlGroup(), "Logout") Then
				InternalDoLogout()
				Return
			End If
			If tag = String.Format(ControlGroup(), "Options") Then
				InternalShowOptions()
				Return
			End If
			If tag = String.Format(ControlGroup(), "Open Template") Then
				InternalOpenTemplate()
				Return
			End If
			If tag = String.Format(ControlGroup(), "Change Password") Then
				InternalChangePassword()
				Return
			End If
			MyBase.CommandButtonHandler(sender)
		End If
	End Sub

	''' <summary>
	''' Passes the login ribbon button to the base method as the excluded control in place of the
	''' caller's excludeButton argument.
	''' </summary>
	Public Overrides Sub DisableRibbonButtons(enable As Boolean, excludeButton As Object)
		MyBase.DisableRibbonButtons(enable, _adxLoginRibbonButton)
	End Sub

#End Region
#Region "Command Bar Popup"
	''' <summary>
	''' Appends the four enterprise buttons to the popup after the base buttons have been added.
	''' </summary>
	Protected Overrides Sub AddPopupButtons()
		MyBase.AddPopupButtons()

		_adxLoginButton = CreateButton(_adxExPopup, "Login", "Login", ADXMsoButtonStyle.adxMsoButtonCaption)
		_adxLogoutButton = CreateButton(_adxExPopup, "Logout", "Logout", ADXMsoButtonStyle.adxMsoButtonCaption)

		_adxOpenTemplateButton = CreateButton(_adxExPopup, "Open Template", "Open Template",
			ADXMsoButtonStyle.adxMsoButtonCaption)

		_adxChangePasswordButton = CreateButton(_adxExPopup, "Change Password", "Change Password",
			ADXMsoButtonStyle.adxMsoButtonCaption)
	End Sub
	Protected Overrides Sub LoadPopupForExcelerators(exModDefList As ModuleDefinitionList)
		MyBase.LoadPopupForExcelerators(exModDefList)
	End Sub
	Protected Overrides ReadOnly Property TagPrefix() As String
		Get
			Return "EExcelerator"
		End Get
	End Property

	''' <summary>
	''' Reuses the ribbon caption so the popup and the ribbon group show the same text.
	''' </summary>
	Protected Overrides ReadOnly Property CommandBarPopupCaption() As String
		Get
			Return RibbonCaption
		End Get
	End Property
#End Region


	''' <summary>
	''' Format string with one placeholder for the control name, compared against command bar tags
	''' in CommandButtonHandler.
	''' </summary>
	Protected Overrides Function ControlGroup() As String
		Return "EnterpriseGroup_{0}"
	End Function

#Region "Ribbon Caption"
	Protected Overrides ReadOnly Property RibbonCaption As String
		Get
			Return "Enterprise Excelerator"
		End Get
	End Property
#End Region

	''' <summary>
	''' Runs EnableDisableButtons after the base load so the controls start in the logged-out state.
	''' </summary>
	Public Overrides Sub LoadCommandBar()
		MyBase.LoadCommandBar()
		EnableDisableButtons()
		Utilities.HelpProvider = New HelpProvider()
	End Sub
	Protected Overrides ReadOnly Property DefaultGroupVisibility As Boolean
		Get
			Return False
		End Get
	End Property


	''' <summary>
	''' The company drop-down adds itself to _adxExRibbonGroup and takes ControlIndex values, so
	''' these controls are created before the base items run.
	''' </summary>
	Protected Overrides Sub CreateMenuItems()
		_adxLoginRibbonButton = CreateRibbonButton("Login", "Click to login", RibbonImageSize.RibbonImageSizeLarge, False)
		_adxLogoutRibbonButton = CreateRibbonButton("Logout", "Click to logout", RibbonImageSize.RibbonImageSizeLarge, False)

		_adxCompanyDropDown = CreateCompanyDropdown()

		_adxOptionsRibbonButton = CreateRibbonButton("Options", "Options", RibbonImageSize.RibbonImageSizeSmall, False)

		_adxChangePasswordRibbonButton = CreateRibbonButton("Change Password",
			"Change Password", RibbonImageSize.RibbonImageSizeSmall, False)

		_adxOpenTemplateRibbonButton = CreateRibbonButton("Open Templates",
			"Open Templates", RibbonImageSize.RibbonImageSizeLarge, False)

		MyBase.CreateMenuItems()
	End Sub

	''' <summary>
	''' First pass: each module definition is reset to unauthenticated. For each server application
	''' whose Name equals the module's ApplicationName, the module object is created and its options
	''' provider is bound to that application. The module is marked authenticated, and the
	''' application's options list is rebuilt from the module's own options. Members reached through
	''' CObj are resolved by late binding at run time.
	''' </summary>
	Private Sub MapApplicationWithExceleratorModuleDef()
		For Each m In ModuleDefinitionList.Select(Function(item) CType(item, ExtendedExceleratorModuleDef))
			Dim moduleDef = m
			If (moduleDef Is Nothing) Then
				Throw New Exception("Expected ExtendedExceleratorModuleDef error")
			End If
			moduleDef.IsAuthenticated = False
			'First clear the user from the authentication dao, then set to true when we get new user details..
			For Each application In AuthenticationProvider.Applications.Where(Function(candidate) moduleDef.ApplicationName = candidate.Name)
				Dim application2 = application
				Dim applicationModuleDef = moduleDef
				' The handler is attached before CreateObjectLogException so that the factory
				' receives its ApplicationDetail while the module object is being created.
				' _factoryApplication holds this iteration's value while the object is created.
				_factoryApplication = application2
				If Not _factoryHandlerAdded Then
					' The lambda reads the field, not a captured local, so the single handler
					' always sees the application of the object being created now.
					AddHandler AssemblyLoader.BeforeCreateFactory, Sub(factory)
																	   If _factoryApplication IsNot Nothing Then SetServiceEndpoint(factory, _factoryApplication)
																   End Sub
					_factoryHandlerAdded = True
				End If
				AssemblyLoader.CreateObjectLogException(moduleDef)
				_factoryApplication = Nothing
				If applicationModuleDef.ExObject IsNot Nothing Then
					If Not TypeOf CObj(applicationModuleDef.ExObject).OptionsConfigurationProvider Is ExtendedOptionsConfigurationProvider Then
						CObj(applicationModuleDef.ExObject).OptionsConfigurationProvider = New ExtendedOptionsConfigurationProvider(applicationModuleDef.ExObject)
					End If
					' After the replacement above this test holds whenever ExObject exists, so
					' such modules end up authenticated.
					If TypeOf CObj(applicationModuleDef.ExObject).OptionsConfigurationProvider Is ExtendedOptionsConfigurationProvider Then
						Dim optionsConfigurationProvider = CType(CObj(applicationModuleDef.ExObject).OptionsConfigurationProvider,
							ExtendedOptionsConfigurationProvider)
						optionsConfigurationProvider.ApplicationDetails = application
						CObj(applicationModuleDef.ExObject).OptionsConfigurationProvider.ApplicationName = application.Name
						applicationModuleDef.IsAuthenticated = True
					End If
					application.ApplicationOptions = New ApplicationOptions()
					For Each moduleOption In CObj(applicationModuleDef.ExObject).GetOptions()
						application.ApplicationOptions.Add(New ApplicationOption() With {.Key = moduleOption.Key, .Description = moduleOption.Description})
					Next
				End If
				applicationModuleDef = Nothing
			Next
		Next
		' Second pass: option settings fetched for the applications overwrite the locally built
		' ApplicationOptions, but only where a returned application has a non-null options list.
		Dim applications = AuthenticationProvider.GetOptionSettings(AuthenticationProvider.Applications)
		For Each application In applications
			'First check we have options for this application!
			Dim serverApplication = application
			If serverApplication.ApplicationOptions IsNot Nothing Then
				For Each detail In AuthenticationProvider.Applications.Where(Function(candidate) candidate.Name = serverApplication.Name)
					detail.ApplicationOptions = serverApplication.ApplicationOptions
				Next
			End If
		Next
	End Sub
	''' <summary>
	''' Factories that do not implement the enterprise interface are left untouched.
	''' </summary>
	Private Sub SetServiceEndpoint(factory As IExceleratorFactory, applicationDetail As ApplicationDetail)
		Dim enterpriseExceleratorFactory = TryCast(factory, IEnterpriseExceleratorFactory)
		If enterpriseExceleratorFactory IsNot Nothing Then
			enterpriseExceleratorFactory.ApplicationDetail = applicationDetail
		End If
	End Sub

	''' <summary>
	''' Order matters here: modules must be mapped, and so marked authenticated, before the filtered
	''' list is merged and before SetApplicationUIVisibility shows only authenticated modules.
	''' </summary>
	Private Sub InternalDoLogin()
		AuthenticationProvider.DoLogin()

		EnableDisableButtons()
		If AuthenticationProvider.IsAuthenticated Then
			MapApplicationWithExceleratorModuleDef()
			Dim modDefList = New ModuleDefinitionList()


			modDefList.AddRange(ModuleDefinitionList.Select(Function(m) CType(m, ExtendedExceleratorModuleDef)).Where(Function(m) m.IsAuthenticated).Cast(Of ExceleratorModuleDef)())
			AssemblyDefinitionsDAO.ModuleOrderProvider.MergeList(modDefList)

			SetApplicationUIVisibility(True)


			' Clearing also removes the placeholder item added when the drop-down was created.
			_adxCompanyDropDown.Items.Clear()
			Dim selectedCompanyItem As ADXRibbonItem = Nothing
			'Set the companys... if they exist..
			Dim companyInterfaceProvider = TryCast(AuthenticationProvider, ICompanyListProvider)
			If companyInterfaceProvider IsNot Nothing Then
				_allowedCompanies = companyInterfaceProvider.AllowedCompanies
				For Each prileliaCompanyInterface In _allowedCompanies
					Dim ribbonDropDownItem = CreateRibbonDropdownItem(_adxCompanyDropDown, prileliaCompanyInterface.Description)
					Dim soapHeader = MessageHeaderProvider.GetHeader()
					' The item whose company equals the message header's current company becomes
					' the selection; if none match, the drop-down keeps whatever selection it had.
					If prileliaCompanyInterface.Company = soapHeader.CurrentCompany Then
						selectedCompanyItem = ribbonDropDownItem
					End If
				Next
				'Ensure selected item if set
				If selectedCompanyItem IsNot Nothing Then
					_adxCompanyDropDown.SelectedItemId = selectedCompanyItem.Id
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' ChangePassword is only called when the dialog returns True, because AndAlso short-circuits.
	''' The confirmation appears only when both steps succeed.
	''' </summary>
	Private Sub InternalChangePassword()
		Dim passwordForm = New ChangePasswordForm()
		If passwordForm.ShowChangePassword() AndAlso AuthenticationProvider.ChangePassword(passwordForm.OldPassword, passwordForm.NewPassword) Then
			CustomMessage.ShowMessage("Password changed successful.", "Password changed...", System.Windows.Forms.MessageBoxIcon.Asterisk,
				System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
		End If
	End Sub

	''' <summary>
	''' Modules are hidden and the buttons reset before the company caches are cleared.
	''' </summary>
	Private Sub InternalDoLogout()
		AuthenticationProvider.Logout()
		SetApplicationUIVisibility(False)

		EnableDisableButtons()
		ClearCaches()
	End Sub

	''' <summary>
	''' For every company cache provider, the cache of each allowed company is cleared. Nothing
	''' happens when the provider's AllowedCompanies is Nothing.
	''' </summary>
	Private Sub ClearCaches()
		If CType(AuthenticationProvider, ICompanyListProvider).AllowedCompanies IsNot Nothing Then
			For Each cacheProvider As BasicCompanyCacheProvider In ThisCompanyCacheProvider.CompanyCacheProviders
				For Each company As PrileliaCompanyInterface In CType(AuthenticationProvider, ICompanyListProvider).AllowedCompanies
					Dim cache = cacheProvider(company.Company)
					cache.Clear()
				Next
			Next
		End If
	End Sub

	''' <summary>
	''' When logged out, the list holds only the authentication options provider. When logged in, it
	''' also holds each module's extended options provider whose ApplicationName is set, after the
	''' authentication provider, which is always first.
	''' </summary>
	Private Sub InternalShowOptions()
		Progress.ShowProgress(String.Empty)
		Dim optionsProviders As New List(Of IOptionsConfigurationProvider)
		If AuthenticationProvider.IsAuthenticated Then
			optionsProviders =
				ModuleDefinitionList.Cast(Of ExtendedExceleratorModuleDef)().Where(
				Function(item) item.ExObject IsNot Nothing AndAlso CObj(item.ExObject).OptionsConfigurationProvider IsNot Nothing).Where(
					Function(item) TypeOf CObj(item.ExObject).OptionsConfigurationProvider Is ExtendedOptionsConfigurationProvider).Select(
						Function(item) CType(CObj(item.ExObject).OptionsConfigurationProvider, IOptionsConfigurationProvider)).ToList()
		End If
		Dim userOptionsForm = New UserOptionsForm()
		optionsProviders.RemoveAll(Function(t) t.ApplicationName Is Nothing)
		optionsProviders.Insert(0, New AuthenticationOptionsProvider())

		userOptionsForm.ShowForm(AuthenticationProvider.Applications, optionsProviders)
	End Sub

	''' <summary>
	''' Only applications not using server templates are refreshed. Their template list is replaced
	''' by the file names found in the configured TemplatePath directory, top level only. A blank
	''' path leaves that application's existing list unchanged.
	''' </summary>
	Private Sub InternalOpenTemplate()
		If Not AuthenticationProvider.IsAuthenticated Then
			Return
		End If

		Dim openTemplateForm = New OpenTemplateForm()
		For Each applicationDetail In AuthenticationProvider.Applications.Where(
			Function(candidate) Not candidate.ApplicationTemplate.UseServerTemplate)
			Dim appOptions = OptionConfigurationUtility.GetApplicationOptions(applicationDetail.Name)
			If String.IsNullOrWhiteSpace(appOptions.TemplatePath.KeyValue) Then
				Continue For
			End If
			applicationDetail.ApplicationTemplate.Templates.Clear()
			For Each filePath In Directory.GetFiles(appOptions.TemplatePath.KeyValue)
				Dim templateFile = New FileInfo(filePath)
				applicationDetail.ApplicationTemplate.Templates.Add(New TemplateDTO() With {.FileName = templateFile.Name})
			Next
		Next
		openTemplateForm.ShowForm(AuthenticationProvider.Applications)
		If openTemplateForm.IsOk Then
			' The provider turns the chosen application and file name into a path, which Excel
			' then opens as a workbook.
			Dim filePath = AuthenticationProvider.OpenTemplate(openTemplateForm.Result.ApplicationDetail,
				openTemplateForm.Result.SelectedTemplate.FileName)
			ExcelApp.Workbooks.Open(filePath)
		End If
	End Sub

	''' <summary>
	''' A new toggler is returned on each access, with toggling disabled so users cannot change
	''' module visibility themselves.
	''' </summary>
	Protected Overrides ReadOnly Property GetModuleVisibilityToggler As ModuleVisibilityToggler
		Get
			Return New ModuleVisibilityToggler(ModuleDefinitionList) With
			{
				.CanToggle = False
			}
		End Get
	End Property

	''' <summary>
	''' Throws if any definition is not an ExtendedExceleratorModuleDef. Visibility is changed only
	''' for authenticated modules; the others are just logged.
	''' </summary>
	Private Sub SetApplicationUIVisibility(value As Boolean)
		For Each m In ModuleDefinitionList
			'get the extended exceleratorModuleDef for _moduleDefList..
			Dim moduleDef = TryCast(m, ExtendedExceleratorModuleDef)
			If moduleDef Is Nothing Then
				Throw New Exception("Expected ExtendedExceleratorModuleDef error")
			End If
			If moduleDef.IsAuthenticated Then
				m.SetVisibility(value)

				Logger.Info("IP Permissions ok for module:" + moduleDef.ApplicationName)
			Else
				Logger.Info("No IP Permissions for module:" + moduleDef.ApplicationName)
			End If
		Next
	End Sub

	''' <summary>
	''' Logged-out users get no context menu entries from the base loader.
	''' </summary>
	Public Overrides Function GetContextMenuItems() As List(Of ContextMenu)
		If Not AuthenticationProvider.IsAuthenticated Then
			Return New List(Of ContextMenu)()
		End If
		Return MyBase.GetContextMenuItems()
	End Function

#Region "CreateRibbon"
	''' <summary>
	''' Ids follow TagPrefix_100_ControlIndex, for example "EExcelerator_100_7". Incrementing
	''' ControlIndex afterwards keeps each id unique.
	''' </summary>
	Protected Function CreateRibbonDropdownItem(adxRibbonDrop As ADXRibbonDropDown, caption As String) As ADXRibbonItem
		Dim item As New ADXRibbonItem(ModuleRibbonLoader.Component) With { _
	.Caption = caption, .Id = String.Format("{0}_{1}_{2}", CStr(TagPrefix), CInt(100), CStr(ControlIndex)) _
	}
		CType(adxRibbonDrop, ADXRibbonCustomDropDown).Items.Add(item)
		ControlIndex += 1
		Return item
	End Function

	''' <summary>
	''' The drop-down starts hidden with a single "Dummy" item selected; real company items replace
	''' it at login. The width comes from the SizeString of twenty characters.
	''' </summary>
	Protected Function CreateCompanyDropdown() As ADXRibbonDropDown
		Dim adxRibbonDrop As New ADXRibbonDropDown(ModuleRibbonLoader.Component)

		adxRibbonDrop.SizeString = "wwwwwwwwwwwwwwwwwwww"
		adxRibbonDrop.ScreenTip = "Select Sage company"
		adxRibbonDrop.SuperTip = "Select the Sage company you are using for the dropdown list"
		adxRibbonDrop.Visible = False
		adxRibbonDrop.Ribbons = 1 << 19

		' The drop-down takes the current ControlIndex, which is incremented before the dummy item
		' is created, so the two ids differ.
		adxRibbonDrop.Id = String.Format("{0}_{1}_{2}", CStr(TagPrefix), CInt(100), CStr(ControlIndex))

		With CType(adxRibbonDrop, ADXRibbonCustomDropDown)

			_adxExRibbonGroup.Controls.Add(adxRibbonDrop)
			ControlIndex += 1
			.SelectedItemId = CStr(CreateRibbonDropdownItem(adxRibbonDrop, "Dummy").Id)
			AddHandler .OnAction, AddressOf CompanyChangeHandler
		End With

		Return adxRibbonDrop
	End Function

	''' <summary>
	''' selectedIndex indexes _allowedCompanies directly. For example, with companies A and B
	''' loaded, choosing the second item gives index 1, so B is used. The header is only written
	''' when the company actually changes.
	''' </summary>
	Private Sub CompanyChangeHandler(sender As Object, control As IRibbonControl, selectedId As String, selectedIndex As Integer)
		Dim soapHeader = MessageHeaderProvider.GetHeader()
		Dim selectedCompany = _allowedCompanies(selectedIndex)
		If soapHeader.CurrentCompany <> selectedCompany.Company Then
			soapHeader.CurrentCompany = selectedCompany.Company

		End If
	End Sub

#End Region


	''' <summary>
	''' Supplies the help address used by the base loader.
	''' </summary>
	Protected Overrides ReadOnly Property HelpUrl As String
		Get
			Return "http://www.vendor.example/excelerator-enterprise-help"
		End Get
	End Property

End Class
