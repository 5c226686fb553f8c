Imports Prilelia.API.Types.Licence
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.OrderPaymentAllocation.Server
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.SOP
Imports Tests.Sage200Modules
Imports Xunit

Namespace OrderPaymentAllocationServer

    ''' <summary>
    ''' The order payment allocation server API as its bindings join it (StandardObjectBindings):
    ''' payments taken for sales orders posted through the sales order module.
    ''' </summary>
    <Collection(SageScope.Company)>
    Public Class OrderPaymentAllocationTests

        ''' <summary>
        ''' A one-line sales order (100 of "BOLT" at 0.10 from warehouse "Home") is posted through
        ''' the sales order API in its own container. The DocumentNo that Save writes back onto the
        ''' same DTO is returned.
        ''' </summary>
        Private Shared Function PostOrder(account As String) As String
            Using container = SageScope.Build(New Prilelia.Sage200.SalesOrder.Server.SalesOrderStandardObjectBindings())
                Dim order As New SalesOrderDTO With {.Account = account, .DocumentDate = Date.Today, .AccountDocumentNo = NewId(), .SourceId = 1}
                order.Children.AddChild(New SalesOrderItemDTO With {.Code = "BOLT", .LineQuantity = 100, .UnitPrice = 0.1D, .Warehouse = "Home", .SourceId = 2})
                Dim batch As New SalesOrderBaseDTO()
                batch.SalesOrderList.Add(order)
                Dim saved = SageScope.Api(Of ISalesOrderAPI)(container).Save(batch)
                ' The second argument is the failure message, listing whatever errors the save
                ' returned.
                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Return order.DocumentNo
            End Using
        End Function

        Private Shared Function NewId() As String
            ' "PAY" plus eight upper-case hex digits of a new GUID. It serves as the order's
            ' account document number and as each payment row's SourceId.
            Return "PAY" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
        End Function

        ''' <summary>The sheet: a row for each payment, with its own id as the row's source.</summary>
        Private Shared Function Payments(ParamArray rows As OrderPaymentAllocationDTO()) As OrderPaymentAllocationBaseDTO
            Dim batch As New OrderPaymentAllocationBaseDTO()
            For Each row In rows
                batch.OrderPaymentAllocationList.Add(row)
            Next
            Return batch
        End Function

        Private Shared Function Payment(order As String, amount As Decimal, Optional method As String = "Cash") As OrderPaymentAllocationDTO
            Return New OrderPaymentAllocationDTO With {.DocumentNo = order, .SourceId = NewId(), .PaymentMethod = method, .PaymentReceived = amount, .PaymentReference = "REF"}
        End Function

        <Fact>
        Public Sub PaymentForALiveOrderIsRecordedOnItOnceOnly()
            Dim number = PostOrder("ABB001")
            Using container = SageScope.Build(New StandardObjectBindings())
                Dim api = SageScope.Api(Of IOrderPaymentAllocationAPI)(container)
                Dim row = Payment(number, 4D)

                Dim saved = api.Save(Payments(row))

                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Dim order = New SOPOrders().Single(Function(o) o.DocumentNo = number)
                ' Paid with the order: the flag is set, the value is 4 and the method is "Cash".
                Assert.Equal(New Object() {True, 4D, "Cash"}, {order.PaymentWithOrder, order.PaymentValue, order.PaymentMethod.Name})
                ' Same order and same SourceId as the first payment. The single error's single
                ' parameter must mention it was already received.
                Dim again = api.Save(Payments(New OrderPaymentAllocationDTO With {.DocumentNo = number, .SourceId = row.SourceId, .PaymentMethod = "Cash", .PaymentReceived = 4D}))
                Assert.Contains("already received", again.ErrorList.Single().Parameters.Single())
            End Using
        End Sub

        <Fact>
        Public Sub APaymentThatCompletesEarlierOnesMarksTheOrderFullyPaid()
            Dim number = PostOrder("ABB001")
            Using container = SageScope.Build(New StandardObjectBindings())
                Dim api = SageScope.Api(Of IOrderPaymentAllocationAPI)(container)
                Dim first = api.Save(Payments(Payment(number, 4D)))
                Assert.True(first.ErrorList.Count = 0, SageScope.Errors(first))
                ' The total is read after the first payment, and the second pays the rest. A total
                ' of 12, for example, would give a second payment of 8.
                Dim total = New SOPOrders().Single(Function(o) o.DocumentNo = number).TotalGrossValueIncSett

                Dim saved = api.Save(Payments(Payment(number, total - 4D)))

                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Dim order = New SOPOrders().Single(Function(o) o.DocumentNo = number)
                ' PaymentValue adds up both payments to the full total, and the type becomes Full.
                Assert.Equal(New Object() {total, SOPOrderPaymentTypeEnum.Full}, {order.PaymentValue, order.PaymentType})
            End Using
        End Sub

        <Fact>
        Public Sub PaymentForAnInvoicedOrderIsAllocatedToItsInvoice()
            Dim number = PostOrder("BRO001")
            ' Invoiced in Sage itself.
            Dim invoicing As New SOPPrintInvCredCoordinator With {.OrderNumberFrom = number, .OrderNumberTo = number}
            ' The From and To order numbers are both this order's number, so only this order is
            ' invoiced.
            invoicing.ApplyFilters()
            invoicing.PrepareInvoiceCreditsToPrint(False)
            ' The invoice is found by matching its SOPOrderReturnDbKey to the order's
            ' SOPOrderReturn key; Single requires exactly one.
            Dim invoice = New SOPInvoiceCredits().Single(Function(i) i.SOPOrderReturnDbKey = New SOPOrders().Single(Function(o) o.DocumentNo = number).SOPOrderReturn)
            Using container = SageScope.Build(New StandardObjectBindings())
                Dim api = SageScope.Api(Of IOrderPaymentAllocationAPI)(container)

                Dim saved = api.Save(Payments(Payment(number, 5D)))

                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Dim entry = New PostedSalesAccountEntries().Cast(Of PostedSalesAccountEntry)().Single(Function(e) e.URN = invoice.URN)
                ' Once the order is invoiced, the payment goes against the invoice's posted entry,
                ' whose outstanding value drops by 5.
                Assert.Equal(invoice.InvoicedGrossValue - 5D, entry.DocumentOutstandingValue)
            End Using
        End Sub

        <Fact>
        Public Sub UnknownOrderOrPaymentMethodFailsAndUnlicensedValidationIsRefused()
            Dim number = PostOrder("ABB001")
            Using container = SageScope.Build(New StandardObjectBindings())
                ' Two rows go in one batch: an order number that does not exist, and a real order
                ' paid by "Barter", which is not a payment method.
                Dim saved = SageScope.Api(Of IOrderPaymentAllocationAPI)(container).Save(Payments(Payment("NOSUCH", 1D), Payment(number, 1D, "Barter")))

                ' Exactly one error per row, in row order.
                Assert.Equal({"InvalidDocumentNumber", "InvalidPaymentMethod"}, saved.ErrorList.Select(Function(e) e.MessageId))
            End Using

            Dim licence As New ModuleLicence With {.Summary = New LicenceDataDTO With {.IsLicenced = False}}
            Using container = SageScope.Build(New StandardObjectBindings(), licence)
                ' Validate, not only Save, throws when unlicensed.
                Dim ex = Assert.Throws(Of LicenceException)(Function() SageScope.Api(Of IOrderPaymentAllocationAPI)(container).Validate(Payments(Payment(number, 1D))))
                Assert.Equal("ES200SORSTPR Error: Product not licenced", ex.Message)
            End Using
        End Sub
    End Class

End Namespace
