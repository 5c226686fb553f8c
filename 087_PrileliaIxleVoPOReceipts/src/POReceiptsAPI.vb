' Records purchase-order goods receipts. It validates a receipt batch and, inside one transaction,
' writes the batch, its receipts and their details, along with stock, PO line, valuation history
' and nominal-movement records. Save hooks handlers onto the shared list validator's level events:
' the before-children event saves batches and details, and the after-children event saves
' receipts. The batch therefore gets its transaction number and resets the receipt counter before
' any receipt or detail uses them. Project flags DA0262, DA0403 and DA0533 control sequence
' numbering, valuation history and the accrual postings.
Imports Prilelia.API
Imports Prilelia.API.Framework.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.POReceipts.Stock
Imports Prilelia.IxleVo.POData
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.POReceipts.Validation
Imports Prilelia.IxleVo.Common.Core
Imports Spring.Transaction.Support
Imports Spring.Validation
Imports Spring.Transaction
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.API.Common.Validation

Public Class POReceiptsAPI
    Inherits SEBusinessAPI
    Implements IPOReceiptsAPI

#Region "Dependencies"

    Public Property STBinDAO As ISTBinDAO

    Public Property AuditDAO As IAuditDAO

    Public Property AuditDetailDAO As IAuditDetailDAO

    Public Property TransactionManager As IPlatformTransactionManager

    ''' <summary>
    ''' Shared validator. Each call sets its ValidationMode, and Save attaches its event handlers to
    ''' it only for the length of one call.
    ''' </summary>
    Public Property POReceiptBatchListValidator As POReceiptBatchListValidator

    Public Property TodaysDate As Common.Data.ITodaysDate

    Public Property STStockPODAO As ISTStockPODAO

    Public Property STProductGroupDAO As ISTProductGroupDAO

    Public Property STNLXRefDAO As ISTNLXRefDAO

    Public Property STNLMovDAO As ISTNLMovDAO

    Public Property STHistoryDAO As ISTHistoryDAO

    Public Property POOrderDAO As IPOOrderDAO

    Public Property PODetailDAO As IPODetailDAO

    Public Property STBatchDAO As ISTBatchDAO

    ''' <summary>
    ''' One of two number sources for a blank batch transaction number; GetNextReceiptNumber picks
    ''' between this and STGrnNextNumber using the POLASTREC setting.
    ''' </summary>
    Public Property POReceiptNextBatchNumber As INextBatchNumber

    Public Property POReceiptBatchValidator As ValidatorGroup

    Public Property POReceiptValidator As ValidatorGroup

    Public Property POReceiptDetailValidator As ValidatorGroup

    Public Property SystemValidator As ValidatorGroup

    Public Property PLSupplierDAO As ISupplierDAO

    Public Property STGrnNextNumber As INextBatchNumber

    Public Property POReceiptDAO As IPOReceiptDAO

    Public Property POVHstDAO As IPOVHstDAO

