Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Xunit

Namespace IxleVoPriceListModule

    ''' <summary>
    ''' The module as its factory made it, saving behind the selector window (a WPF control that does
    ''' not load here): the sheet is read as the window leaves it when the user keeps every list ticked.
    ''' </summary>
    Public Class BehindTheSelector
        Inherits Prilelia.Excelerator.PriceList.Excelerator
        Public Sub New(made As Prilelia.Excelerator.PriceList.Excelerator)
            ' Copies what the factory wired into the made module onto this one: the API through
            ' the base constructor, the metadata sources and browse API as properties. Saving then
            ' runs over the same objects.
            MyBase.New(made.PriceListApi)
            ExcelMetaDataSource = made.ExcelMetaDataSource
            PriceListExcelMetaDataSource = made.PriceListExcelMetaDataSource
            FinanceBrowseAPI = made.FinanceBrowseAPI
            MetaDataSource = made.MetaDataSource
        End Sub
        Protected Overrides Function LoadSheet() As Prilelia.DTO.Base.Core.IMainBusinessObject
            ' The sheet is read with IsValidationMode set, and the Finally resets the flag even
            ' when reading throws.
            IsValidationMode = True
            Try
                Return MyBase.LoadSheet()
            Finally
                IsValidationMode = False
            End Try
        End Function
    End Class

    ''' <summary>The price list module (014) as its factory and objects join it, over 088 on the demo company.</summary>
    <Collection("IxleVo standard")>
    Public Class PriceListModuleTests
        Implements IClassFixture(Of PriceListSheet)

        Private ReadOnly _sheet As PriceListSheet

        Public Sub New(sheet As PriceListSheet)
            _sheet = sheet
            ' xUnit builds a new test class for each test, so this runs before every test. It
            ' clears the cells and the lists the shared fixture keeps.
            _sheet.Sheet.Range("A1:K6").Value = Nothing
            _sheet.User.Errors.Clear()
            _sheet.User.Messages.Clear()
        End Sub

        ''' <summary>Supplier S001's purchase list on the sheet: header cells in row 1, products and prices below.</summary>
        Private Function PurchaseList(code As String, licensed As Boolean, ParamArray products As String()) As Prilelia.Excelerator.PriceList.Excelerator
            ' The prefix for the field names of the single purchase list. Every call resets all
            ' six names, which undoes any narrowing an earlier call made.
            Dim pop = "PriceListArrayMainDTO.PriceListPOP.PriceListPOP_1."
            _sheet.Name("PriceListArrayMainDTO.ProductServiceCode", "$A$2:$A$6")
            _sheet.Name(pop & "Price", "$B$2:$B$6")
            _sheet.Name(pop & "Account", "$H$1")
            _sheet.Name(pop & "PriceList", "$I$1")
            _sheet.Name(pop & "PriceListDescription", "$J$1")
            _sheet.Name(pop & "CurrencyCode", "$K$1")
            ' Formats the codes and header cells as text, so Excel stores them as strings instead
            ' of converting them.
            _sheet.Sheet.Range("A2:A6,H1:K1").NumberFormat = "@"
            _sheet.Sheet.Range("H1").Value = "S001" : _sheet.Sheet.Range("I1").Value = code
            _sheet.Sheet.Range("J1").Value = "Supplier prices" : _sheet.Sheet.Range("K1").Value = "GBP"
            ' Product i goes on row i + 2 with price 2.4 + i, so the second product is priced at
            ' 3.4. The download tests expect that 3.4 in B3.
            For i = 0 To products.Length - 1
                _sheet.Sheet.Range("A" & (i + 2)).Value = products(i)
                _sheet.Sheet.Range("B" & (i + 2)).Value = 2.4 + i
            Next
            Return _sheet.PriceListModule(licensed)
        End Function

        <Fact>
        Public Sub AnUnknownProductFailsItsRow()
            ' NOSUCH is the second product, which is why the failure's SourceId below is 2.
            PurchaseList("Q2", True, "WIDGET", "NOSUCH").ValidateBatch()
            Dim fault = Assert.Single(_sheet.User.Errors)
            Assert.Equal("ProductCodeValidator.ProductOrServiceCodeNotExist", fault.MessageId)
            Assert.Equal(2, CInt(fault.SourceId))
        End Sub

        <Fact>
        Public Sub ThePurchaseListIsSavedBehindTheSelector()
            Dim behind As New BehindTheSelector(PurchaseList("Q1", True, "WIDGET", "GADGET"))
            behind.SaveBatch()
            ' The saved row is found in polistm with the supplier S001 in its customer_code
            ' column.
            Assert.Equal(1, Convert.ToInt32(_sheet.Scalar("select count(*) from polistm where customer_code = 'S001' and price_list = 'Q1' and product_code = 'GADGET'")))
            Assert.Equal({"Saved"}, _sheet.User.Messages)
        End Sub

        <Fact>
        Public Sub AnExistingPurchaseListIsReplacedWhole()
            Call New BehindTheSelector(PurchaseList("Q5", True, "WIDGET", "GADGET")).SaveBatch()
            ' Clearing row 3 removes GADGET, so the second save carries only WIDGET.
            _sheet.Sheet.Range("A3:B3").Value = Nothing
            ' The "price list exists" warning is answered once with its default option, Replace All.
            Call New BehindTheSelector(_sheet.PriceListModule(True)).SaveBatch()
            ' The "list exists" warning arrives as the only error, and afterwards GADGET is gone
            ' while WIDGET remains: the list was replaced, not merged.
            Assert.Equal("PriceListValidatorException.PriceListSupplierExist", Assert.Single(_sheet.User.Errors).MessageId)
            Assert.Equal(0, Convert.ToInt32(_sheet.Scalar("select count(*) from polistm where price_list = 'Q5' and product_code = 'GADGET'")))
            Assert.Equal(1, Convert.ToInt32(_sheet.Scalar("select count(*) from polistm where price_list = 'Q5' and product_code = 'WIDGET'")))
        End Sub

        <Fact>
        Public Sub APurchaseListIsDownloadedBehindTheBrowse()
            Dim behind As New BehindTheSelector(PurchaseList("Q4", True, "GADGET", "WIDGET"))
            behind.SaveBatch()
            _sheet.Sheet.Range("A1:K6").Value = Nothing
            ' The download browse is a WPF window: the module writes the list it would return.
            Dim download = PurchaseList("Q0", True)
            _sheet.Sheet.Range("H1:K1").Value = Nothing
            Dim list = download.FinanceBrowseAPI.GetPOPData("S001", "Q4")
            ' ValidateRanges has to report no failures, which confirms the names the download
            ' writes through are in place.
            Assert.Empty(download.ValidateRanges())
            ' Calls the private writer through reflection, with an empty sales list and the
            ' purchase list the browse would return.
            GetType(Prilelia.Excelerator.PriceList.Excelerator).GetMethod("PutPricelistItemsOnTheSheet", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(download, {New List(Of PriceListSOPDTO)(), New List(Of PriceListPOPDTO) From {list}})
            ' The supplier and list code come back in H1 and I1, and the products in their saved
            ' order.
            Assert.Equal({"S001", "Q4", "GADGET", "WIDGET"}, {CStr(_sheet.Cell("H1")).Trim(), CStr(_sheet.Cell("I1")).Trim(), CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("A3")).Trim()})
            Assert.Equal(3.4, CDbl(_sheet.Cell("B3")), 5)
        End Sub

        <Fact>
        Public Sub AListThatFillsItsRangeIsDownloadedWhole()
            Call New BehindTheSelector(PurchaseList("Q6", True, "GADGET", "WIDGET")).SaveBatch()
            _sheet.Sheet.Range("A1:K6").Value = Nothing
            Dim download = PurchaseList("Q0", True)
            ' Narrows both ranges to rows 2 and 3, so the two saved products fill them exactly.
            _sheet.Name("PriceListArrayMainDTO.ProductServiceCode", "$A$2:$A$3")
            _sheet.Name("PriceListArrayMainDTO.PriceListPOP.PriceListPOP_1.Price", "$B$2:$B$3")
            Assert.Empty(download.ValidateRanges())
            GetType(Prilelia.Excelerator.PriceList.Excelerator).GetMethod("PutPricelistItemsOnTheSheet", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(download, {New List(Of PriceListSOPDTO)(), New List(Of PriceListPOPDTO) From {download.FinanceBrowseAPI.GetPOPData("S001", "Q6")}})
            Assert.Equal({"GADGET", "WIDGET"}, {CStr(_sheet.Cell("A2")).Trim(), CStr(_sheet.Cell("A3")).Trim()})
            Assert.Equal(3.4, CDbl(_sheet.Cell("B3")), 5)
        End Sub

        <Fact>
        Public Sub TheSupplierAndCustomerBrowsesListTheCompanysAccounts()
            ' What the browses' windows (WPF) would list, through the module's browse API.
            Dim source = _sheet.PriceListModule().PriceListExcelMetaDataSource
            Assert.Contains("S001", source.SupplierBrowse.FinanceBrowseAPI.GetSuppliers().Select(Function(a) a.AccountCode.Trim()))
            Assert.Contains("C002", source.CustomerBrowse.FinanceBrowseAPI.GetCustomers().Select(Function(a) a.AccountCode.Trim()))
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveIsRefused()
            ' licensed False keeps the program's own licence check on the API.
            Dim behind As New BehindTheSelector(PurchaseList("Q3", False, "WIDGET"))
            Assert.Contains("not licenced", Assert.ThrowsAny(Of Exception)(Sub() behind.SaveBatch()).Message)
            ' A refused save writes no rows for Q3.
            Assert.Equal(0, Convert.ToInt32(_sheet.Scalar("select count(*) from polistm where price_list = 'Q3'")))
        End Sub
    End Class
End Namespace
