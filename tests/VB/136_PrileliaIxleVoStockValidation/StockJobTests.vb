Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoStock

    ''' <summary>
    ''' Builds the stock validation module from its embedded object definitions against the freshly
    ''' reset demo database.
    ''' </summary>
    Public Class StockCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.Stock.Validation/Prilelia.IxleVo.Stock.Validation/StockObjects.xml")
        End Sub

        Public Function Scalar(sql As String) As Object
            ' Uses the module's own "SageAdoTemplate", so it reads the same database the API
            ' writes to. It returns only the first column of the first row, as Object.
            Return GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate").ExecuteScalar(Data.CommandType.Text, sql)
        End Function
    End Class

    ''' <summary>
    ''' The class fixture resets the database once for the whole class, so each test sees the demo
    ''' rows (WIDGET at 2.5 standard cost, GADGET described as "Gadget") together with any rows
    ''' earlier tests in this class left behind.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class StockJobTests
        Implements IClassFixture(Of StockCompany)

        Private ReadOnly _company As StockCompany
        Private ReadOnly _api As IStockAPI

        ''' <summary>
        ''' Runs before each test. It turns the licence back on because UnlicensedSaveIsRefused
        ''' switches it off on the shared fixture.
        ''' </summary>
        Public Sub New(company As StockCompany)
            _company = company
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of IStockAPI)("StockAPI")
        End Sub

        ''' <summary>An amendment of a stored item, its "already exists" warning answered.</summary>
        Private Shared Function Amendment(item As StockDTO) As StockBaseDTO
            ' IgnoreAllWarnings answers the warning that the item already exists. The bin test
            ' shows that it does not answer the bin-creation warning.
            Dim result As New StockBaseDTO() With {.IgnoreAllWarnings = True}
            DirectCast(result.Children, StockList).Add(item)
            Return result
        End Function

        <Fact>
        Public Sub NewAndAmendedItemsAreSavedTogether()
            ' One stored item and one new item go in one batch, and the save must report no errors
            ' for either.
            Dim batch = Amendment(New StockDTO() With {.Warehouse = "01", .Product = "WIDGET", .Description = "Blue widget", .SourceId = 1})
            DirectCast(batch.Children, StockList).Add(New StockDTO() With {.Warehouse = "01", .Product = "SPROCKET", .Description = "Sprocket", .UnitCode = "EACH", .SourceId = 2})
            Assert.Empty(_api.Save(batch).ErrorList)
            Assert.Equal("Blue widget", _company.Scalar("select description from stockm where warehouse = '01' and product = 'WIDGET'"))
            Assert.Equal("Sprocket", _company.Scalar("select description from stockm where warehouse = '01' and product = 'SPROCKET'"))
        End Sub

        <Fact>
        Public Sub AnAmendedDemoItemKeepsItsStandardCost()
            ' Only Alpha is amended. The standard cost in the demo row must still be 2.5
            ' afterwards.
            Assert.Empty(_api.Save(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "WIDGET", .Alpha = "WIDG", .SourceId = 5})).ErrorList)
            Assert.Equal(2.5, _company.Scalar("select standard_cost from stockm where warehouse = '01' and product = 'WIDGET'"))
        End Sub

        <Fact>
        Public Sub FlagsAndTolerancesPaddedWithTrailingSpacesValidate()
            ' Each flag and tolerance is padded with a trailing space, as fixed-width columns
            ' return them, and validation must still raise nothing.
            Dim item As New StockDTO() With {.Warehouse = "01", .Product = "WIDGET", .StandardCostFreeze = "Y ", .BulkItem = "N ",
                .DespatchUnitUse = "D ", .BatchTraceability = "N ", .VatInclusive = "N ", .SourceId = 8}
            item.StockEM.ProcessIndicator = "N "
            item.StockEM.StatisticsIndicator = "N "
            item.Stockxpg.DeliveryQtyTol = "5% "
            Assert.Empty(_api.Validate(Amendment(item)))
        End Sub

        <Fact>
        Public Sub UnknownUnitIsReportedAgainstItsRow()
            ' CRATE is not a known unit. The error carries the row's SourceId (4) so that it can
            ' be matched back to its row.
            Dim saved = _api.Save(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "GADGET", .UnitCode = "CRATE", .SourceId = 4}))
            Assert.Contains(saved.ErrorList, Function(e) e.SourceId = 4 AndAlso e.MessageId = "StockUnitValidatorException.InvalidStockUnit")
        End Sub

        <Fact>
        Public Sub AVatTypeTheBrowseListsValidatesAndAnUnknownOneIsReportedAgainstItsRow()
            ' The browse API returns padded codes, hence the Trim. STD is among them and
            ' validates; DOM is not and is reported against SourceId 7.
            Dim vatTypes = _company.GetObject(Of IDistributionBrowseAPI)("DistributionBrowseAPI").GetVATTypes()
            Assert.Equal({"RED", "STD", "ZER"}, vatTypes.Select(Function(t) t.Code.Trim()))
            Assert.Empty(_api.Validate(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "COG", .Description = "Cog", .UnitCode = "EACH", .StockVatType = "STD", .SourceId = 6})))
            Assert.Contains(_api.Validate(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "COG", .Description = "Cog", .UnitCode = "EACH", .StockVatType = "DOM", .SourceId = 7})),
                            Function(e) e.SourceId = 7 AndAlso e.MessageId = "VatTypeValidatorException.InvalidVatType")
        End Sub

        <Fact>
        Public Sub NewBinIsCreatedWhenTheUserChoosesToCreateIt()
            ' The bin as the client's bin dialog sends it with the row.
            Dim item As New StockDTO() With {.Warehouse = "01", .Product = "GADGET", .BinNumber = "B07", .SourceId = 2}
            ' B07 does not exist yet. The first save returns a single warning and writes no bin.
            item.Stockbin = New Prilelia.IxleVo.Distribution.Types.DTO.StockBinDTO() With {.Warehouse = "01", .BinNumber = "B07", .Status = "A"}
            Dim batch = Amendment(item)
            Dim warning = Assert.IsType(Of WarningMessageDTO)(Assert.Single(_api.Save(batch).ErrorList))
            Assert.Equal(0, CInt(_company.Scalar("select count(*) from stkbinm where bin_code = 'B07'")))

            ' Answers the warning with its Create option and sends the batch again. The batch's
            ' ErrorList is cleared first so the earlier warning does not go back with it.
            warning.SelectedOption = warning.OptionList.Single(Function(o) o.Id = "Create")
            batch.IgnoreWarnings.Add(warning)
            batch.ErrorList.Clear()
            Assert.Empty(_api.Save(batch).ErrorList)
            ' The second save creates the bin in warehouse 01 and stores it on the item.
            Assert.Equal(1, CInt(_company.Scalar("select count(*) from stkbinm where warehouse = '01' and bin_code = 'B07'")))
            Assert.Equal("B07", _company.Scalar("select bin_number from stockm where warehouse = '01' and product = 'GADGET'"))
        End Sub

        <Fact>
        Public Sub DownloadedItemsAreTheKeysAsked()
            ' The key is the warehouse followed by the product ("01" + "WIDGET"). The product
            ' comes back padded, hence the TrimEnd.
            Dim item = Assert.Single(_api.GetData(New List(Of String) From {"01WIDGET"}))
            Assert.Equal(("WIDGET", 2.5), (item.Product.TrimEnd(), item.StandardCost.Value))
        End Sub

        <Fact>
        Public Sub BlankDescriptionIsReportedAgainstItsRow()
            ' A blank description (a single space) is refused both by Validate and by Save, and
            ' the refused save leaves the stored description as "Gadget".
            Assert.Contains(_api.Validate(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "GADGET", .Description = " ", .SourceId = 4})),
                            Function(e) e.SourceId = 4 AndAlso e.MessageId = "CommonValidatorException.InvalidDescription")
            Dim saved = _api.Save(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "GADGET", .Description = " ", .SourceId = 3}))
            Assert.Contains(saved.ErrorList, Function(e) e.SourceId = 3 AndAlso e.MessageId = "CommonValidatorException.InvalidDescription")
            Assert.Equal("Gadget", _company.Scalar("select description from stockm where warehouse = '01' and product = 'GADGET'"))
        End Sub

        <Fact>
        Public Sub DeletedItemIsGone()
            ' The row is inserted directly, and the DAO deletes by warehouse and product.
            _company.Execute("insert into stockm (warehouse, product, description) values ('01', 'GIZMO', 'Gizmo')")
            _company.GetObject(Of Prilelia.IxleVo.Common.Data.IMasterRecordDAO(Of StockDTO))("StockDAO").Delete(New StockDTO() With {.Warehouse = "01", .Product = "GIZMO"})
            Assert.Equal(0, CInt(_company.Scalar("select count(*) from stockm where product = 'GIZMO'")))
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            ' The summary now reports an unlicensed product, so Save must throw before it writes
            ' anything.
            _company.Licence.Licensed(False)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Amendment(New StockDTO() With {.Warehouse = "01", .Product = "WIDGET", .Description = "Red widget"})))
            Assert.Contains("not licenced", ex.Message)
            Assert.NotEqual("Red widget", _company.Scalar("select description from stockm where warehouse = '01' and product = 'WIDGET'"))
        End Sub

        <Fact>
        Public Sub AWarehousesBinsAreListedWhetherItHoldsTwoOrNone()
            Dim bins = _company.GetObject(Of Prilelia.IxleVo.Finance.Common.Data.ST.IStockBinDAO)("StockBinDAO")
            ' The order in which bins come back is not relied on; they are sorted before
            ' comparing. An empty warehouse gives an empty result.
            _company.Execute("insert into stkbinm (warehouse, bin_code) values ('02', 'C01'), ('02', 'C02')")
            Assert.Equal({"C01", "C02"}, bins.GetData("02").Select(Function(b) b.BinNumber).OrderBy(Function(b) b))
            Assert.Empty(bins.GetData("03"))
        End Sub
    End Class
End Namespace