#End Region

    ''' <summary>
    ''' Returns the Excelerator licence variant when the API runs in that mode, otherwise the
    ''' standard receipts licence.
    ''' </summary>
    Protected Overrides Function LicenceServiceFactory() As LicenceService
        If Me.IsExcelerator Then
            Return New POReceiptsExLicence()
        Else
            Return New POReceiptsLicence()
        End If
    End Function

    ''' <summary>
    ''' The whole save runs as one transaction. If ProcessReceiptbaseDTO reports failure, the
    ''' transaction is marked rollback-only, so every record the handlers wrote for this batch is
    ''' undone. The DTO is returned either way, and callers read its ErrorList and IsSaved flags for
    ''' the outcome.
    ''' </summary>
    Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
        Dim validList = New TransactionTemplate(Me.TransactionManager).Execute(
            Function(status)
                If Not Me.ProcessReceiptbaseDTO(batchDTO, False) Then
                    status.SetRollbackOnly()
                    Return False
                End If
                Return True
            End Function)

        Return batchDTO
    End Function

    Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
        ' Runs in validation mode with no save handlers attached, so nothing is written.
        InternalValidate(batchDTO, True)

        MapMessagesInList(batchDTO.ErrorList)
        Return batchDTO.ErrorList
    End Function

    Protected Function InternalValidate(poReceiptBaseDTO As POReceiptBaseDTO, validationMode As Boolean) As Boolean

        ' A failed licence check throws here rather than adding to the error list.
        If Not CheckValidLicence(poReceiptBaseDTO, 5, 5, 5) Then
            Throw New Framework.Exceptions.PrileliaLicenceException(_licenceDataDTO.LastError)
        End If

        ' ValidationMode is set on the shared validator for each call (validate runs on past a failure).
        Me.POReceiptBatchListValidator.ValidationMode = validationMode
        Dim isValid = True

        isValid = Me.POReceiptBatchListValidator.Validate(poReceiptBaseDTO)

        Me.MapMessagesInList(poReceiptBaseDTO.ErrorList)

        Return isValid

    End Function

    ''' <summary>
    ''' Fires when a level passes validation, before its children are visited. A batch is saved
    ''' first so its TransactionNo exists for its receipts. Each detail writes stock history and
    ''' queue records at this point, which is before its parent receipt is saved.
    ''' </summary>
    Private Sub LevelValidBeforeChildrenHandler(dto As BusinessDTO, groupIndex As Integer)
        If TypeOf dto Is POReceiptBatchDTO Then
            SaveReceiptBatch(CType(dto, POReceiptBatchDTO))
        ElseIf TypeOf dto Is POReceiptDetailDTO Then
            SaveReceiptDetail(CType(dto, POReceiptDetailDTO))
        End If
    End Sub

    ''' <summary>
    ''' Fires after a level's children are processed. A receipt is saved only here, so its details
    ''' have already written their stock records.
    ''' </summary>
    Private Sub LevelValidAfterChildrenHandler(dto As BusinessDTO, groupIndex As Integer)
        If TypeOf dto Is POReceiptDTO Then
            SaveReceipt(CType(dto, POReceiptDTO))
        End If
    End Sub

    Protected Function ProcessReceiptbaseDTO(poReceiptBaseDTO As POReceiptBaseDTO, validationMode As Boolean) As Boolean
        Try
            ' Handlers are attached only for this call and removed in Finally, even on an
            ' exception. This stops Validate, which uses the same validator, from triggering
            ' saves, and stops repeated calls from stacking duplicate handlers.
            AddHandler POReceiptBatchListValidator.LevelValidBeforeChildren, AddressOf LevelValidBeforeChildrenHandler
            AddHandler POReceiptBatchListValidator.LevelValidAfterChildren, AddressOf LevelValidAfterChildrenHandler

            CheckValidLicence(poReceiptBaseDTO, 5, 5, 5)

            ' Save stops at the first failed level, so no handler writes a receipt that failed.
            POReceiptBatchListValidator.ValidationMode = validationMode
            Dim isValid = POReceiptBatchListValidator.Validate(poReceiptBaseDTO)
            MapMessagesInList(poReceiptBaseDTO.ErrorList)
            Return isValid
        Finally
            RemoveHandler POReceiptBatchListValidator.LevelValidBeforeChildren, AddressOf LevelValidBeforeChildrenHandler
            RemoveHandler POReceiptBatchListValidator.LevelValidAfterChildren, AddressOf LevelValidAfterChildrenHandler
        End Try
    End Function
    ''' <summary>
    ''' Starts a new batch. It resets the receipt counter that SaveReceipt uses for sequence numbers
    ''' and assigns a transaction number only when none was supplied.
    ''' </summary>
    Protected Sub SaveReceiptBatch(ByRef poReceiptBatchDto As POReceiptBatchDTO)
        _receiptsSaved = 0
        If Framework.APIUtils.IsBlank(poReceiptBatchDto.TransactionNo) Then
            poReceiptBatchDto.TransactionNo = GetNextReceiptNumber()
        End If

        AuditDAO.Save(poReceiptBatchDto)

        poReceiptBatchDto.IsSaved = True
    End Sub

    ''' <summary>
    ''' Number of receipts saved since the current batch started; it is reset in SaveReceiptBatch.
    ''' </summary>
    Private _receiptsSaved As Integer

    Public ReadOnly Property ReceiptsSaved As Integer
        Get
            Return _receiptsSaved
        End Get
    End Property

    Protected Sub SaveReceipt(ByRef poReceiptDTO As POReceiptDTO)

        ' The DAO returns a sequence number. When DA0262 is off, it is replaced by the running
        ' count in the batch: for example, the third receipt gets 3, formatted later as "000003".
        Dim sequenceNo As Integer = POReceiptDAO.Save(poReceiptDTO)
        poReceiptDTO.IsSaved = True
        _receiptsSaved += 1

        If (Not Me.ProjectConfig.DA0262) Then
            'set seq no to number of saved receipts
            sequenceNo = _receiptsSaved
        End If

        Dim poVHstDTO As POVHstDTO = Nothing

        ' UpdateStock must run before UpdatePODetail. It computes the outstanding on-order
        ' quantity from the PO line's QtyReceived, and UpdatePODetail then adds this receipt to
        ' that figure.
        If Not Framework.APIUtils.IsBlank(poReceiptDTO.PODetail.Warehouse) Then
            UpdateStock(poReceiptDTO)
        End If

        UpdatePODetail(poReceiptDTO)

        ' Valuation history is built only under DA0403 or DA0533. When neither is set, poVHstDTO
        ' stays Nothing, and AddStockMovements reads it only when both flags are set.
        If (Me.ProjectConfig.DA0403 Or Me.ProjectConfig.DA0533) Then
            poVHstDTO = CreatePOVHstDTO(poReceiptDTO, sequenceNo)
            Me.POVHstDAO.Save(poVHstDTO)
        End If

        If Not Framework.APIUtils.IsBlank(poReceiptDTO.PODetail.Warehouse) Then
            AddStockMovements(poReceiptDTO, poVHstDTO)
        End If

        Me.AuditDetailDAO.Save(poReceiptDTO)
    End Sub

    ''' <summary>
    ''' Stock history and FIFO/LIFO batch records are written only for PO lines that have a
    ''' warehouse, meaning stocked items.
    ''' </summary>
    Private Sub SaveReceiptDetail(poReceiptDetailDTO As POReceiptDetailDTO)
        If Not Framework.APIUtils.IsBlank(poReceiptDetailDTO.POReceiptDTO.PODetail.Warehouse) Then
            AddStockHistory(poReceiptDetailDTO)
            WriteStockQueue(poReceiptDetailDTO)
        End If

        poReceiptDetailDTO.IsSaved = True
    End Sub

    ''' <summary>
    ''' Reuses the existing history row for this PO line (last key 1) or starts a new one, then
    ''' fills in the receipt fields and, under DA0403, the PPV and GRNI accruals.
    ''' </summary>
    Private Function CreatePOVHstDTO(ByRef poReceiptDTO As POReceiptDTO, sequenceNo As Integer) As POVHstDTO
        Dim ppv As Double
        'Setup the POVHst
        'M00098 Added: For Pre-DA0403 config the POVHst is not created, but we can still use it for accounting - create a DTO
        Dim poVHstDTO As POVHstDTO = POVHstDAO.GetData(poReceiptDTO.PONumber, poReceiptDTO.POLineNumber, 1)
        If poVHstDTO Is Nothing Then
            poVHstDTO = New POVHstDTO
        End If
        With poVHstDTO
            Dim planrate As Double = .PlanRate
            .PONumber = poReceiptDTO.PONumber
            .POLineNumber = poReceiptDTO.POLineNumber
            .HistoryType = "REC"
            .HistoryDate = poReceiptDTO.POReceiptBatchDTO.ReceiptDate
            ' Plan rate converts the order price to local currency. A zero order exchange rate
            ' means rate 1. With operator "*" the reciprocal is used: rate 2 gives 0.5, so
            ' OrderPrice / planrate equals OrderPrice × 2.
            If Framework.APIUtils.IsZero(poReceiptDTO.PODetail.POOrderDTO.ExchangeRate) Then
                planrate = 1
            Else
                If poReceiptDTO.SupplierCurrencyConv.ConversionOperator = "*" Then
                    planrate = (1 / poReceiptDTO.PODetail.POOrderDTO.ExchangeRate)
                Else
                    planrate = poReceiptDTO.PODetail.POOrderDTO.ExchangeRate
                End If
            End If
            If poReceiptDTO.SupplierCurrencyConv.ConversionOperator = "*" Then
                .ReceiptRate = 1 / poReceiptDTO.SupplierCurrencyConv.ExchangeRate
            Else
                .ReceiptRate = poReceiptDTO.SupplierCurrencyConv.ExchangeRate
            End If
            .ReceiptNo = poReceiptDTO.POReceiptBatchDTO.TransactionNo
            .ReceiptSeqNo = sequenceNo.ToString("D6")
            .ReceiptQty = poReceiptDTO.TotalQtyReceived.Transaction
            If poReceiptDTO.SupplierCurrencyConv.ConversionOperator = "*" Then
                .ReceiptRate = 1 / poReceiptDTO.SupplierCurrencyConv.ExchangeRate
            Else
                .ReceiptRate = poReceiptDTO.SupplierCurrencyConv.ExchangeRate
            End If
            If Me.ProjectConfig.DA0403 Then
                ' Price variance is received quantity times (local order price minus local
                ' standard cost). Example: qty 10, OrderPrice 5, planrate 1, StandardCostLocal 4
                ' gives ppv 10. With a receipt base value of 50, GRNIAccrued = -50 - 10 = -60. The
                ' unrounded ppv feeds the GRNI figure.
                ppv = .ReceiptQty * ((.OrderPrice / planrate) - .StandardCostLocal)
                .PPVAccrued = API.Types.Utils.NewRound(ppv, Me.SageConfig.LocDp)
                .GRNIAccrued = API.Types.Utils.NewRound(-poReceiptDTO.Receiptvalue.BaseValue - ppv, Me.SageConfig.LocDp)
            End If
        End With
        CreatePOVHstDTO = poVHstDTO
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' When POLASTREC is "STOCK", receipt numbers come from the stock GRN sequence; otherwise they
    ''' come from the PO receipt sequence.
    ''' </summary>
    Private Function GetNextReceiptNumber() As String
        Dim result As String = String.Empty

        Dim nextBatchNumber As INextBatchNumber

        If Me.SageConfig.GetString("POLASTREC") = "STOCK" Then
            nextBatchNumber = STGrnNextNumber
        Else
            nextBatchNumber = POReceiptNextBatchNumber
        End If

        result = nextBatchNumber.GetNextNumber()

        Return result
    End Function

    ''' <summary>
    ''' Loads the order and, if given, only the listed line numbers.
    ''' </summary>
    Public Function GetOrder(poNumber As String, Optional lines As Integer() = Nothing) As POOrderDTO Implements IPOReceiptsAPI.GetOrder
        Return POOrderDAO.GetOrder(poNumber, lines, False, False)
    End Function

    Private Sub WriteStockQueue(ByRef poReceiptDetailDTO As POReceiptDetailDTO)
        Dim poReceiptDTO As POReceiptDTO = poReceiptDetailDTO.POReceiptDTO
        Dim fifoLifo As Boolean = False

        ' Batch queue records are kept only when stock is costed FIFO or LIFO; any other setting
        ' leaves this method with nothing written.
        Select Case Me.SageConfig.GetString("STLIFOFIFO")
            Case "FIFO", "LIFO"
                fifoLifo = True
            Case Else

        End Select

        If Not fifoLifo Then
            Return
        End If

        ' One batch record per receipt detail. The full received stock quantity starts as free
        ' quantity, and sell-by and best-before dates fall back to the expiry date when unset.
        Dim batchDto = New STBatchDTO()
        Dim expiryDate As Date? = poReceiptDetailDTO.ExpiryDate
        Dim stockPODTO As STStockPODTO = CType(poReceiptDTO.BoughtItem, STStockPODTO)
        With batchDto
            .DateReceived = poReceiptDTO.POReceiptBatchDTO.ReceiptDate
            .BatchNumber = poReceiptDTO.POReceiptBatchDTO.TransactionNo
            .Warehouse = poReceiptDTO.PODetail.Warehouse
            .Product = poReceiptDTO.PODetail.Product
            .BinNumber = poReceiptDetailDTO.BinNo
            .SourceCode = poReceiptDTO.POReceiptBatchDTO.Supplier
            .Quantity = poReceiptDetailDTO.ReceivedQtyBreakdown.Stock.Value
            .QuantityFree = poReceiptDetailDTO.ReceivedQtyBreakdown.Stock.Value
            .ConformityReference = ""
            .ExpiryDate = expiryDate
            .SellByDate = If(Not poReceiptDetailDTO.SellByDate.HasValue, expiryDate, poReceiptDetailDTO.SellByDate)
            .BestBeforeDate = If(Not poReceiptDetailDTO.BestBeforeDate.HasValue, expiryDate, poReceiptDetailDTO.BestBeforeDate)
            .LotNumber = poReceiptDetailDTO.LotNo
            .UnitCost = poReceiptDTO.Receiptvalue.BaseCosts.Stock.Value
            .LabourCost = 0
            .OverheadCost = 0
            .SubContractCost = 0
            ' Items whose BatchTraceability is not "F" always pass inspection. For "F" items,
            ' inspection is skipped when STINSPECT is "NONE"; otherwise the detail's Passed flag
            ' is used, and an inspection date is recorded only if the detail passed.
            If stockPODTO.BatchTraceability <> "F" Then
                .PassedInspection = True
                .InspectorCode = ""
                .InspectionDate = poReceiptDetailDTO.InspectedDate
            Else
                If Me.SageConfig.GetString("STINSPECT") = "NONE" Then
                    .PassedInspection = True
                    .InspectionDate = poReceiptDetailDTO.InspectedDate
                Else
                    batchDto.PassedInspection = poReceiptDetailDTO.Passed
                    If poReceiptDetailDTO.Passed Then
                        .InspectionDate = poReceiptDetailDTO.InspectedDate
                    End If
                End If
            End If
        End With

        STBatchDAO.Save(batchDto)
    End Sub

    Private Sub AddStockMovements(ByRef poReceiptDto As POReceiptDTO, poVHstDto As POVHstDTO)
        Dim receiptValue As Double = poReceiptDto.Receiptvalue.BaseValue
        receiptValue = Framework.APIUtils.NewRound(receiptValue, Me.SageConfig.LocDp)

        Dim stNLMovDTO = New STNLMovDTO()
        ' The shared movement DAO is switched to the DA0403 movement style on every call.
        STNLMovDAO.UseNewMovements = ProjectConfig.DA0403
        ' Posting codes come from the product's nominal category cross-reference. Any blank code,
        ' or a missing cross-reference, falls back to the system default account in SageConfig.
        Dim stnlxRefDto As STNLXRefDTO = STNLXRefDAO.GetStnlxRefDTO(poReceiptDto.BoughtItem.NLCategory)

        If stnlxRefDto Is Nothing Then
            stnlxRefDto = New STNLXRefDTO()
        End If
        ' Writes a debit of the rounded receipt value to the stock balance account, then the
        ' balancing entries. Under DA0533 and DA0403, these are the PPV accrual on the PPV account
        ' and the GRNI accrual on the receipts account; otherwise they are the negated receipt
        ' value on the receipts account. Example: value 50, ppv 10, GRNI -60 gives +50, +10 and
        ' -60, which sum to zero.
        If Framework.APIUtils.IsBlank(stnlxRefDto.StockBalance) Then
            stnlxRefDto.StockBalance = Me.SageConfig.GetString("STNLBSACC")
        End If
        If Framework.APIUtils.IsBlank(stnlxRefDto.POPReceipts) Then
            stnlxRefDto.POPReceipts = Me.SageConfig.GetString("STNLPORACC")
        End If
        If Framework.APIUtils.IsBlank(stnlxRefDto.POPPPV) Then
            stnlxRefDto.POPPPV = Me.SageConfig.GetString("STNLPPVACC")
        End If
        With stNLMovDTO
            Dim comments As String
            If Not String.IsNullOrWhiteSpace(poReceiptDto.POReceiptBatchDTO.Comments) Then
                comments = poReceiptDto.PONumber & " " & poReceiptDto.POReceiptBatchDTO.Comments
            Else
                comments = poReceiptDto.PONumber & " Supplier " & poReceiptDto.PODetail.POOrderDTO.Supplier
            End If
            .Comments = comments

            .Warehouse = poReceiptDto.PODetail.Warehouse
            .Product = poReceiptDto.PODetail.Product
            .MovementDate = poReceiptDto.POReceiptBatchDTO.ReceiptDate
            .TransactionReference = poReceiptDto.POReceiptBatchDTO.TransactionNo
            .OrderNumber = poReceiptDto.PONumber
            .Posted = False
            .TransactionType = "N"
            .PostingCode = stnlxRefDto.StockBalance

            .Amount = receiptValue
            STNLMovDAO.Save(stNLMovDTO)

            .PostingCode = stnlxRefDto.POPReceipts

            If Me.ProjectConfig.DA0533 And Me.ProjectConfig.DA0403 Then
                If Not Framework.APIUtils.IsZero(poVHstDto.PPVAccrued) Then
                    ' The PPV line is built from the first movement so it keeps the same
                    ' warehouse, product, date and references, and only amount, account and
                    ' comment change.
                    Dim stNLMovDTO2 As New STNLMovDTO(stNLMovDTO)
                    With stNLMovDTO2
                        .Amount = poVHstDto.PPVAccrued
                        .PostingCode = stnlxRefDto.POPPPV
                        .Comments = comments.TrimEnd() & " PPV accrual"
                        STNLMovDAO.Save(stNLMovDTO2)
                    End With
                End If
                ' The same movement object is saved again with the receipts account and GRNI
                ' amount. Zero accruals are not posted.
                If Not Framework.APIUtils.IsZero(poVHstDto.GRNIAccrued) Then
                    .Amount = poVHstDto.GRNIAccrued
                    STNLMovDAO.Save(stNLMovDTO)
                End If
            Else
                .Amount = -receiptValue
                STNLMovDAO.Save(stNLMovDTO)
            End If

        End With
        stnlxRefDto = Nothing
    End Sub

    Private Sub AddStockHistory(ByRef poReceiptDetailDTO As POReceiptDetailDTO)
        ' Writes one "RECP" history line per detail, into the detail's bin. Missing unit cost or
        ' stock quantity is recorded as 0.
        Dim stockHistoryDTO = New STHistoryDTO()
        Dim poReceiptDTO As POReceiptDTO = poReceiptDetailDTO.POReceiptDTO

        With stockHistoryDTO
            .BatchNumber = poReceiptDTO.POReceiptBatchDTO.TransactionNo
            .Dated = poReceiptDTO.POReceiptBatchDTO.ReceiptDate
            .MovementDate = .Dated
            .TransactionType = "RECP"
            If Not String.IsNullOrWhiteSpace(poReceiptDTO.POReceiptBatchDTO.Comments) Then
                .Comments = poReceiptDTO.PONumber & " " & poReceiptDTO.POReceiptBatchDTO.Comments
            Else
                .Comments = poReceiptDTO.PONumber & " Supplier " & poReceiptDTO.PODetail.POOrderDTO.Supplier
            End If
            .Warehouse = poReceiptDTO.PODetail.Warehouse
            .Product = poReceiptDTO.PODetail.Product
            .MovementSource = ""
            .MovementReference = poReceiptDTO.POReceiptBatchDTO.TransactionNo
            .ToBinNumber = poReceiptDetailDTO.BinNo
            .FromBinNumber = ""

            ' Movement cost is the receipt's base unit stock cost, not the extended value.
            .MovementCost = If(poReceiptDTO.Receiptvalue.BaseCosts.Stock.HasValue, poReceiptDTO.Receiptvalue.BaseCosts.Stock, 0.0)
            .MovementQuantity = If(poReceiptDetailDTO.ReceivedQtyBreakdown.Stock.HasValue, poReceiptDetailDTO.ReceivedQtyBreakdown.Stock, 0.0)
            .LotNumber = poReceiptDTO.POReceiptBatchDTO.DefaultLotNo
            .ExpiryDate = poReceiptDetailDTO.ExpiryDate
            .SerialNumber = String.Empty
            .UserID = poReceiptDTO.POReceiptBatchDTO.Username
            If poReceiptDTO.BoughtItem IsNot Nothing Then
                .StockCostsBreakdown.CopyFrom(poReceiptDTO.BoughtItem.ItemCosts.Costs)
            End If
        End With

        STHistoryDAO.Save(stockHistoryDTO)
    End Sub

    Private Sub UpdatePODetail(poReceiptDTO As POReceiptDTO)
        Dim reopenOrder As Boolean = False

        With poReceiptDTO.PODetail
            ' Over-receipt raises the ordered quantity to match. Example: ordered 10, received 6,
            ' this receipt 7 leaves 4 outstanding; 7 > 4, so ordered becomes 13.
            If poReceiptDTO.TotalQtyReceived.Transaction > (.QtyOrdered.Transaction - .QtyReceived.Transaction) Then
                .QtyOrdered.Transaction = .QtyReceived.Transaction + poReceiptDTO.TotalQtyReceived.Transaction
                .QtyOrdered.Stock = .QtyReceived.Stock + poReceiptDTO.TotalQtyReceived.Stock
                reopenOrder = True
            End If
            ' Short-closing: if no more is expected, ordered is cut to what has arrived. Example:
            ' ordered 10, received 6, this receipt 2, MoreToCome false makes ordered 8.
            If (poReceiptDTO.TotalQtyReceived.Transaction + .QtyReceived.Transaction) < .QtyOrdered.Transaction And
                poReceiptDTO.MoreToCome <> True Then
                .QtyOrdered.Transaction = .QtyReceived.Transaction + poReceiptDTO.TotalQtyReceived.Transaction
                .QtyOrdered.Stock = .QtyReceived.Stock + poReceiptDTO.TotalQtyReceived.Stock
                reopenOrder = True
            End If

            ' A fully received line becomes "C" when logged by quantity ("Y") and invoiced stock
            ' quantity covers the order; otherwise it becomes "R". A line still expecting goods is
            ' reset to a blank status.
            If poReceiptDTO.MoreToCome <> True Then
                If .QtyOrdered.Transaction <= (poReceiptDTO.TotalQtyReceived.Transaction + .QtyReceived.Transaction) Then
                    If .QtyInvoiced.Stock >= .QtyOrdered.Stock And .LogInvByQty = "Y" Then
                        .Status = "C"
                    Else
                        .Status = "R"
                    End If
                End If
            Else
                .Status = " "
            End If

            ' The cumulative received quantities are updated only after the status checks, which
            ' compare against the earlier total.
            .QtyReceived.Transaction = poReceiptDTO.TotalQtyReceived.Transaction + .QtyReceived.Transaction
            .QtyReceived.Stock = poReceiptDTO.TotalQtyReceived.Stock + .QtyReceived.Stock

            .ActualPrice.BaseCosts.Stock = poReceiptDTO.PriceBreakdown.BaseCosts.Stock
            ' Actual value is the current unit cost times the cumulative received stock quantity.
            ' Base value is rounded to local decimals, and supplier value to the supplier
            ' currency's decimals.
            .ActualPrice.BaseValue = API.Types.Utils.NewRound((poReceiptDTO.PriceBreakdown.BaseCosts.Stock * .QtyReceived.Stock).Value, Me.SageConfig.LocDp)

            .ActualPrice.SupplierCurrencyCosts.Stock = poReceiptDTO.PriceBreakdown.SupplierCurrencyCosts.Stock
            .ActualPrice.SupplierCurrencyValue = API.Types.Utils.NewRound((poReceiptDTO.PriceBreakdown.SupplierCurrencyCosts.Stock * .QtyReceived.Stock).Value, poReceiptDTO.SupplierCurrencyConv.DecimalPlaces)

            .QtyUnallocatedBreakdown.Stock = poReceiptDTO.PODetail.QtyUnallocatedBreakdown.Stock + poReceiptDTO.TotalQtyReceived.Stock
            PODetailDAO.UpdateForReceipt(poReceiptDTO.PODetail)
        End With
    End Sub

    Private Sub UpdateStock(ByRef poReceiptDTO As POReceiptDTO)
        Dim stockAdjust = New ReceiptStockAdjustDTO()

        With stockAdjust
            .AdjustUninspectedQty = 0
            Dim detail As POReceiptDetailDTO
            ' Stock from details that did not pass inspection is counted as uninspected.
            For Each detail In poReceiptDTO.POReceiptDetailList.Where(Function(poReceiptDetailDTO1) Not poReceiptDetailDTO1.Passed)
                .AdjustUninspectedQty += detail.ReceivedQtyBreakdown.Stock
            Next
            .AdjustMonthToDateReceiptQty = poReceiptDTO.TotalQtyReceived.Stock
            .AdjustYearToDateReceiptQty = poReceiptDTO.TotalQtyReceived.Stock
            .Warehouse = poReceiptDTO.PODetail.Warehouse
            .Product = poReceiptDTO.PODetail.Product
            ' On-order stock drops by the whole outstanding quantity when the receipt exceeds it
            ' or no more is expected; otherwise it drops by the received stock quantity. Example:
            ' ordered 10, received 6, this receipt 2, MoreToCome false gives -4.
            Dim syTotalQtyRemaining As Double = poReceiptDTO.PODetail.QtyOrdered.Transaction - poReceiptDTO.PODetail.QtyReceived.Transaction
            If poReceiptDTO.TotalQtyReceived.Transaction > syTotalQtyRemaining Or poReceiptDTO.MoreToCome <> True Then
                .AdjustOnOrderQty = -syTotalQtyRemaining
            Else
                .AdjustOnOrderQty = -poReceiptDTO.TotalQtyReceived.Stock.GetValueOrDefault(0)
            End If
            .AdjustPhysicalQty = poReceiptDTO.TotalQtyReceived.Stock
            .LastSupplier = poReceiptDTO.POReceiptBatchDTO.Supplier

            ' Product costs are updated from the receipt's base stock cost only for these three
            ' GRN valuation settings.
            If Me.SageConfig.GetString("POGRNVAL") = "CURRENT" Or
               Me.SageConfig.GetString("POGRNVAL") = "EXPECTED" Or
               Me.SageConfig.GetString("POGRNVAL") = "ACTUAL" Then
                .Costs.Material = poReceiptDTO.PriceBreakdown.BaseCosts.Stock
                .Costs.Total = poReceiptDTO.PriceBreakdown.BaseCosts.Stock
                .CurrentCost = poReceiptDTO.PriceBreakdown.BaseCosts.Stock

                .MaterialCost = poReceiptDTO.PriceBreakdown.BaseCosts.Stock
            End If

        End With

        STStockPODAO.UpdateForReceipt(stockAdjust)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the order is not found. Otherwise the API's current error list is
    ''' attached to the order through late binding on Object.
    ''' </summary>
    Public Function ValidateOrder(poNumber As String, Optional lines As Integer() = Nothing) As POOrderDTO Implements IPOReceiptsAPI.ValidateOrder
        Dim order As Object = GetOrder(poNumber, lines)

        If order Is Nothing Then Return Nothing

        order.ErrorList = Me.ErrorList

        Return order
    End Function

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region


#Region "Get Open Purchase Orders"

    ''' <summary>
    ''' Passes the supplier filter and line types straight to the order DAO.
    ''' </summary>
    Public Function GetOpenOrdersAndDetails(limitToSupplier As String, lineTypes As String()) As List(Of Prilelia.IxleVo.Distribution.Types.PurchaseOrders.POOrderDTO) Implements Prilelia.IxleVo.Distribution.Types.IPOReceiptsAPI.GetOpenOrdersAndDetails
        Return Me.POOrderDAO.GetOpenOrdersAndDetails(limitToSupplier, lineTypes)
    End Function

#End Region
End Class
