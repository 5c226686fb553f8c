Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Xunit
Imports Tests.IxleVoModules

Namespace IxleVoPOReceipts

    ''' <summary>
    ''' The PO receipts module on the demo company, its order lines carrying their row stamp.
    ''' </summary>
    Public Class POReceiptsCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.POReceipts/Prilelia.IxleVo.POReceipts/POReceiptsObjects.xml")
            Execute("update podetm set rowstamp = 0x0000000000000001")
        End Sub
    End Class

    <Collection("IxleVo company")>
    Public Class POReceiptJobTests
        Implements IClassFixture(Of POReceiptsCompany)

        Private ReadOnly _company As POReceiptsCompany
        Private ReadOnly _api As IPOReceiptsAPI

        Public Sub New(company As POReceiptsCompany)
            _company = company
            _company.Licence.Licensed(True)
            _api = company.GetObject(Of IPOReceiptsAPI)("POReceiptsAPI")
        End Sub

        Private Shared Function Batch(supplier As String, poNumber As String, line As Integer, qty As Double) As POReceiptBaseDTO
            Dim result As New POReceiptBaseDTO()
            Dim receiptBatch As New POReceiptBatchDTO() With {.Supplier = supplier, .SourceId = 3}
            result.POReceiptBatchList.Add(receiptBatch)
            receiptBatch.POReceiptDTOList.Add(New POReceiptDTO() With {.PONumber = poNumber, .POLineNumber = line, .DeliveryQty = qty, .SourceId = 3})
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
            Assert.Null(_api.ValidateOrder("PO9999", {1}))
        End Sub

        <Fact>
        Public Sub BrowseListsOutstandingLinesAndWarehouseBins()
            Dim browse = _company.GetObject(Of IPOReceiptsBrowse)("POReceiptsBrowseAPI")
            Dim row = Assert.Single(browse.GetPOBrowseDetailsForPO("PO0001", {"P"}))
            Assert.Equal("WIDGET", row.Product)
            Assert.Equal(6.0, row.OutstandingQty)
            Assert.Contains(browse.GetBinsForWarehouse("01"), Function(b) b.Code.TrimEnd() = "A01")
        End Sub

        <Fact>
        Public Sub AStockLineIsReceivedAsItsStockItem()
            Dim receipts = Batch("S001", "PO0001", 1, 2)
            Assert.Empty(_api.Validate(receipts).Select(Function(e) e.MessageId))
            Dim item = receipts.POReceiptBatchList(0).POReceiptDTOList(0).BoughtItem
            Assert.Equal(("Widget", "EACH"), (item.Description.TrimEnd(), item.UnitCode.TrimEnd()))
        End Sub

        <Fact>
        Public Sub UnknownSupplierIsReportedAgainstItsBatch()
            Dim errors = _api.Validate(Batch("S999", "PO0001", 1, 2))
            Assert.Contains(errors, Function(e) e.SourceId = 3 AndAlso e.MessageId = "poreceiptsInvalidSupplier")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Licensed(False)
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _api.Save(Batch("S001", "PO0001", 1, 2)))
            Assert.Contains("not licenced", ex.Message)
            _company.Licence.Licensed(True)
            Assert.Equal(6.0, _api.ValidateOrder("PO0001", {1}).PODetailDTOList(0).QtyOrdered.Transaction - 4.0)
        End Sub
    End Class
End Namespace
