Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoPOReceipts

    ''' <summary>The PO receipts module on the demo company.</summary>
    Public Class POReceiptsCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.POReceipts/Prilelia.IxleVo.POReceipts/POReceiptsObjects.xml")
        End Sub

        ''' <summary>
        ''' Runs raw SQL through the company's Spring.NET AdoTemplate and returns the first column
        ''' of the first row. The save tests use it to read the database tables directly.
        ''' </summary>
        Public Function Scalar(sql As String) As Object
            Return GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate").ExecuteScalar(Data.CommandType.Text, sql)
        End Function
    End Class

    ''' <summary>
    ''' Shares the "IxleVo company" collection so these tests run serially against the database.
    ''' Each class that uses IClassFixture gets its own POReceiptsCompany.
    ''' </summary>
    <Collection("IxleVo company")>
    Public Class POReceiptJobTests
        Implements IClassFixture(Of POReceiptsCompany)

        Private ReadOnly _company As POReceiptsCompany
        Private ReadOnly _api As IPOReceiptsAPI

        Public Sub New(company As POReceiptsCompany)
            _company = company
            ' The licence is switched on again for every test, since xUnit creates a new instance
            ' per test and UnlicensedSaveIsRefused switches it off.
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of IPOReceiptsAPI)("POReceiptsAPI")
        End Sub

        ''' <summary>
        ''' Builds one batch holding one receipt for a single order line, with the whole quantity on
        ''' its one detail. The batch and the receipt both carry SourceId 3, so a message about
        ''' either points at the same sheet row. It is Friend so the save tests reuse it.
        ''' </summary>
        Friend Shared Function Batch(supplier As String, poNumber As String, line As Integer, qty As Double) As POReceiptBaseDTO
            Dim result As New POReceiptBaseDTO()
            Dim receiptBatch As New POReceiptBatchDTO() With {.Supplier = supplier, .SourceId = 3}
            result.POReceiptBatchList.Add(receiptBatch)
            Dim receipt As New POReceiptDTO() With {.PONumber = poNumber, .POLineNumber = line, .DeliveryQty = qty, .SourceId = 3}
            receiptBatch.POReceiptDTOList.Add(receipt)
            receipt.POReceiptDetailList.Add(New POReceiptDetailDTO() With {.ReceivedQty = qty})
            Return result
        End Function

        <Fact>
        Public Sub OrderNumberFillsItsOutstandingLines()
            Dim order = _api.ValidateOrder("PO0001", {1})
            Assert.Equal("S001", order.Supplier.TrimEnd())
            Dim line = Assert.Single(order.PODetailDTOList)
            Assert.Equal("WIDGET", line.Product.TrimEnd())
            Assert.Equal(6.0, line.QtyOrdered.Transaction - line.QtyReceived.Transaction)
            Assert.Equal("5000", Assert.Single(line.PONLDistributions).NominalCode)
            ' An unknown order number yields Nothing rather than an exception.
            Assert.Null(_api.ValidateOrder("PO9999", {1}))
        End Sub

        <Fact>
        Public Sub BrowseListsOutstandingLinesAndWarehouseBins()
            Dim browse = _company.GetObject(Of IPOReceiptsBrowse)("POReceiptsBrowseAPI")
            ' Filtered with {"P"}, PO0001 shows exactly one outstanding row: the same WIDGET line
            ' with 6 outstanding.
            Dim row = Assert.Single(browse.GetPOBrowseDetailsForPO("PO0001", {"P"}))
            Assert.Equal("WIDGET", row.Product)
            Assert.Equal(6.0, row.OutstandingQty)
            Assert.Contains(browse.GetBinsForWarehouse("01"), Function(b) b.Code.TrimEnd() = "A01")
        End Sub

        <Fact>
        Public Sub AStockLineIsReceivedAsItsStockItem()
            Dim receipts = Batch("S001", "PO0001", 1, 2)
            ' Comparing message ids rather than message objects makes a failure show which checks
            ' fired. Validate must also fill in the receipt's BoughtItem, which the next lines
            ' read.
            Assert.Empty(_api.Validate(receipts).Select(Function(e) e.MessageId))
            Dim item = receipts.POReceiptBatchList(0).POReceiptDTOList(0).BoughtItem
            Assert.Equal(("Widget", "EACH"), (item.Description.TrimEnd(), item.UnitCode.TrimEnd()))
        End Sub

        <Fact>
        Public Sub UnknownSupplierIsReportedAgainstItsBatch()
            Dim errors = _api.Validate(Batch("S999", "PO0001", 1, 2))
            ' SourceId 3 is the row Batch gives the batch, so the bad supplier is reported there.
            Assert.Contains(errors, Function(e) e.SourceId = 3 AndAlso e.MessageId = "poreceiptsInvalidSupplier")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Licensed(False)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Batch("S001", "PO0001", 1, 2)))
            Assert.Contains("not licenced", ex.Message)
            _company.Licence.Licensed(True)
            ' With the licence back, the order line must still read 10 ordered (10 − 4 = 6), so
            ' the refused save changed nothing.
            Assert.Equal(6.0, _api.ValidateOrder("PO0001", {1}).PODetailDTOList(0).QtyOrdered.Transaction - 4.0)
        End Sub
    End Class

    ''' <summary>A receipt saved, on a company of its own, so the other tests see the order as it was.</summary>
    <Collection("IxleVo company")>
    Public Class POReceiptSaveTests
        Implements IClassFixture(Of POReceiptsCompany)

        Private ReadOnly _company As POReceiptsCompany

        Public Sub New(company As POReceiptsCompany)
            _company = company
            _company.Licence.Licensed(True)
        End Sub

        ''' <summary>
        ''' Builds the same one-line receipt as POReceiptJobTests.Batch with a Price on the receipt;
        ''' passing Nothing leaves it without a price.
        ''' </summary>
        Private Shared Function Priced(price As Double?) As POReceiptBaseDTO
            Dim result = POReceiptJobTests.Batch("S001", "PO0001", 1, 2)
            result.POReceiptBatchList(0).POReceiptDTOList(0).Price = price
            Return result
        End Function

        ''' <summary>First with the order's price that Fast Entry writes, which the demo company (POGRNVAL) refuses:
        ''' validated, then saved, it comes back on its row and writes nothing; with the price cleared it saves.</summary>
        <Fact>
        Public Sub AStockLineReceiptIsSavedUnderAGrnNumberWithItsStockMovements()
            Dim api = _company.GetObject(Of IPOReceiptsAPI)("POReceiptsAPI")
            Assert.Contains(api.Validate(Priced(2.5)), Function(e) e.SourceId = 3 AndAlso e.MessageId = "poreceiptsNoPriceAllowed")
            Assert.Contains(api.Save(Priced(2.5)).ErrorList, Function(e) e.SourceId = 3 AndAlso e.MessageId = "poreceiptsNoPriceAllowed")

            Dim receipts = Priced(Nothing)
            ' Save's return value is not kept; the test reads the messages and the GRN number from
            ' receipts itself.
            api.Save(receipts)

            Assert.Empty(receipts.ErrorList)
            ' G00001 is the first GRN number this company is expected to issue.
            Assert.Equal("G00001", receipts.POReceiptBatchList(0).TransactionNo)
            Assert.Equal("S001", _company.Scalar("select supplier from porecp2m where receipt_no = 'G00001'"))
            Assert.Equal(2.0, _company.Scalar("select qty_received from porecpm where receipt_no = 'G00001'"))
            ' 4 were received before (10 ordered, 6 outstanding), plus the 2 just received, gives
            ' 6.
            Assert.Equal(6.0, _company.Scalar("select tran_recd_qty from podetm where order_no = 'PO0001'"))
            ' Physical stock is the 2 received, and on-order falls from 6 to 4.
            Assert.Equal("2 4", _company.Scalar("select concat(physical_qty, ' ', on_order_qty) from stockm where product = 'WIDGET'"))
            Assert.Equal("A01 2", _company.Scalar("select concat(to_bin_number, ' ', movement_quantity) from stkhstm where movement_reference = 'G00001'"))
            Assert.Equal("2 2", _company.Scalar("select concat(quantity, ' ', quantity_free) from stquem where batch_number = 'G00001'"))
            ' The two postings balance: 5 is 2 received at the expected cost of 2.5 that the
            ' comma-culture test reads from podetm, and −5 is the other side. Ordering by account
            ' fixes which one comes first.
            Assert.Equal("5 -5", _company.Scalar("select group_concat(amount_posted order by account separator ' ') from stnlmovm where tranaction_ref = 'G00001'"))
        End Sub
    End Class

    ''' <summary>The same receipt saved where a comma is the decimal mark, on a company of its own.</summary>
    <Collection("IxleVo company")>
    Public Class POReceiptCommaCultureTests
        Implements IClassFixture(Of POReceiptsCompany)

        Private ReadOnly _company As POReceiptsCompany

        Public Sub New(company As POReceiptsCompany)
            _company = company
            _company.Licence.Licensed(True)
        End Sub

        <Fact>
        Public Sub AReceiptWithAFractionalCostIsSavedUnderADecimalCommaCulture()
            ' The thread's culture is saved so the Finally block can restore it whatever Save
            ' does; otherwise the decimal comma would carry over to later tests on this thread.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' Under de-DE, 2.5 is written "2,5", which is the case under test.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim receipts = POReceiptJobTests.Batch("S001", "PO0001", 1, 2)
            Try
                _company.GetObject(Of IPOReceiptsAPI)("POReceiptsAPI").Save(receipts)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try

            Assert.Empty(receipts.ErrorList)
            ' Only Save ran under de-DE. The order line must still reach 6 received and keep an
            ' expected cost of 2.5, the same as in the save test.
            Assert.Equal("6 2.5", _company.Scalar("select concat(tran_recd_qty, ' ', local_expect_cost) from podetm where order_no = 'PO0001'"))
        End Sub
    End Class
End Namespace
