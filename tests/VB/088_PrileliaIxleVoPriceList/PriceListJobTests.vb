Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoPriceList

    ''' <summary>
    ''' The price list module on the demo company.
    ''' </summary>
    Public Class PriceListCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.PriceList/Prilelia.IxleVo.PriceList/PriceListObjects.xml")
        End Sub
    End Class

    <Collection("IxleVo company")>
    Public Class PriceListJobTests
        Implements IClassFixture(Of PriceListCompany)

        Private ReadOnly _company As PriceListCompany
        Private ReadOnly _api As IPriceListAPI

        Public Sub New(company As PriceListCompany)
            _company = company
            ' The licence is switched on again for every test, since xUnit creates a new instance
            ' per test and UnlicensedSaveIsRefused switches it off.
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of IPriceListAPI)("PriceListAPI")
        End Sub

        ''' <summary>A purchase price list of the supplier with one line per product given.</summary>
        Private Shared Function PurchaseList(code As String, ParamArray products As String()) As PriceListArrayMainDTO
            Dim list As New PriceListPOPDTO() With {.Account = "S001", .PriceList = code, .PriceListDescription = "Supplier prices", .CurrencyCode = "GBP", .SourceId = 1}
            For i = 0 To products.Length - 1
                ' Line SourceIds start at 10 in product order, so for ("WIDGET", "NOSUCH") WIDGET
                ' is 10 and NOSUCH is 11. Sequence numbers run "1", "2" as strings, and every line
                ' is priced 2.4.
                list.PriceListDetailList.Add(New PriceListPOPDetailDTO() With {.ProductServiceCode = products(i), .Price = 2.4, .SequenceNumber = CStr(i + 1), .SourceId = 10 + i})
            Next
            Dim batch As New PriceListArrayMainDTO()
            batch.PriceListPOP.PriceListPOPList.Add(list)
            Return batch
        End Function

        <Fact>
        Public Sub PurchasePriceListIsSavedAndDownloaded()
            Dim saved = _api.Save(PurchaseList("Q1", "WIDGET"))
            Assert.Empty(saved.ErrorList)
            Dim downloaded = _company.GetObject(Of IPriceListBrowseAPI)("PriceListBrowseAPI").GetPOPData("S001", "Q1")
            Dim line = Assert.Single(downloaded.PriceListDetailList)
            Assert.Equal("WIDGET", line.ProductServiceCode)
            ' Compared to five decimals, so the saved price must come back as 2.4.
            Assert.Equal(2.4, line.Price.Value, 5)
        End Sub

        <Fact>
        Public Sub SalesPriceListIsDownloaded()
            Dim list = _company.GetObject(Of IPriceListBrowseAPI)("PriceListBrowseAPI").GetSOPData("P1")
            ' P1, "Trade prices", is a sales list already in the demo data; the tuple checks both
            ' fields in one assertion.
            Assert.Equal(("P1", "Trade prices"), (list.PriceList, list.PriceListDescription))
        End Sub

        <Fact>
        Public Sub SalesPriceListOfSeveralProductsComesBackWithTheirDescriptions()
            Dim list As New PriceListSOPDTO() With {.PriceList = "S2", .PriceListDescription = "Retail prices", .CurrencyCode = "GBP", .SourceId = 1}
            list.PriceListDetailList.Add(New PriceListSOPDetailDTO() With {.ProductServiceCode = "WIDGET", .Price = 3.1, .SequenceNumber = "1", .SourceId = 10})
            list.PriceListDetailList.Add(New PriceListSOPDetailDTO() With {.ProductServiceCode = "GADGET", .Price = 8.2, .SequenceNumber = "1", .SourceId = 11})
            Dim batch As New PriceListArrayMainDTO()
            batch.PriceListSOP.PriceListSOPList.Add(list)
            Assert.Empty(_api.Save(batch).ErrorList)
            Dim downloaded = _company.GetObject(Of IPriceListBrowseAPI)("PriceListBrowseAPI").GetSOPData("S2")
            ' The test does not rely on the download's order, so lines are sorted by product code
            ' before comparing. Each line must come back with its product's description, which the
            ' saved lines never set.
            Assert.Equal({("GADGET", "Gadget"), ("WIDGET", "Widget")}, downloaded.PriceListDetailList.Select(Function(l) (l.ProductServiceCode, l.ProductDescription)).OrderBy(Function(l) l.ProductServiceCode))
        End Sub

        <Fact>
        Public Sub UnknownProductIsReportedAgainstItsLine()
            Dim errors = _api.Validate(PurchaseList("Q2", "WIDGET", "NOSUCH"))
            ' WIDGET passes, so exactly one message comes back, for NOSUCH, at that line's
            ' SourceId 11 rather than the list's 1.
            Dim warning = Assert.Single(errors)
            Assert.Equal("ProductCodeValidator.ProductOrServiceCodeNotExist", warning.MessageId)
            Assert.Equal(11, warning.SourceId)
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Licensed(False)
            ' The refusal is recognised by "not licenced" in the message. The licence is restored
            ' before the download, whose empty Q3 line list shows nothing was stored.
            Assert.Contains("not licenced", Assert.ThrowsAny(Of Exception)(Sub() _api.Save(PurchaseList("Q3", "WIDGET"))).Message)
            _company.Licence.Licensed(True)
            Assert.Empty(_company.GetObject(Of IPriceListBrowseAPI)("PriceListBrowseAPI").GetPOPData("S001", "Q3").PriceListDetailList)
        End Sub
    End Class
End Namespace
