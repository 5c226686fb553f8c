Imports System.IO
Imports Autofac
Imports Prilelia.CrmService.StandIn
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Sage200.SalesOrder
Imports Prilelia.Excelerator.Sage200.SalesOrder.MetaData
Imports Prilelia.Excelerator.Sage200.SalesOrder.Orders
Imports Prilelia.Excelerator.Sage200.Services.SalesOrder
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.SalesOrder.Server
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Sage.Accounting.POP
Imports Tests.Sage200Modules
Imports Xunit

Namespace SalesOrderClients

    ''' <summary>The CRM settings as the user keeps them (the client's settings screen stores them).</summary>
    Public Class CrmSettings
        Implements ICRMSettings

        ''' <summary>
        ''' Settings is a settable property, so Quotations can swap in a whole CRMSettingsDTO with
        ''' an object initializer. ReadSettings then hands back whatever object that property holds
        ''' at the time of the call.
        ''' </summary>
        Public Property Settings As New CRMSettingsDTO()

        Public Function ReadSettings() As CRMSettingsDTO Implements ICRMSettings.ReadSettings
            Return Settings
        End Function
    End Class

    ''' <summary>
    ''' The sales order, quotation and return modules (130) as their bindings join them, over their
    ''' server (069): the pick lists and print pickers are windows, so the download picker picks the
    ''' numbers a test gives. Quotations link CRM opportunities through the CRM stand-in.
    ''' </summary>
    <Collection(SageScope.Company)>
    Public Class SalesOrderModuleTests
        Implements IDisposable

        ''' <summary>
        ''' xUnit builds a fresh instance of this class for each test and disposes it afterwards.
        ''' Each test therefore gets its own CRM service, loaded from CrmData.json beside the test
        ''' assembly, and Dispose below tears it down when the test ends.
        ''' </summary>
        Private ReadOnly _crm As New CrmServiceStandIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json"))

        Public Sub Dispose() Implements IDisposable.Dispose
            _crm.Dispose()
        End Sub

        ''' <summary>
        ''' This returns a closure over the resolved application object, not the version number
        ''' itself. SageVersion is therefore read each time the metadata source calls the function,
        ''' not once when the registration resolves.
        ''' </summary>
        Private Shared Function Version(c As IComponentContext) As Func(Of Integer)
            Dim sage = c.Resolve(Of Prilelia.API.Types.Interfaces.ISageApplication)()
            Return Function() sage.SageVersion
        End Function

        ''' <summary>The sheet of a module: a header row and its lines, rows 2 to 5.</summary>
        Private Shared Sub Ranges(sheet As OrderSheet, header As String, line As String)
            sheet.AddRange(header & ".Account", "$A$2:$A$5", True)
            sheet.AddRange(header & ".DocumentNo", "$B$2:$B$5", True)
            sheet.AddRange(header & ".AccountDocumentNo", "$C$2:$C$5", True)
            sheet.AddRange(line & ".Code", "$D$2:$D$5", True)
            sheet.AddRange(line & ".Warehouse", "$E$2:$E$5", True)
            ' Quantity, price, net, tax and line number are left in general format so Excel keeps
            ' them as numbers. The tests read them back with CDbl, and that depends on it.
            sheet.AddRange(line & ".LineQuantity", "$F$2:$F$5")
            sheet.AddRange(line & ".UnitPrice", "$G$2:$G$5")
            sheet.AddRange(line & ".LineNet", "$H$2:$H$5")
            sheet.AddRange(line & ".LineTaxValue", "$I$2:$I$5")
            sheet.AddRange(line & ".LineNumber", "$J$2:$J$5")
            sheet.AddRange(line & ".Fulfilment", "$K$2:$K$5", True)
        End Sub

        Private Shared Function Orders() As OrderSheet
            Dim sheet As New OrderSheet(New SalesOrderStandardObjectBindings(),
                Sub(builder)
                    ' The options service is one per lifetime scope, so resolving from the
                    ' container gives the metadata source registered next the same instance as any
                    ' other user in that scope.
                    builder.Register(Function(c) New SalesOrderOptionsService("Sage200SalesOrderTests", "sales orders")).As(Of IOptionsConfigurationService)().InstancePerLifetimeScope()
                    builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesOrderExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), Version(c)))
                    builder.RegisterType(Of SalesOrderExceleratorService)().As(Of ExceleratorServicesBase)()
                    ' The excelerator is registered both as itself and as ExceleratorBase, with
                    ' one instance per scope. Post's Module(Of ExceleratorBase) and a test's
                    ' Module(Of SalesOrderExcelerator) therefore reach the same object within one
                    ' OrderSheet.
                    builder.RegisterType(Of SalesOrderExcelerator)().AsSelf().As(Of ExceleratorBase)().InstancePerLifetimeScope()
                    builder.Register(Function(c)
                                         Dim api = c.Resolve(Of ISalesOrderAPI)()
                                         ' The fetch lambda captures the API resolved here.
                                         ' Because the picker is SingleInstance and also AsSelf,
                                         ' the picker a test gets from Module(Of DocumentPicker)
                                         ' to fill Numbers is the same object the excelerator
                                         ' resolves as its IOrder browse.
                                         Return New DocumentPicker(Function(a) api.GetSalesOrdersByDocumentNumbers(a), c.Resolve(Of ISpreadsheetIOAPI)())
                                     End Function).AsSelf().As(Of IOrder)().As(Of Prilelia.Excelerator.Sage200.Browses.Order.IAdditionalChargesBrowse)().As(Of IItemPrint)().SingleInstance()
                End Sub)
            Ranges(sheet, "SalesOrderDTO", "SalesOrderItemDTO")
            Return sheet
        End Function

        ''' <summary>
        ''' Quotations is an instance method rather than Shared because its CRM registration reads
        ''' _crm.ServiceUrl, the service this test instance owns.
        ''' </summary>
        Private Function Quotations() As OrderSheet
            Dim sheet As New OrderSheet(New SalesQuotationStandardObjectBindings(),
                Sub(builder)
                    ' The CRM provider's settings point at this test's CRM service URL. As a
                    ' result, the opportunity checks made when a quotation is saved go to the data
                    ' loaded from CrmData.json.
                    builder.Register(Function(c) New CrmServiceProvider With {
                        .CrmSettings = New CrmSettings With {.Settings = New CRMSettingsDTO With {.URL = _crm.ServiceUrl, .UserName = "admin", .Password = "crm"}}
                    }).As(Of ICrmServiceProvider)()
                    builder.Register(Function(c) New SalesOrderOptionsService("Sage200SalesQuotationTests", "quotations")).As(Of IOptionsConfigurationService)().InstancePerLifetimeScope()
                    ' The quotation metadata source also takes an OpportunityMetaData. The sheet
                    ' carries the opportunity id in column L, named in the AddRange call below.
                    builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesQuotationExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), Version(c), New OpportunityMetaData()))
                    builder.RegisterType(Of SalesQuotationExceleratorService)().As(Of ExceleratorServicesBase)()
                    builder.RegisterType(Of SalesQuotationExcelerator)().AsSelf().As(Of ExceleratorBase)().InstancePerLifetimeScope()
                    ' The quotation browse asks for the picked quotations with quotation arguments.
                    builder.Register(Function(c)
                                         Dim api = c.Resolve(Of ISalesQuotationAPI)()
                                         ' The browse passes OrderDataServiceArgs. Its
                                         ' GetTheseCodes, the picked numbers, is wrapped again as
                                         ' QuotationsDataServiceArgs with the same False flag.
                                         Return New DocumentPicker(Function(a) api.GetQuotationsByDocumentNumbers(New QuotationsDataServiceArgs(a.GetTheseCodes, False)), c.Resolve(Of ISpreadsheetIOAPI)())
                                     End Function).AsSelf().As(Of IOrder)().As(Of Prilelia.Excelerator.Sage200.Browses.Order.IAdditionalChargesBrowse)().As(Of IItemPrint)().SingleInstance()
                End Sub)
            Ranges(sheet, "QuotationDTO", "QuotationItemDTO")
            ' Column L keeps general format, so the opportunity id stays a number, as with the
            ' 1001 and 1003 the tests set.
            sheet.AddRange("QuotationDTO.OpportunityID", "$L$2:$L$5")
            Return sheet
        End Function

        ''' <summary>
        ''' Returns wires two pickers. One is SingleInstance and registered only as itself; it
        ''' fetches sales orders as returns, goes straight into SalesReturnsExcelerator's
        ''' constructor, and is the one tests reach with Module(Of DocumentPicker). The other is
        ''' built with Nothing for both arguments and is what IOrder, IAdditionalChargesBrowse and
        ''' IItemPrint resolve to.
        ''' </summary>
        Private Shared Function Returns() As OrderSheet
            Dim sheet As New OrderSheet(New ReturnStandardObjectBindings(),
                Sub(builder)
                    builder.Register(Function(c) New SalesOrderOptionsService("Sage200SalesReturnTests", "returns")).As(Of IOptionsConfigurationService)().InstancePerLifetimeScope()
                    builder.Register(Of IExcelMetaDataSource)(Function(c) New SalesReturnExcelMetadataSource(c.Resolve(Of IOptionsConfigurationService)(), Version(c)))
                    builder.RegisterType(Of SalesReturnsExceleratorService)().As(Of ExceleratorServicesBase)()
                    ' The sales orders picked come back as returns, as the bindings' order browse fetches them.
                    builder.Register(Function(c)
                                         Dim api = c.Resolve(Of ISalesReturnsAPI)()
                                         Return New DocumentPicker(Function(a) api.GetSalesOrderAsReturnsByDocumentNumbers(a), c.Resolve(Of ISpreadsheetIOAPI)())
                                     End Function).AsSelf().SingleInstance()
                    ' The returns excelerator is built by hand so its constructor receives the
                    ' fetching picker above rather than whatever IOrder resolves to.
                    builder.Register(Function(c) New SalesReturnsExcelerator(c.Resolve(Of Prilelia.Excelerator.Sage200.Finance.IOrderExceleratorServiceAggregate)(), c.Resolve(Of DocumentPicker)())) _
                        .AsSelf().As(Of ExceleratorBase)().InstancePerLifetimeScope()
                    builder.RegisterInstance(New DocumentPicker(Nothing, Nothing)).As(Of IOrder)().As(Of Prilelia.Excelerator.Sage200.Browses.Order.IAdditionalChargesBrowse)().As(Of IItemPrint)()
                End Sub)
            Ranges(sheet, "ReturnDTO", "ReturnItemDTO")
            Return sheet
        End Function

        ''' <summary>
        ''' Each call writes one item row: code in D, the fixed warehouse Home in E, quantity in F
        ''' and price in G. When price is omitted, G is set to Nothing and the cell is left empty.
        ''' </summary>
        Private Shared Sub Line(f As OrderSheet, row As Integer, code As String, quantity As Double, Optional price As Object = Nothing)
            f.Set("D" & row, code) : f.Set("E" & row, "Home") : f.Set("F" & row, quantity) : f.Set("G" & row, price)
        End Sub

        Private Shared Function ReadBack(f As OrderSheet, number As String) As SalesOrderDTO
            ' Single fails the test unless exactly one order comes back for the number. The cast
            ' to SalesOrderDTO exposes SalesOrderItemList for the line assertions.
            Return CType(f.Module(Of ISalesOrderAPI)().GetSalesOrdersByDocumentNumbers(New OrderDataServiceArgs(New List(Of String) From {number}, False)).Single(), SalesOrderDTO)
        End Function

        ''' <summary>An order posted from the sheet: in Sage, and on the sheet with its number.</summary>
        Private Shared Function Post(f As OrderSheet, account As String, code As String, quantity As Double, price As Double) As String
            ' The customer document number is PO plus the first 8 uppercase hex digits of a new
            ' GUID, for example PO3F9A12BC. Each run therefore posts a fresh reference.
            f.Set("A2", account) : f.Set("C2", OrderSheet.Unique("PO")) : Line(f, 2, code, quantity, price)
            ' Saving goes through ExceleratorBase, so the same helper posts from whichever
            ' module's scope f was built as; the quotation download test uses it too.
            f.Module(Of ExceleratorBase)().SaveBatch()
            ' Errors and faults are checked before B2 is read. A refused save then fails here,
            ' rather than returning an empty number to the caller.
            Assert.Empty(f.User.Errors)
            Assert.Empty(f.User.Faults)
            Return CStr(f.Get("B2"))
        End Function

        <Fact>
        Public Sub SaveBatch_PostsTheOrderWithItsAdditionalCharge_AndWritesItsNumberBack()
            Using f = Orders()
                f.Set("A2", "ABB001") : f.Set("C2", OrderSheet.Unique("PO"))
                ' Row 3 holds only a code and a price, with no account, so it belongs to the row-2
                ' order. The read-back shows it saved as that order's second line, CARR with net
                ' 7; WIDGET's net is 3 × 12.5 = 37.5.
                Line(f, 2, "WIDGET", 3, 12.5) : f.Set("D3", "CARR") : f.Set("G3", 7)

                f.Module(Of SalesOrderExcelerator)().SaveBatch()

                Assert.Empty(f.User.Faults)
                Dim number = CStr(f.Get("B2"))
                Assert.False(String.IsNullOrEmpty(number))
                Assert.Equal({"WIDGET:37.5", "CARR:7"}, ReadBack(f, number).SalesOrderItemList.Select(Function(l) l.Code & ":" & CDec(l.LineNet).ToString()))
            End Using
        End Sub

        <Fact>
        Public Sub CalculateValues_WritesTheLinesNetAndTax_AndSavesNothing()
            Using f = Orders()
                f.Set("A2", "ABB001") : Line(f, 2, "GADGET", 2, 20)

                f.Module(Of SalesOrderExcelerator)().CalculateValues()

                Assert.Empty(f.User.Faults)
                ' The net is 2 × 20 = 40. The tax of 8 is a fifth of that net. An empty B2 shows
                ' that calculating did not post an order.
                Assert.Equal({40.0, 8.0}, {CDbl(f.Get("H2")), CDbl(f.Get("I2"))})
                Assert.Null(f.Get("B2"))
            End Using
        End Sub

        ''' <summary>Saving and generating purchase orders raises one for the order's back-to-back line.</summary>
        <Fact>
        Public Sub SaveAndGeneratePO_RaisesAPurchaseOrderForTheBackToBackLine()
            Using f = Orders()
                f.Set("A2", "ABB001") : f.Set("C2", OrderSheet.Unique("PO")) : Line(f, 2, "WIDGET", 4) : f.Set("K2", "BackToBack")
                ' The purchase orders are counted before saving. Skip(before).Single() then
                ' requires exactly one new one after the existing ones, and it must be for
                ' supplier SUP001.
                Dim before = New POPOrders().Count

                f.Module(Of SalesOrderExcelerator)().SaveAndGeneratePO()

                Assert.Empty(f.User.Faults)
                Assert.False(String.IsNullOrEmpty(CStr(f.Get("B2"))))
                Dim raised = New POPOrders().Cast(Of POPOrder)().Skip(before).Single()
                Assert.Equal("SUP001", raised.Supplier.Reference)
            End Using
        End Sub

        <Fact>
        Public Sub DownloadSalesOrder_PutsThePickedOrderOnTheSheet()
            Using f = Orders()
                Dim number = Post(f, "BRO001", "BOLT", 10, 0.1)
                Dim excelerator = f.Module(Of SalesOrderExcelerator)()
                ' Clearing the ranges empties the posted row, so the download itself has to
                ' rewrite A, B and D. Numbers is filled before DownloadSalesOrder, because
                ' DisplayBrowse fetches from that list.
                excelerator.ClearAllRanges()
                f.Module(Of DocumentPicker)().Numbers.Add(number)

                excelerator.DownloadSalesOrder()

                Assert.Equal({"BRO001", number, "BOLT"}, {f.Get("A2"), f.Get("B2"), f.Get("D2")})
                ' The downloaded line carries its line number, 1 for the only line.
                Assert.Equal(1.0, CDbl(f.Get("J2")))
            End Using
        End Sub

        ''' <summary>A line without a number, added to a saved order, is saved once the user carries on past the warning.</summary>
        <Fact>
        Public Sub SaveBatch_ANewLineOnASavedOrder_IsSavedWhenTheWarningIsAnsweredContinue()
            Using f = Orders()
                Dim number = Post(f, "ABB001", "BOLT", 10, 0.1)
                Dim excelerator = f.Module(Of SalesOrderExcelerator)()
                excelerator.ClearAllRanges()
                ' B2 names the saved order, but J2 gives the new line no number. This raises the
                ' ExistingOrderWithoutLineNumbers warning against range row 1, which User answers
                ' by continuing with the default option. The order then holds BOLT at 10 × 0.1 =
                ' 1.0 and WIDGET at 2 × 12.5 = 25.0.
                f.Set("A2", "ABB001") : f.Set("B2", number) : Line(f, 2, "WIDGET", 2, 12.5)

                excelerator.SaveBatch()

                Assert.Equal({"ExistingOrderWithoutLineNumbers:1"}, f.User.Warnings)
                Assert.Equal({"BOLT:1.0", "WIDGET:25.0"}, ReadBack(f, number).SalesOrderItemList.Select(Function(l) l.Code & ":" & CDec(l.LineNet).ToString()))
            End Using
        End Sub

        ''' <summary>A batch refused for another order's mistake leaves the saved order it amends as it was.</summary>
        <Fact>
        Public Sub SaveBatch_ARefusedBatch_LeavesTheSavedOrderItAmendsAsItWas()
            Using f = Orders()
                Dim number = Post(f, "ABB001", "BOLT", 10, 0.1)
                Dim excelerator = f.Module(Of SalesOrderExcelerator)()
                excelerator.ClearAllRanges()
                f.Set("A2", "ABB001") : f.Set("B2", number) : Line(f, 2, "WIDGET", 2, 12.5) : f.Set("J2", 2)
                f.Set("A3", "NOSUCH") : Line(f, 3, "BOLT", 1, 1)

                excelerator.SaveBatch()

                Assert.Equal({"InvalidCustomer:2"}, f.User.Faults)
                Assert.Equal({"BOLT:1.0"}, ReadBack(f, number).SalesOrderItemList.Select(Function(l) l.Code & ":" & CDec(l.LineNet).ToString()))
            End Using
        End Sub

        ''' <summary>A harmless mistake comes back against its row, and nothing is saved.</summary>
        <Fact>
        Public Sub SaveBatch_AnUnknownCustomer_IsReportedAgainstItsRow()
            Using f = Orders()
                ' The only order has the unknown account, so InvalidCustomer comes back against
                ' range row 1 and B2 stays empty.
                f.Set("A2", "NOSUCH") : Line(f, 2, "WIDGET", 1)

                f.Module(Of SalesOrderExcelerator)().SaveBatch()

                Assert.Equal({"InvalidCustomer:1"}, f.User.Faults)
                Assert.Null(f.Get("B2"))
            End Using
        End Sub

        ''' <summary>A quotation saved with the CRM opportunity on its row is linked to it.</summary>
        <Fact>
        Public Sub SaveBatch_LinksTheQuotationToTheOpportunityOnItsRow()
            Using f = Quotations()
                ' The opportunity id 1001 in L2 is checked afterwards by listing the quotations
                ' linked to that opportunity, for any status, and finding the new number among
                ' them.
                f.Set("A2", "ABB001") : Line(f, 2, "WIDGET", 2, 11) : f.Set("L2", 1001)

                f.Module(Of SalesQuotationExcelerator)().SaveBatch()

                Assert.Empty(f.User.Faults)
                Dim number = CStr(f.Get("B2"))
                Assert.Contains(number, f.Module(Of ISalesQuotationAPI)().GetSalesQuotesByOpportunity(OrderStatusFetchEnum.All, 1001).Select(Function(q) q.DocumentNo))
            End Using
        End Sub

        <Fact>
        Public Sub SaveBatch_AnOpportunityOfAnotherCustomer_IsReportedAgainstItsRow()
            Using f = Quotations()
                ' With opportunity 1003 on the row, the save is refused with InvalidOpportunityID
                ' against range row 1, and no number is written back.
                f.Set("A2", "ABB001") : Line(f, 2, "WIDGET", 2, 11) : f.Set("L2", 1003)

                f.Module(Of SalesQuotationExcelerator)().SaveBatch()

                Assert.Equal({"InvalidOpportunityID:1"}, f.User.Faults)
                Assert.Null(f.Get("B2"))
            End Using
        End Sub

        <Fact>
        Public Sub DownloadSalesOrder_PutsThePickedQuotationOnTheSheet()
            Using f = Quotations()
                ' Post saves through ExceleratorBase, which in this scope is the
                ' SalesQuotationExcelerator. The quotation's net read back in H2 is 2 × 11 = 22.
                Dim number = Post(f, "ABB001", "WIDGET", 2, 11)
                Dim excelerator = f.Module(Of SalesQuotationExcelerator)()
                excelerator.ClearAllRanges()
                f.Module(Of DocumentPicker)().Numbers.Add(number)

                excelerator.DownloadSalesOrder()

                Assert.Equal({"ABB001", number, "WIDGET"}, {f.Get("A2"), f.Get("B2"), f.Get("D2")})
                Assert.Equal(22.0, CDbl(f.Get("H2")))
            End Using
        End Sub

        ''' <summary>A return raised from an order: the order comes onto the sheet as a return, and saving posts it.</summary>
        <Fact>
        Public Sub DownloadSalesOrder_IntoAReturn_ThenSaveBatch_PostsTheReturn()
            Dim order As String
            ' The order is posted in its own Orders scope, which is disposed before the Returns
            ' scope opens; only the number carries across.
            Using f = Orders()
                order = Post(f, "ABB001", "GADGET", 5, 30)
            End Using

            Using f = Returns()
                f.Module(Of DocumentPicker)().Numbers.Add(order)
                Dim excelerator = f.Module(Of SalesReturnsExcelerator)()

                excelerator.DownloadSalesOrder()
                Assert.Equal({"ABB001", "GADGET"}, {f.Get("A2"), f.Get("D2")})
                ' Setting F2 to 2 returns two of the five units, so the saved return line is 2 ×
                ' 30 = 60.
                f.Set("F2", 2)
                excelerator.SaveBatch()

                Assert.Empty(f.User.Faults)
                Dim number = CStr(f.Get("B2"))
                Dim saved = f.Module(Of ISalesReturnsAPI)().GetReturnsByDocumentNumbers(New OrderDataServiceArgs(New List(Of String) From {number}, False)).Cast(Of ReturnDTO)().Single()
                Assert.Equal({"GADGET:60"}, saved.ReturnItemList.Select(Function(l) l.Code & ":" & CDec(l.LineNet).ToString()))
            End Using
        End Sub
    End Class

End Namespace
