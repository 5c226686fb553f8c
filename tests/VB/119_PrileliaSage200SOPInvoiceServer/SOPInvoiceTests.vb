Imports System.Text
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Types.SOPInvoice
Imports Sage.Accounting.SOP
Imports Tests.Sage200Modules
Imports Xunit

Namespace SOPInvoiceServer

    ''' <summary>
    ''' The SOP invoice server API as its bindings join it: the invoice document of a sales order
    ''' posted through the sales order module and made ready for invoicing in Sage.
    ''' </summary>
    <Collection(SageScope.Company)>
    Public Class SOPInvoiceTests

        ''' <summary>
        ''' Saves one order through the sales order server bindings in a container of their own and
        ''' returns the document number read from the DTO after the save.
        ''' </summary>
        Private Shared Function PostOrder() As String
            Using container = SageScope.Build(New Prilelia.Sage200.SalesOrder.Server.SalesOrderStandardObjectBindings())
                ' "INV" plus the first 8 hex digits of a new Guid ("N" format has no hyphens)
                ' gives each run its own account document number.
                Dim order As New SalesOrderDTO With {.Account = "BRO001", .DocumentDate = Date.Today, .AccountDocumentNo = "INV" & Guid.NewGuid().ToString("N").Substring(0, 8), .SourceId = 1}
                order.Children.AddChild(New SalesOrderItemDTO With {.Code = "BOLT", .LineQuantity = 20, .UnitPrice = 0.1D, .Warehouse = "Home", .SourceId = 2})
                Dim batch As New SalesOrderBaseDTO()
                batch.SalesOrderList.Add(order)
                Dim saved = SageScope.Api(Of ISalesOrderAPI)(container).Save(batch)
                ' The second argument lists every save message, one a line, so a failure shows
                ' why.
                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Return order.DocumentNo
            End Using
        End Function

        <Fact>
        Public Sub OrderReadyForInvoicingGivesItsInvoiceDocumentAndAReprintLater()
            Dim number = PostOrder()
            ' Made ready for invoice printing in Sage itself.
            Dim order = New SOPOrders().Single(Function(o) o.DocumentNo = number)
            order.ReadyForInvoicePrint = True
            order.Update()

            Using container = SageScope.Build(New Prilelia.Sage200.SOPInvoice.Server.StandardObjectBindings())
                Dim api = SageScope.Api(Of ISOPInvoiceAPI)(container)

                ' Only the invoice server bindings are in this container; the order was posted
                ' from the other one.
                Dim invoice = api.GetSOPInvoice(number)

                Assert.True(invoice.CanPrintInvoice)
                Assert.Equal(number, invoice.OrderDocumentNumber)
                Assert.Equal("BRO001", invoice.OrderDetails.Account)
                ' The PDF bytes are decoded as UTF-8 and searched for the report name.
                Assert.Contains("Report: #SOP Invoice.report", Encoding.UTF8.GetString(invoice.PDF))
                ' Asking again gives the same invoice document number, so the second request does
                ' not create a new document.
                Assert.Equal(invoice.SOPInvoiceDocumentNumber, api.GetSOPInvoice(number).SOPInvoiceDocumentNumber)
            End Using
        End Sub

        <Fact>
        Public Sub OrderNotReadyGivesNoDocumentAndAnUnknownOneIsRefused()
            Dim number = PostOrder()
            Using container = SageScope.Build(New Prilelia.Sage200.SOPInvoice.Server.StandardObjectBindings())
                Dim api = SageScope.Api(Of ISOPInvoiceAPI)(container)

                Dim invoice = api.GetSOPInvoice(number)

                ' An order not marked ready cannot be printed and comes without PDF bytes.
                Assert.False(invoice.CanPrintInvoice)
                Assert.Null(invoice.PDF)
                ' An unknown number is refused with a plain Exception that names the number.
                Dim ex = Assert.Throws(Of Exception)(Function() api.GetSOPInvoice("NOSUCH"))
                Assert.Equal("Invalid document number NOSUCH", ex.Message)
            End Using
        End Sub
    End Class

End Namespace
