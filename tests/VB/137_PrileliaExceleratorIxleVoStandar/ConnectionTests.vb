Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.IxleVo.Standard
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.Sage1000.UI.Services
Imports Spring.Context.Support
Imports Xunit

Namespace IxleVoStandard

    ''' <summary>
    ''' The connection dialog's jobs through its service, and the modules' first API call through
    ''' the add-in's advice.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class ConnectionTests
        ''' <summary>
        ''' The collection fixture resets the database once, and the same instance is shared by
        ''' every class in the "IxleVo standard" collection.
        ''' </summary>
        Private ReadOnly _db As StandardDatabase

        Public Sub New(db As StandardDatabase)
            _db = db
        End Sub

        <Fact>
        Public Sub ALocalConnectionIsSavedWithTheDatabasesOfItsModules()
            ' Each call makes a new dialog service over the same shared services.
            Dim service = _db.ConnectionService()
            ' The module databases go to AvailableModules by position, and any module past the
            ' ones given gets an empty name. The saved list and the shown list must both name
            ' exactly NominalLedger and PurchaseLedger.
            service.SaveConnectionSettings(New DBConnectionParametersArgs(_db.Model("ixlevo", "ixlevo", "", "ixlevo"))).Wait()

            ' A fresh config provider reads back what the service saved.
            Dim connection = CType(_db.ConfigProvider().GetConnection(), Configuration.SageConnectionConfig)

            ' For a local connection, the server is the database socket path.
            Assert.Equal(_db.Socket, connection.Server)
            Assert.Contains("Initial Catalog=ixlevo", connection.ConnectionString)
            Assert.Equal("NominalLedger PurchaseLedger", String.Join(" ", connection.ModuleConfigList.Select(Function(m) m.ModuleName)))
            Dim shown = service.GetConnectionSettings(New TaskServiceArgs()).Result
            Assert.Equal("NominalLedger PurchaseLedger", String.Join(" ", shown.ModulesConfigurations.Select(Function(m) m.Module)))
        End Sub

        <Fact>
        Public Sub TestingTheConnectionRefusesAWrongPassword()
            Dim service = _db.ConnectionService()

            ' The wrong password yields one validation result carrying the database's "Access
            ' denied" text. The right password yields none.
            Dim refused = service.TestConnection(New DBConnectionParametersArgs(_db.Model("wrong"))).Result
            Dim accepted = service.TestConnection(New DBConnectionParametersArgs(_db.Model("ixlevo"))).Result

            Assert.Contains("Access denied", Assert.Single(refused.ValidationResults).Description)
            Assert.Empty(accepted.ValidationResults)
        End Sub

        <Fact>
        Public Sub TheCompanyPickedFromTheMasterListGivesTheConnection()
            Dim service = _db.ConnectionService()
            Dim master = _db.Model("ixlevo")
            ' The master connection must be saved before GetCompanies can list the companies
            ' through it. The demo holds just one company, DEMO.
            service.SaveMasterConnectionSettings(New DBConnectionParametersArgs(master)).Wait()

            Dim companies = service.GetCompanies(New DBConnectionParametersArgs(master)).Result
            Dim model = _db.Model("ixlevo")
            ' With the master connection in use, the company's connection comes from the master
            ' list, which names "localhost" rather than the socket.
            model.UseMasterConnection = True
            model.SelectedCompany = Assert.Single(companies).Id
            service.SaveConnectionSettings(New DBConnectionParametersArgs(model)).Wait()
            Dim connection = CType(_db.ConfigProvider().GetConnection(), Configuration.SageConnectionConfig)

            Assert.Equal("DEMO", model.SelectedCompany)
            Assert.Equal("localhost", connection.Server)
            Assert.Equal("ixlevo", connection.DatabaseName)
            Assert.Equal("ixlevo", connection.UserName)
        End Sub

        <Fact>
        Public Sub TheCompanySelectionsCloseButtonRunsTheExitHandlerOnce()
            ' Both control types are checked, and each gets its own counter.
            For Each selection As UserControls.CompanySelection In {New UserControls.CompanySelection(), New UserControls.CompanySelectionExt()}
                Dim exits = 0
                selection.ExitHandler = Sub() exits += 1
                ' The control sits on a shown form so that its button is clicked as on screen.
                Using host As New System.Windows.Forms.Form()
                    host.Controls.Add(selection)
                    host.Show()
                    CType(selection.Controls.Find("btnMasterExit", True).Single(), System.Windows.Forms.Button).PerformClick()
                End Using
                ' One click must run the handler exactly once, not once per wired handler.
                Assert.Equal(1, exits)
            Next
        End Sub

        <Fact>
        Public Sub TheFirstApiCallOpensTheCompanyAndStopsAtTheLicence()
            ' Saves a connection with one module database, which leaves a single module,
            ' NominalLedger, for the provider.
            _db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(_db.Model("ixlevo", "ixlevo"))).Wait()
            ' Registered before the context reads definitions that use the validation namespace.
            Spring.Objects.Factory.Xml.NamespaceParserRegistry.RegisterParser(GetType(Prilelia.API.Framework.Validation.PrileliaValidationParser))
            ' Passing False defers building the objects, so the LicenceCheck singleton can be
            ' registered before Refresh creates anything that needs it.
            Dim context As New XmlApplicationContext(False, Nothing, "assembly://Prilelia.IxleVo.Customer2.Validation/Prilelia.IxleVo.Customer2.Validation/CustomerObjects.xml")
            ' The real online licence check is used here, which refuses the product in this setup.
            context.ObjectFactory.RegisterSingleton("LicenceCheck", New Prilelia.Licence.Online.StandardLicenceCheck())
            context.Refresh()
            Dim provider = CType(context.GetObject("SageDBProvider"), SageDBProvider)
            Dim advice As New StandardAPIAdvice With {.ConfigurationProvider = _db.ConfigProvider(), .SageDbProvider = provider,
                .SageCompanyCacheController = CType(context.GetObject("SageCompanyCacheController"), ISageCompanyCacheController)}
            ' The proxy exposes ICustomerAPI and runs the advice around each call on CustomerAPI.
            Dim proxy As New Spring.Aop.Framework.ProxyFactory(context.GetObject("CustomerAPI"))
            proxy.AddInterface(GetType(Prilelia.IxleVo.Finance.Types.ICustomerAPI))
            proxy.AddAdvice(advice)
            Dim api = CType(proxy.GetProxy(), Prilelia.IxleVo.Finance.Types.ICustomerAPI)

            ' The advice has already opened the company before the licence refuses the call. The
            ' assertions below check the provider's state as that opening left it.
            Dim refused = Assert.Throws(Of PrileliaLicenceException)(Sub() api.GetCustomers(New List(Of String) From {"A001"}))

            Assert.StartsWith("Product not licenced:", refused.Message)
            Assert.Contains("Data Source=" & _db.Socket, provider.ConnectionString)
            Assert.Equal("MariaDB", provider.DbMetadata.ProductName)
            Assert.Equal(SageModules.NominalLedger, Assert.Single(provider.Modules).ModuleName)
        End Sub
    End Class
End Namespace
