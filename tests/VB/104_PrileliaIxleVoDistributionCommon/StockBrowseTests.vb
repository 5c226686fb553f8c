Imports System.Diagnostics
Imports System.IO
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Distribution.Common.Data.ST
Imports Xunit

Namespace IxleVoDistribution

    ''' <summary>
    ''' Runs serially with the other tests of this collection, since each test resets the shared
    ''' demo database.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class StockBrowseTests

        <Fact>
        Public Sub StockItemsAreListedByWarehouseAndProduct()
            Dim company = DemoCompany()
            ' Made as its object definition makes it (its constructor is not public).
            Dim stock = DirectCast(Activator.CreateInstance(GetType(StockDAO), True), StockDAO)
            stock.AdoTemplate = company.Template
            stock.SageConfig = company.Config
            ' The config's Policy is a SystemKeyDAO, as DemoCompany builds it, so this cast holds.
            stock.ProjectConfig = New ProjectConfiguration() With {.ProjectProvider = DirectCast(company.Config.Policy, SystemKeyDAO), .SageConfig = company.Config}
            stock.SageCompanyCache = New SageCompanyCache()

            Dim items = stock.GetBrowseData()
            ' Stock codes come back as warehouse followed by product, ordered: 01GADGET before
            ' 01WIDGET. items(1) is therefore the widget, whose unit is EACH.
            Assert.Equal({"01GADGET", "01WIDGET"}, items.Select(Function(i) i.StockCode))
            Assert.Equal("EACH", items(1).Unit)
        End Sub

        ' The EC and expense rows of a stock item are written and read back on the demo layout
        ' (version 6: warehouse and product columns).
        <Fact>
        Public Sub StockItemExtrasAreSavedAndReadBack()
            Dim company = DemoCompany()
            Dim stockem = DirectCast(Activator.CreateInstance(GetType(StockEMDAO), True), StockEMDAO)
            Dim stprex = DirectCast(Activator.CreateInstance(GetType(STPRExDAO), True), STPRExDAO)
            ' Both DAOs are set up the same way through their SageBaseDAO base.
            For Each dao As SageBaseDAO In {stockem, stprex}
                dao.AdoTemplate = company.Template
                dao.SageConfig = company.Config
                dao.SageCompanyCache = New SageCompanyCache()
            Next

            stockem.InsertRow(New Prilelia.IxleVo.Distribution.Types.DTO.StockEMDTO With {
                .Warehouse = "01", .Product = "WIDGET", .StatisticsIndicator = "S", .ProcessIndicator = "P",
                .CommodityCode = "84719000", .SizeSupplementaryUnts = "1", .CountryOrigin = "GB", .WeightKg = "2.5"})
            ' Read back by the warehouse and product keys. The weight is held as the string "2.5".
            Assert.Equal("2.5", stockem.GetData("01", "WIDGET").WeightKg)
            ' This DAO's InsertRow returns True when the row is written.
            Assert.True(stprex.InsertRow(New Prilelia.IxleVo.Distribution.Types.ST.STPRExDTO With {
                .Warehouse = "01", .Product = "WIDGET", .ExpenseCode = "EXP1"}))
        End Sub

        ' The demo company afresh, with the template and settings that its DAOs are given.
        Private Shared Function DemoCompany() As (Template As Spring.Data.Generic.AdoTemplate, Config As SageConfig)
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                ' TrimEnd removes a trailing separator so that GetDirectoryName moves up to the
                ' parent instead of returning the same folder.
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' Resets the database from the repository root and waits, so the DAOs never read a
            ' half-reset company.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
            End Using
            Dim provider As New SageDBProvider(Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")) With {
                .ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"}
            ' Every read goes through NullMappingDataReader.
            Dim template As New Spring.Data.Generic.AdoTemplate(provider) With {.DataReaderWrapperType = GetType(Prilelia.API.Framework.Data.NullMappingDataReader)}
            ' The policy DAO shares the template, so it reads the same freshly reset database.
            Dim config As New SageConfig() With {.Policy = New SystemKeyDAO() With {.AdoTemplate = template}}
            Return (template, config)
        End Function
    End Class
End Namespace
