Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Authentication
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports Prilelia.Excelerator.IxleVo.Distribution.Browse
Imports Prilelia.Excelerator.Types.Events
Imports Xunit

Namespace EnterpriseClients

    ''' <summary>The add-in's confirmations, answered yes.</summary>
    Public Class ConfirmedYes
        Implements IHandleEvent(Of DisplayConfirmationEvent)
        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Answers every confirmation yes, so a SaveBatch goes on to the server without waiting
            ' on a dialog.
            e.Result = True
        End Sub
    End Class

    Public Class EnterpriseModuleTests
        Implements IClassFixture(Of Authentication.EnterpriseServerFixture)

        ''' <summary>
        ''' Declared only so that xUnit starts the server fixture for this class.
        ''' </summary>
        Public Sub New(fixture As Authentication.EnterpriseServerFixture)
        End Sub

        ''' <summary>The sign-in as the Enterprise container joins it; the token header is shared.</summary>
        Private Shared Function LogIn(user As String, password As String) As AuthenticationProvider
            ' Both the provider and its login inspector get this same instance, which is the
            ' header that holds the token.
            Dim headers = New MessageHeaderProvider()
            Dim provider = New AuthenticationProvider() With {
                .MessageHeaderProvider = headers,
                .LoginMessageInspector = New MessageInspector() With {.MessageHeaderProvider = headers}}
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            ' The credentials are sent encrypted. Login returns whether the sign-in worked, and
            ' the assert ends the test at once if it did not.
            Assert.True(provider.Login(False, crypt.StringEncrypt(user), crypt.StringEncrypt(password), Nothing))
            Return provider
        End Function

        ''' <summary>
        ''' A module as the Enterprise loader makes it after the log-in (its factory, named as the
        ''' module definition names it, with the user's application), on a sheet with the given
        ''' ranges and cells.
        ''' </summary>
        Private Shared Function MakeModule(Of T)(provider As AuthenticationProvider, factory As EnterpriseExceleratorFactoryBase(Of T),
                                                 ranges As (String, String)(), cells As (String, Object)()) As Prilelia.Excelerator.Core.ExceleratorBase
            ' Every module gets its own Excel instance and a new workbook.
            Dim excel As New Microsoft.Office.Interop.Excel.Application()
            Dim sheet = CType(excel.Workbooks.Add().ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            For Each range In ranges
                ' Names follow the form sheet__field. On a sheet named Sheet1,
                ' ("StockDTO.Product", "$B$2:$B$6") becomes Sheet1__StockDTO.Product, referring to
                ' =Sheet1!$B$2:$B$6.
                excel.ActiveWorkbook.Names.Add(sheet.Name & "__" & range.Item1, "=" & sheet.Name & "!" & range.Item2)
            Next
            For Each cell In cells
                sheet.Range(cell.Item1).Select()
                sheet.Range(cell.Item1).Value = cell.Item2
            Next
            ' The container mirrors the add-in's: eventing, the global event handler with one per
            ' lifetime scope, this Excel instance, and ConfirmedYes for confirmations.
            Dim addin As New ContainerBuilder()
            addin.RegisterEventing()
            addin.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)().As(Of ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            addin.RegisterInstance(excel).As(Of Microsoft.Office.Interop.Excel.Application)()
            addin.RegisterType(Of ConfirmedYes)().As(Of IHandleEvent(Of DisplayConfirmationEvent))()
            ' Applications are matched on the factory's class name. ExceleratorStockFactory takes
            ' the application named Stock, and Single throws unless the user has exactly one such
            ' application.
            factory.ApplicationDetail = provider.Applications.Single(Function(a) factory.GetType().Name = "Excelerator" & a.Name & "Factory")
            ' CreateExcelerator is called through IExceleratorFactory, and the built container
            ' becomes the module's parent scope.
            Return CType(factory, IExceleratorFactory).CreateExcelerator(addin.Build())
        End Function

        ''' <summary>The server's licence check refuses the call: its fault comes back to the client.</summary>
        Private Shared Sub RefusedByTheServersLicenceCheck(job As Action)
            ' ThrowsAny accepts any exception type; the FaultException check follows as a separate
            ' assert, so subclasses of FaultException also pass.
            Dim refused = Assert.ThrowsAny(Of Exception)(job)
            Assert.IsAssignableFrom(Of System.ServiceModel.FaultException)(refused)
            Assert.Contains("Product not licenced", refused.Message)
        End Sub

        ''' <summary>
        ''' Supplier and PO number are single cells, while PO line numbers and received quantities
        ''' are four-row columns starting at row 5.
        ''' </summary>
        Private Shared ReadOnly ReceiptRanges As (String, String)() = {("POReceiptBatchDTO.Supplier", "$B$1"), ("POReceiptDTO.PONumber", "$B$2"),
                               ("POReceiptDTO.POLineNumber", "$A$5:$A$8"), ("POReceiptDetailDTO.ReceivedQty", "$D$5:$D$8")}
        Private Shared ReadOnly Receipt As (String, Object)() = {("B1", "S001"), ("B2", "PO0001"), ("A5", 1), ("D5", 2)}

        <Fact>
        Public Sub AfterTheLogInTheReceiptsModuleIsMadeWithTheServersMetadata()
            Dim provider = LogIn("CLERK", "clerk")
            ' No cells are filled, because making the module already loads its metadata from the
            ' server.
            Dim receipts = CType(MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.POReceipts.ExceleratorPOReceiptsFactory(), ReceiptRanges, {}), Prilelia.Excelerator.POReceipts.Excelerator)
            Assert.NotNull(receipts.POReceiptsAPI)
            Assert.NotEmpty(receipts.MetaDataSource.GetMetaData())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AReceiptValidatedThroughTheServerIsRefusedByItsLicenceCheck()
            Dim provider = LogIn("CLERK", "clerk")
            Dim receipts = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.POReceipts.ExceleratorPOReceiptsFactory(), ReceiptRanges, Receipt)

            ' Validation goes to the server, and the server's licence check faults it.
            RefusedByTheServersLicenceCheck(Sub() receipts.ValidateBatch())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AReceiptSaveConfirmedIsRefusedByTheServersLicenceCheck()
            Dim provider = LogIn("CLERK", "clerk")
            Dim receipts = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.POReceipts.ExceleratorPOReceiptsFactory(), ReceiptRanges, Receipt)

            ' ConfirmedYes lets the save past its confirmation, so the call reaches the server.
            RefusedByTheServersLicenceCheck(Sub() receipts.SaveBatch())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub TheStockSheetTakesTheRolesHeadingAndMandatoryFlag()
            Dim provider = LogIn("MANAGER", "manager")
            Dim stock = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Stock.ExceleratorStockFactory(),
                                   {("StockDTO.Warehouse", "$A$2:$A$6"), ("StockDTO.Product", "$B$2:$B$6")}, {})

            ' The description has no range on this sheet, yet its cached metadata still carries
            ' the heading and mandatory flag from the role.
            Dim description = stock.ExcelMetaDataCache.GetData()("StockDTO.Description").ExcelData

            Assert.Equal(("Item description", True), (description.RangeHeading, description.IsMandatory))
            provider.Logout()
        End Sub

        ''' <summary>
        ''' Description is left out on purpose; a test that needs it appends its range.
        ''' </summary>
        Private Shared ReadOnly StockRanges As (String, String)() = {("StockDTO.Warehouse", "$A$2:$A$6"), ("StockDTO.Product", "$B$2:$B$6")}

        <Fact>
        Public Sub AStockRowWithoutTheRolesMandatoryDescriptionIsStoppedOnTheSheet()
            Dim provider = LogIn("MANAGER", "manager")
            Dim stock = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Stock.ExceleratorStockFactory(), StockRanges, {("A2", "W1"), ("B2", "WIDGET")})
            stock.NonInteractiveMode = True

            ' The missing mandatory range is caught on the client, so exactly one result comes
            ' back and the server's licence check is never reached; compare the next test.
            Dim stopped = stock.ValidateBatch().Single()

            ' In this result, SourceId names the missing field rather than a row.
            Assert.Equal(("MandatoryRangeMissing", "StockDTO.Description"), (stopped.MessageId, stopped.SourceId))
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AStockRowWithADescriptionGoesOnToTheServersLicenceCheck()
            Dim provider = LogIn("MANAGER", "manager")
            ' Append returns a new sequence, so the shared StockRanges array stays unchanged for
            ' the other tests.
            Dim stock = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Stock.ExceleratorStockFactory(),
                                   StockRanges.Append(("StockDTO.Description", "$C$2:$C$6")).ToArray(), {("A2", "W1"), ("B2", "WIDGET"), ("C2", "Blue widget")})
            stock.NonInteractiveMode = True

            RefusedByTheServersLicenceCheck(Sub() stock.ValidateBatch())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub TheStockSheetsBrowsesListTheCompanysRecordsThroughTheServer()
            Dim provider = LogIn("MANAGER", "manager")
            Dim stock = CType(MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Stock.ExceleratorStockFactory(),
                                         {("StockDTO.Warehouse", "$A$2:$A$6"), ("StockDTO.Product", "$B$2:$B$6")}, {}), Prilelia.Excelerator.Stock.Excelerator)
            ' The enterprise metadata source wraps the common stock one; the common source's
            ' browses are cast to their concrete types to reach the APIs behind them.
            Dim enterprise = CType(stock.ExcelMetaDataSource, Prilelia.Excelerator.Enterprise.Clients.Stock.EnterpriseExcelStockMetaDataSource)
            Dim source = CType(enterprise.CommonMetaDataSource, Prilelia.Excelerator.Stock.StockExcelMetaDataSource)

            ' What the unit, supplier and buying unit browses' windows (WPF) would list,
            ' from the stock application's browse APIs.
            Assert.Contains("EACH", CType(source.StockUnits, StockUnits).DistributionBrowseAPI.GetStockUnits().Select(Function(u) u.UnitCode))
            Assert.Contains("S001", CType(source.Suppliers, Suppliers).DistributionBrowseAPI.GetSuppliers().Select(Function(a) a.AccountCode))
            ' The standard buying unit browse is the price list's UnitBrowse, and it lists units
            ' through its finance API.
            Assert.Contains("EACH", CType(source.StandardBuyingUnits, Prilelia.Excelerator.PriceList.Browse.UnitBrowse).FinanceBrowseAPI.GetStockUnits().Select(Function(u) u.UnitCode))
            provider.Logout()
        End Sub

        <Fact>
        Public Sub APriceListValidatedThroughTheServerIsRefusedByItsLicenceCheck()
            Dim provider = LogIn("MANAGER", "manager")
            ' The price list's account and list code sit in the single cells H1 and I1, while
            ' product codes and prices fill columns A and B from row 2.
            Dim priceList = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.PriceList.ExceleratorPriceListFactory(),
                                       {("PriceListArrayMainDTO.ProductServiceCode", "$A$2:$A$6"), ("PriceListArrayMainDTO.PriceListPOP.PriceListPOP_1.Price", "$B$2:$B$6"),
                                        ("PriceListArrayMainDTO.PriceListPOP.PriceListPOP_1.Account", "$H$1"), ("PriceListArrayMainDTO.PriceListPOP.PriceListPOP_1.PriceList", "$I$1")},
                                       {("H1", "S001"), ("I1", "Q1"), ("A2", "WIDGET"), ("B2", 2.4)})

            RefusedByTheServersLicenceCheck(Sub() priceList.ValidateBatch())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub ASupplierValidatedThroughTheServerIsRefusedByItsLicenceCheck()
            Dim provider = LogIn("MANAGER", "manager")
            ' One new supplier, S900, in row 2 is enough to send validation to the server.
            Dim suppliers = MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Supplier2.ExceleratorSupplierFactory(),
                                       {("SupplierDTO.AccountCode", "$A$2:$A$6"), ("SupplierDTO.Name", "$B$2:$B$6")},
                                       {("A2", "S900"), ("B2", "New supplier")})

            RefusedByTheServersLicenceCheck(Sub() suppliers.ValidateBatch())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub TheSupplierSheetsBrowsesListTheCompanysRecordsThroughTheServer()
            Dim provider = LogIn("MANAGER", "manager")
            ' Only the account column is mapped, because listing the browses needs no data on the
            ' sheet.
            Dim suppliers = CType(MakeModule(provider, New Prilelia.Excelerator.Enterprise.Clients.Supplier2.ExceleratorSupplierFactory(),
                                             {("SupplierDTO.AccountCode", "$A$2:$A$6")}, {}), Prilelia.Excelerator.Supplier2.SupplierExcelerator)
            Dim enterprise = CType(suppliers.ExcelMetaDataSource, Prilelia.Excelerator.Enterprise.Clients.Supplier2.EnterpriseExcelSupplierMetaDataSource)
            Dim source = CType(enterprise.CommonMetaDataSource, Prilelia.Excelerator.Supplier2.SupplierExcelMetaDataSource)

            ' What the supplier and retention code browses' windows (WPF) would list, from the
            ' supplier application's browse API.
            Assert.Contains("S001", source.SupplierBrowse.FinanceBrowseAPI.GetSuppliers().Select(Function(a) a.AccountCode.Trim()))
            ' Retention codes are trimmed before comparing, in the same way as the supplier codes
            ' above.
            Assert.Contains("R5", source.RetentionCodeBrowse.FinanceBrowseAPI.GetRetentionCodes().Select(Function(r) r.RetentionCode.Trim()))
            provider.Logout()
        End Sub

    End Class

End Namespace
