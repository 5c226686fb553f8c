Imports System.Configuration
Imports AddinExpress.MSO
Imports Prilelia.Excelerator.Authentication
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Authentication.Interfaces
Imports Prilelia.IP.Types
Imports Xunit

Namespace EnterpriseClients

    ''' <summary>
    ''' The add-in started with the Enterprise container (103's ContainerAssembly setting), its
    ''' sign-in answered with the user and password the test names.
    ''' </summary>
    Public Class EnterpriseAddin
        Implements IAuthenticationUIProvider, IDisposable
        ''' <summary>
        ''' As an IClassFixture this Excel instance is shared by every test in the class, which is
        ''' why each test logs out before it ends.
        ''' </summary>
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Addin As VelveRel.AddinModule
        Public User As String, Password As String

        Public Sub New()
            ' The current value is kept so that Dispose can put it back.
            _previousContainer = Settings("ContainerAssembly")
            ' This is set before the AddinModule is constructed and connected, so the add-in's
            ' start-up reads the Enterprise container.
            Settings("ContainerAssembly") = "Prilelia.Excelerator.Enterprise"
            Addin = New VelveRel.AddinModule()
            ' The host's load sequence is played in order: connection, ribbon creation for the
            ' workbook ribbon, a new workbook, and then start-up completion.
            Addin.OnConnection(Excel)
            Addin.OnRibbonCreate("Microsoft.Excel.Workbook")
            Excel.Workbooks.Add()
            Addin.OnStartupComplete()
            ' Set last, so every sign-in prompt from now on goes to ShowLogin below instead of
            ' opening a window.
            Authentication.AuthenticationUIProvider = Me
        End Sub

        Private ReadOnly _previousContainer As Object

        Private Shared ReadOnly Property Settings As ApplicationSettingsBase
            Get
                ' MySettings.Default is reached by reflection inside the add-in's assembly because
                ' that type is not visible from here. The Shared Default property is read with a
                ' Nothing target.
                Return CType(GetType(VelveRel.AddinModule).Assembly.GetType("VelveRel.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
            End Get
        End Property

        ''' <summary>The other tests' add-ins start with the container the settings name again.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Settings("ContainerAssembly") = _previousContainer
        End Sub

        Public ReadOnly Property Authentication As AuthenticationProvider
            Get
                ' Resolved from the Enterprise container on every read, then cast to the concrete
                ' AuthenticationProvider so the tests can reach IsAuthenticated and
                ' MessageHeaderProvider.
                Return CType(Prilelia.Excelerator.Enterprise.ContainerProvider.GetContainer().Resolve(Of Prilelia.Excelerator.Enterprise.Common.Core.IAuthenticationProvider)(), AuthenticationProvider)
            End Get
        End Property

        Public Function Control(Of T As ADXRibbonControl)(caption As String) As T
            ' Searches all groups on the ribbon's one tab and matches on either caption or screen
            ' tip. Single throws if there is not exactly one tab, and First throws if no control
            ' of type T matches.
            Return Addin.ComponentsOf(Of ADXRibbonTab)().Single().Controls.OfType(Of ADXRibbonGroup)().SelectMany(Function(g) g.Controls).OfType(Of T)().First(Function(c) c.Caption = caption OrElse c.ScreenTip = caption)
        End Function

        Public Function ModuleGroups() As List(Of String)
            ' Takes the captions of the tab's visible groups and drops the first visible one with
            ' Skip(1); the rest are what the tests compare as module names.
            Return Addin.ComponentsOf(Of ADXRibbonTab)().Single().Controls.Where(Function(g) g.Visible).Select(Function(g) g.Caption).Skip(1).ToList()
        End Function

        Private Function ShowLogin(useWindowsAuthenticaton As Boolean, userName As String, companies As IEnumerable(Of PrileliaCompanyInterface), displayName As String, handler As ResultHandler) As Object Implements IAuthenticationUIProvider.ShowLogin
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            ' Calls the handler right away with the test's user and password encrypted under the
            ' same key that EnterpriseModuleTests uses, so a click on Login finishes within
            ' PerformClick.
            handler(False, crypt.StringEncrypt(User), crypt.StringEncrypt(Password), Nothing)
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns False, so no options dialog is offered.
        ''' </summary>
        Private Function ShowOptions() As Boolean Implements IAuthenticationUIProvider.ShowOptions
            Return False
        End Function
    End Class

    Public Class EnterpriseLoaderTests
        Implements IClassFixture(Of Authentication.EnterpriseServerFixture), IClassFixture(Of EnterpriseAddin)

        Private ReadOnly _started As EnterpriseAddin

        ''' <summary>
        ''' The server fixture is asked for only so that xUnit creates it for this class; it is not
        ''' used otherwise.
        ''' </summary>
        Public Sub New(fixture As Authentication.EnterpriseServerFixture, started As EnterpriseAddin)
            _started = started
        End Sub

        Private Sub LogIn(user As String, password As String)
            ' The credentials must be in place before the click, because ShowLogin reads them
            ' during the click.
            _started.User = user
            _started.Password = password
            _started.Control(Of ADXRibbonButton)("Login").PerformClick()
        End Sub

        <Fact>
        Public Sub AfterTheLogInOnlyTheRolesModulesAndCompaniesShowUntilLogout()
            LogIn("CLERK", "clerk")
            ' Both lists are read before logging out, because logout empties the module groups, as
            ' the assert below checks.
            Dim clerkModules = _started.ModuleGroups()
            Dim clerkCompanies = _started.Control(Of ADXRibbonCustomDropDown)("Select Sage company").Items.Select(Function(i) i.Caption).ToList()
            _started.Control(Of ADXRibbonButton)("Logout").PerformClick()

            ' The CLERK role gets one module and one company.
            Assert.Equal({"PO Receipts"}, clerkModules)
            Assert.Equal({"Demo company"}, clerkCompanies)
            Assert.Empty(_started.ModuleGroups())
            Assert.False(_started.Authentication.IsAuthenticated)
        End Sub

        <Fact>
        Public Sub TheCompanyPickedIsTheOneTheServerCallsCarry()
            LogIn("MANAGER", "manager")
            Dim header = _started.Authentication.MessageHeaderProvider
            Dim first = header.GetHeader().CurrentCompany
            ' Picks the second item (index 1); the header read next has to carry that item's
            ' company.
            _started.Control(Of ADXRibbonCustomDropDown)("Select Sage company").SelectItem(1)
            Dim picked = header.GetHeader().CurrentCompany
            Dim modules = _started.ModuleGroups()
            _started.Control(Of ADXRibbonButton)("Logout").PerformClick()

            ' Sorted first, so only which modules appear is checked, not their order on the
            ' ribbon.
            Assert.Equal({"PO Receipts", "Price Lists", "Stock", "Suppliers"}, modules.OrderBy(Function(m) m))
            Assert.Equal(("DEMO", "TRAIN"), (first, picked))
        End Sub

        ''' <summary>With only the ribbon shown, the log-in still swaps Login for Logout and shows the companies.</summary>
        <Fact>
        Public Sub WithTheCommandBarHiddenTheRibbonStillOffersLogoutAndTheCompanies()
            ' Comparing the exact type leaves out any command bar of a derived type.
            Dim commandBar = _started.Addin.ComponentsOf(Of ADXCommandBar)().Single(Function(c) c.GetType() Is GetType(ADXCommandBar))
            commandBar.Visible = False
            LogIn("CLERK", "clerk")
            Dim shown = (_started.Control(Of ADXRibbonButton)("Login").Visible, _started.Control(Of ADXRibbonButton)("Logout").Visible,
                         _started.Control(Of ADXRibbonCustomDropDown)("Select Sage company").Visible)
            _started.Control(Of ADXRibbonButton)("Logout").PerformClick()
            ' Shown again so that later tests find the command bar as they expect it.
            commandBar.Visible = True

            ' After login, Login is hidden while Logout and the company drop-down are shown.
            Assert.Equal((False, True, True), shown)
        End Sub
    End Class

End Namespace
