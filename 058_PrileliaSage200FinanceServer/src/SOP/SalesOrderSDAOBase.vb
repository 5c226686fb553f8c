' Maps Sage 200 sales order documents into the program's sales order DTOs, and offers lookups and
' filtered queries over sales orders, quotations, customer delivery addresses, payment methods and
' enum names. GetOrder drives the mapping. PopulateOrder fills the header through the overridable
' InternalPopulateOrder, which calls the external id, delivery address, payment, delivery date and
' order status helpers in turn. Each line then goes through PopulateOrderLine, which picks its
' field set by line type. Browse reads build ObjectStore queries with status filters chosen by
' OrderFetch, and OrdersByFieldsAsObjects streams only the requested SalesOrderView columns into
' lists of plain values.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Common.Enhancement
Imports Prilelia.Sage200.Finance.Server.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Reflection.SageEntity
Imports Prilelia.Sage200.Server.SageServer
Imports Sage.Accounting.Common
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.PriceBook
Imports Sage.Accounting.ProjectCosting
Imports Sage.Accounting.ProjectCosting.Integration
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.SOP
Imports Sage.Accounting.SOP.Views
Imports Sage.Accounting.Stock
Imports Sage.Accounting.SystemSetup
Imports Sage.Accounting.TradeLedger
Imports Sage.Common.Data
Imports Sage.Common.DataAccess
Imports Sage.ObjectStore
Imports CO = Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Sage.MMS.View.Data.SOP
Imports Sage.Common

Namespace Prilelia.Sage200.Finance.Server.SOP

    ''' <summary>
    ''' Must be inherited. Derived classes change the document type, the view collection used by
    ''' FilterRecords, the Sage lookups and parts of the header mapping through the Overridable
    ''' members, while the line mapping and the query building stay here.
    ''' </summary>
    Public MustInherit Class SalesOrderSDAOBase
        Inherits Prilelia.Sage200.Finance.Server.OrderProcessing.OrderSDAO
        Implements ISalesOrderSDAOBase

        ''' <summary>
        ''' Parameterless constructor; the base is built without a progress publisher.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' Passes the progress publisher to the base OrderSDAO, so progress reporting set up there
        ''' is available to derived readers.
        ''' </summary>
        Public Sub New(ByVal progressPublisher As Prilelia.DTO.Base.Interfaces.IProgressPublisher)
            MyBase.New(progressPublisher)
        End Sub

#Region "Write Data"

        ''' <summary>
        ''' Builds one DTO tree from a Sage order. The header comes first, then one child per Sage
        ''' line unless headerOnly is set. preserveSageObj decides ownership of the Sage objects.
        ''' When True, each line and the order are attached to their DTOs as SageObject and the
        ''' caller must dispose them. When False, each is disposed here as soon as its DTO is
        ''' filled. The return type is the base DTO, so callers cast to TOrder if they need it.
        ''' </summary>
        Protected Function GetOrder(Of TOrder As {Types.SalesOrder.Header.SalesOrderDTOBase, New}, TDetail As {Types.SalesOrder.Detail.SalesOrderItemDTO, New})(
                                   ByVal sopOrder As SOPOrderReturn,
                                   ByVal preserveSageObj As Boolean,
                                   ByVal headerOnly As Boolean) As Types.SalesOrder.Header.SalesOrderDTOBase

            ' A missing order gives Nothing, so GetOrders can receive Nothing entries from a
            ' lookup that found nothing.
            If (sopOrder Is Nothing) Then Return Nothing

            Dim order = Me.PopulateOrder(sopOrder, New TOrder)
            ' The download event is raised after the header is mapped and before any line exists,
            ' so handlers see header fields only at this point.
            ServerAPI.RaiseDownload(sopOrder, order)

            If (Not headerOnly) Then
                For Each sopOrderLine As SOPOrderReturnLine In sopOrder.Lines

                    ' PopulateOrderLine numbers the line from the current child count, so it must
                    ' run before AddChild. With two children already added, the third Sage line
                    ' gets LineNumber 3.
                    Dim dtoOrderLine = Me.PopulateOrderLine(order, sopOrderLine, New TDetail)
                    order.Children.AddChild(dtoOrderLine)

                    ' The event fires after the line DTO is in the tree and before the Sage line
                    ' is disposed, so handlers can still read the Sage line.
                    Me.ServerAPI.RaiseDownload(sopOrderLine, dtoOrderLine)

                    If (preserveSageObj) Then
                        dtoOrderLine.SageObject = sopOrderLine
                    Else
                        ' Disposing each line inside the loop releases it before the next one is
                        ' mapped, instead of holding every line until the order is released.
                        sopOrderLine.Dispose()
                    End If

                Next
            End If

            ' The header object is released or attached only after all lines are done, because the
            ' loop reads sopOrder.Lines.
            If (preserveSageObj) Then
                order.SageObject = sopOrder
            Else
                sopOrder.Dispose()
            End If

            Return order

        End Function

        ''' <summary>
        ''' Public entry that delegates to GetCustomerAddressesInternal and carries its exceptions
        ''' for an empty or unknown reference.
        ''' </summary>
        Public Function GetCustomerAddresses(ByVal customerName As String) As System.Collections.Generic.List(Of Types.DeliveryAddressDTO) Implements ISalesOrderSDAOBase.GetCustomerAddresses
            Return GetCustomerAddressesInternal(customerName)
        End Function

        ''' <summary>
        ''' Only SOPOrder instances carry the external id read by SalesOrderByExternalId. Any other
        ''' SOPOrderReturn subtype is skipped and the DTO keeps its existing value.
        ''' </summary>
        Protected Overridable Sub PopulateExternalId(ByVal sopOrder As SOPOrderReturn, ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase)
            Dim order As Sage.Accounting.SOP.SOPOrder = TryCast(sopOrder, SOPOrder)
            Dim sov As New Prilelia.Sage200.Finance.Server.Validation.Order.SalesOrderByExternalId
            If order IsNot Nothing Then
                sov.PopulateExternalId(order, salesOrder)
            End If
        End Sub

        ''' <summary>
        ''' Default date values (Nothing) are not copied, so the DTO keeps its own default instead
        ''' of receiving an empty date.
        ''' </summary>
        Protected Overridable Sub PopulateDeliveryDates(ByVal sopOrder As SOPOrderReturn, ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase)

            If (sopOrder.PromisedDeliveryDate <> Nothing) Then
                salesOrder.PromiseDeliveryDate = sopOrder.PromisedDeliveryDate
            End If

            If (sopOrder.RequestedDeliveryDate <> Nothing) Then
                salesOrder.RequestDeliveryDate = sopOrder.RequestedDeliveryDate
            End If

        End Sub

        ''' <summary>
        ''' Fills one line DTO according to the Sage line type. Standard, charge and free text lines
        ''' get prices, tax, nominal, comment fields and project analysis. Comment lines get only
        ''' their visibility flags. Every type then receives the spare fields, quantities, analysis
        ''' codes, a line number and an Id. A LineType outside these four cases gets only those
        ''' common fields.
        ''' </summary>
        Public Overridable Function PopulateOrderLine(ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase,
                                         ByVal sopOrderLine As SOPOrderReturnLine,
                                         ByVal salesOrderLine As Types.SalesOrder.Detail.SalesOrderItemDTO) _
                                                     As Types.SalesOrder.Detail.SalesOrderItemDTO
            ' Set before the Select, so every line type, comments included, carries its
            ' description.
            salesOrderLine.ItemDescription = sopOrderLine.ItemDescription

            Select Case sopOrderLine.LineType

                Case LineTypeEnum.EnumLineTypeStandard

                    ' Implicit narrowing from the base line to the subtype; it holds because the
                    ' LineType checked above matches the runtime type.
                    Dim salesOrderStandardLine As SOPStandardItemLine = sopOrderLine
                    salesOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.Item
                    salesOrderLine.Name = salesOrderStandardLine.Item.Name
                    salesOrderLine.Code = salesOrderStandardLine.ItemCode
                    salesOrderLine.Warehouse = salesOrderStandardLine.WarehouseItem.Warehouse.Name
                    ' Stores the fulfilment enum member name with the "EnumFulfilment" prefix
                    ' removed. FindFulfilment adds the same prefix back, so the two round-trip.
                    salesOrderLine.Fulfilment = System.Enum.GetName(GetType(SOPOrderFulfilmentMethodEnum), salesOrderStandardLine.FulfilmentMethod).Replace("EnumFulfilment", String.Empty)
                    salesOrderLine.LineQuantity = Convert.ToDouble(salesOrderStandardLine.LineQuantity)
                    salesOrderLine.AllocatedQuantity = salesOrderStandardLine.AllocatedQuantity
                    salesOrderLine.UnitPrice = salesOrderStandardLine.UnitSellingPrice
                    salesOrderLine.Unit = salesOrderStandardLine.SellingUnitDescription
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice

                    If (salesOrderStandardLine.RequestedDeliveryDate <> Nothing) Then

                        salesOrderLine.RequestDeliveryDate = salesOrderStandardLine.RequestedDeliveryDate

                    End If

                    If (salesOrderStandardLine.PromisedDeliveryDate <> Nothing) Then

                        salesOrderLine.PromiseDeliveryDate = salesOrderStandardLine.PromisedDeliveryDate

                    End If

                    ' Looks up the nominal account by reference, cost centre and department to get
                    ' its display name. A failed lookup yields Nothing, and the ?. operator then
                    ' leaves Name as Nothing instead of throwing.
                    Dim nominalAccountDTO As Types.NominalAccountBrowseDTO = (New NominalAccountSDAO).FetchBrowseDTO(salesOrderStandardLine.NominalSpecification.Reference,
                                                                      salesOrderStandardLine.NominalSpecification.CostCentre,
                                                                      salesOrderStandardLine.NominalSpecification.Department)

                    salesOrderLine.NominalAccountDTO.AccountReference = salesOrderStandardLine.NominalSpecification.Reference
                    salesOrderLine.NominalAccountDTO.Name = nominalAccountDTO?.Name
                    salesOrderLine.NominalAccountDTO.CostCentre = salesOrderStandardLine.NominalSpecification.CostCentre
                    salesOrderLine.NominalAccountDTO.Department = salesOrderStandardLine.NominalSpecification.Department
                    salesOrderLine.LineTaxValue = salesOrderStandardLine.LineTaxValue
                    salesOrderLine.LineNet = salesOrderStandardLine.LineTotalValue
                    ' Gross is derived here, not read from Sage: a total value of 100.00 with tax
                    ' of 20.00 gives a LineGross of 120.00.
                    salesOrderLine.LineGross = salesOrderStandardLine.LineTotalValue + salesOrderStandardLine.LineTaxValue
                    salesOrderLine.SellingUnitWeight = salesOrderStandardLine.SellingUnitWeight
                    ' Writes the same three nominal fields as the lines above; the Name taken from
                    ' the lookup is not touched by this helper.
                    PopulateNominalSpecification(salesOrderStandardLine.NominalSpecification, salesOrderLine)
                    PopulatePickingListAndDespatchNote(salesOrderStandardLine, salesOrderLine)
                    ' Runs after UnitPrice and UnitCost were set above and assigns them again from
                    ' the base line's properties, so the values written by this helper are the
                    ' ones that remain.
                    PopulateUnitPriceDiscount(salesOrderStandardLine, salesOrderLine)
                    PopulateTaxItems(salesOrderStandardLine, salesOrderLine)
                    PopulateProjectAnalysis(sopOrderLine, salesOrderLine)

                Case LineTypeEnum.EnumLineTypeCharge

                    ' Charge lines have no item, warehouse, delivery dates or nominal account
                    ' lookup, so only prices, quantity, tax and nominal codes are mapped.
                    Dim additionalChargeline As SOPAdditionalChargeLine = sopOrderLine

                    salesOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.AdditionalCharge
                    salesOrderLine.Code = additionalChargeline.ItemCode
                    salesOrderLine.UnitPrice = additionalChargeline.UnitSellingPrice
                    salesOrderLine.LineTaxValue = sopOrderLine.LineTaxValue
                    salesOrderLine.LineNet = sopOrderLine.LineTotalValue
                    salesOrderLine.LineGross = sopOrderLine.LineTotalValue + sopOrderLine.LineTaxValue
                    ' The discount is first stored as text; PopulateUnitPriceDiscount below
                    ' assigns UnitDiscount again from the same Sage value, so its assignment is
                    ' the one that remains.
                    salesOrderLine.UnitDiscount = sopOrderLine.UnitDiscountValue.ToString()
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice
                    salesOrderLine.LineQuantity = Convert.ToDouble(additionalChargeline.LineQuantity)
                    PopulateNominalSpecification(additionalChargeline.NominalSpecification, salesOrderLine)
                    PopulatePickingListAndDespatchNote(additionalChargeline, salesOrderLine)
                    PopulateUnitPriceDiscount(additionalChargeline, salesOrderLine)
                    PopulateTaxItems(additionalChargeline, salesOrderLine)
                    PopulateProjectAnalysis(sopOrderLine, salesOrderLine)

                Case LineTypeEnum.EnumLineTypeFreeText

                    ' Free text lines map like charge lines, and also carry the confirmation
                    ' intent as its bare enum member name.
                    Dim freeTextline As SOPFreeTextLine = sopOrderLine

                    salesOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeText
                    salesOrderLine.LineQuantity = Convert.ToDouble(freeTextline.LineQuantity)
                    salesOrderLine.UnitPrice = freeTextline.UnitSellingPrice
                    salesOrderLine.LineGross = sopOrderLine.LineTotalValue + sopOrderLine.LineTaxValue
                    salesOrderLine.UnitDiscount = sopOrderLine.UnitDiscountValue.ToString()
                    salesOrderLine.LineTaxValue = sopOrderLine.LineTaxValue
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice
                    salesOrderLine.LineNet = sopOrderLine.LineTotalValue
                    PopulateNominalSpecification(freeTextline.NominalSpecification, salesOrderLine)
                    ' Unlike Fulfilment, no prefix is stripped here, and FindConfirmationValue
                    ' parses the name back without adding one.
                    salesOrderLine.ConfirmationRequired = System.Enum.GetName(GetType(SOPConfirmationIntentEnum), freeTextline.ConfirmationIntentType)
                    PopulatePickingListAndDespatchNote(freeTextline, salesOrderLine)
                    PopulateUnitPriceDiscount(freeTextline, salesOrderLine)
                    PopulateTaxItems(freeTextline, salesOrderLine)
                    PopulateProjectAnalysis(sopOrderLine, salesOrderLine)

                Case LineTypeEnum.EnumLineTypeComment

                    ' Comment lines carry no values, tax, nominal or project data, so none of the
                    ' pricing helpers run for them.
                    Dim commentLine As SOPCommentLine = sopOrderLine
                    salesOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.Comment
                    salesOrderLine.ShowOnAccountDocs = commentLine.ShowOnCustomerDocs
                    ' The picking list choice becomes "Y" only for the Show value; any other
                    ' member maps to "N".
                    salesOrderLine.ShowOnPickingList = If(commentLine.ShowOnPickingListType = SOPShowOnPickingListEnum.Show,
                       "Y", "N")

            End Select

            ' Spare dates equal to the default value are skipped, so the DTO keeps its own
            ' default, the same rule used for the header spare dates.
            If (Not sopOrderLine.SpareDate1.Equals(Nothing)) Then
                salesOrderLine.SpareDate1 = sopOrderLine.SpareDate1
            End If
            If (Not sopOrderLine.SpareDate2.Equals(Nothing)) Then
                salesOrderLine.SpareDate2 = sopOrderLine.SpareDate2
            End If
            If (Not sopOrderLine.SpareDate3.Equals(Nothing)) Then
                salesOrderLine.SpareDate3 = sopOrderLine.SpareDate3
            End If

            salesOrderLine.SpareText1 = sopOrderLine.SpareText1
            salesOrderLine.SpareText2 = sopOrderLine.SpareText2
            salesOrderLine.SpareText3 = sopOrderLine.SpareText3
            salesOrderLine.SpareBit1 = sopOrderLine.SpareBit1
            salesOrderLine.SpareBit2 = sopOrderLine.SpareBit2
            salesOrderLine.SpareBit3 = sopOrderLine.SpareBit3
            salesOrderLine.SpareNumber1 = sopOrderLine.SpareNumber1
            salesOrderLine.SpareNumber2 = sopOrderLine.SpareNumber2
            salesOrderLine.SpareNumber3 = sopOrderLine.SpareNumber3

            salesOrderLine.DespatchReceiptQuantity = sopOrderLine.DespatchReceiptQuantity
            salesOrderLine.InvoiceCreditQuantity = sopOrderLine.InvoiceCreditQuantity
            salesOrderLine.Complete = sopOrderLine.IsComplete

            ' Numbering comes from the DTO tree, not from Sage. LineSequenceNumber is set equal to
            ' it, so both restart at 1 for every order built by GetOrder.
            salesOrderLine.LineNumber = salesOrder.Children.Count + 1
            salesOrderLine.LineSequenceNumber = salesOrderLine.LineNumber

            PopulateDetailAnlaysisCode(sopOrderLine, salesOrderLine)
            ' The Sage line's own key becomes the DTO Id, set last after all other fields.
            salesOrderLine.Id = sopOrderLine.SOPOrderReturnLine

            Return salesOrderLine

        End Function

        ''' <summary>
        ''' Builds a coordinator over a one-element list holding just this line to read its project,
        ''' revenue item and, when enabled, cost item. The Using block disposes the coordinator
        ''' after these reads.
        ''' </summary>
        Private Sub PopulateProjectAnalysis(sopOrderLine As SOPOrderReturnLine, salesOrderLine As Types.SalesOrder.Detail.SalesOrderItemDTO)
            Using soi As SOPOrderReturnLineCoordinator = SOPOrderReturnLineCoordinatorFactory.Factory.CreateNew(New ArrayList({sopOrderLine}))
                salesOrderLine.SupplierProjectAccountingDTO.ProjectCode = soi.Project.Code
                salesOrderLine.SupplierProjectAccountingDTO.ProjectCodeTitle = soi.Project.Title

                ' The cost item is read only when the stock ledger setting for posting cost of
                ' sales from SOP is on; otherwise CostItem keeps its previous value.
                If (sopOrderLine.SOPOrderReturn.StockLedger.Setting.PostCOSForSOP) Then
                    salesOrderLine.SupplierProjectAccountingDTO.CostItem = soi.CostProjectCostItem.Code
                End If

                salesOrderLine.SupplierProjectAccountingDTO.RevenueItem = soi.RevenueProjectCostItem.Code
            End Using
        End Sub

        ''' <summary>
        ''' Populate Tax item
        ''' </summary>
        ''' <param name="sopOrderReturnLine"></param>
        ''' <param name="salesOrderFreeTextDto"></param>
        ''' <remarks></remarks>
        Private Sub PopulateTaxItems(ByVal sopOrderReturnLine As SOPOrderReturnLine, ByVal salesOrderFreeTextDto As Types.SalesOrder.Detail.SalesOrderItemDTO)
            ' Copies the tax code name, rate and short code; the rate becomes text with a percent
            ' sign, so 20 becomes "20%".
            salesOrderFreeTextDto.TaxCode = sopOrderReturnLine.TaxCode.Name
            salesOrderFreeTextDto.TaxRate = CType(sopOrderReturnLine.TaxCode.TaxRate, String) & "%"
            salesOrderFreeTextDto.TaxCodeShort = sopOrderReturnLine.TaxCode.Code
        End Sub

        ''' <summary>
        ''' Id is assigned after InternalPopulateOrder returns, so an override that sets Id is
        ''' always replaced by the Sage key.
        ''' </summary>
        Protected Function PopulateOrder(ByVal sopOrder As SOPOrderReturn, ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase) As Types.SalesOrder.Header.SalesOrderDTOBase
            InternalPopulateOrder(sopOrder, salesOrder)
            salesOrder.Id = sopOrder.SOPOrderReturn
            Return salesOrder
        End Function

        ''' <summary>
        ''' Copies the header fields and then calls the helpers in a fixed order: external id,
        ''' delivery address (which also fills settlement, discount and analysis codes), payment,
        ''' delivery dates and, on newer Sage versions only, allocation, despatch and invoice
        ''' status. Overriding this method skips all of these calls unless the override calls
        ''' MyBase.
        ''' </summary>
        Protected Overridable Sub InternalPopulateOrder(sopOrder As SOPOrderReturn, orderDTO As Types.SalesOrder.Header.SalesOrderDTOBase)
            orderDTO.DocumentNo = sopOrder.DocumentNo
            orderDTO.Account = sopOrder.Customer.Reference
            orderDTO.ShortName = sopOrder.Customer.ShortName

            If (sopOrder.DocumentDate <> Nothing) Then
                orderDTO.DocumentDate = sopOrder.DocumentDate
            End If

            orderDTO.ExchangeRate = sopOrder.ExchangeRate
            orderDTO.Currency = sopOrder.Currency.Name
            ' The hold flag becomes "Y" only for the OnHold status; every other status maps to
            ' "N".
            orderDTO.OnHold = If(sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold, "Y", "N")
            orderDTO.AccountDocumentNo = sopOrder.CustomerDocumentNo
            orderDTO.AccountType = sopOrder.CustomerType.ToString
            orderDTO.AccountName = sopOrder.Customer.Name
            ' Status is the enum member name with the DOCUMENT_STATUS_REPLACE text removed;
            ' PopulateDetailForBrowse applies the same rule, so full and browse reads agree.
            orderDTO.Status = System.Enum.GetName(GetType(DocumentStatusEnum), sopOrder.DocumentStatus).Replace(DOCUMENT_STATUS_REPLACE, String.Empty)
            orderDTO.OrderValue = sopOrder.TotalGrossValue
            orderDTO.TotalNetValue = sopOrder.TotalNetValue
            orderDTO.TotalTaxValue = sopOrder.TotalTaxValue
            orderDTO.TotalGrossValueIncSett = sopOrder.TotalGrossValueIncSett
            orderDTO.SubtotalDiscountValue = sopOrder.SubtotalDiscountValue
            orderDTO.DocumentDiscountValue = sopOrder.DocumentDiscountValue
            orderDTO.SubtotalGoodsValue = sopOrder.SubtotalGoodsValue
            orderDTO.SupplyFrom = sopOrder.Warehouse.Name

            ' PopulateDeliveryDates assigns this same value again below, under the same
            ' default-date rule.
            If (sopOrder.RequestedDeliveryDate <> Nothing) Then
                orderDTO.RequestDeliveryDate = sopOrder.RequestedDeliveryDate
            End If


            If (Not sopOrder.SpareDate1.Equals(Nothing)) Then
                orderDTO.SpareDate1 = sopOrder.SpareDate1
            End If

            If (Not sopOrder.SpareDate2.Equals(Nothing)) Then
                orderDTO.SpareDate2 = sopOrder.SpareDate2
            End If

            If (Not sopOrder.SpareDate3.Equals(Nothing)) Then
                orderDTO.SpareDate3 = sopOrder.SpareDate3
            End If

            orderDTO.SpareText1 = sopOrder.SpareText1
            orderDTO.SpareText2 = sopOrder.SpareText2
            orderDTO.SpareText3 = sopOrder.SpareText3
            orderDTO.SpareBit1 = sopOrder.SpareBit1
            orderDTO.SpareBit2 = sopOrder.SpareBit2
            orderDTO.SpareBit3 = sopOrder.SpareBit3
            orderDTO.SpareNumber1 = sopOrder.SpareNumber1
            orderDTO.SpareNumber2 = sopOrder.SpareNumber2
            orderDTO.SpareNumber3 = sopOrder.SpareNumber3
            PopulateExternalId(sopOrder, orderDTO)
            PopulateDeliveryAddress(sopOrder, orderDTO)
            PopulatePaymentOrder(sopOrder, orderDTO)
            PopulateDeliveryDates(sopOrder, orderDTO)
            ' Order status fields are filled only when SageVersionProvider reports a version above
            ' 19; on older versions these DTO fields keep their defaults.
            If (SageVersionProvider.SageVersion > 19) Then
                PopulateOrderStatus(sopOrder, orderDTO)
            End If

        End Sub

        ''' <summary>
        ''' Copies all twenty line analysis codes one to one.
        ''' </summary>
        Private Sub PopulateDetailAnlaysisCode(ByVal sopOrder As SOPOrderReturnLine, ByVal salesOrderItemDto As Types.SalesOrder.Detail.SalesOrderItemDTO)
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode1 = sopOrder.AnalysisCode1
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode2 = sopOrder.AnalysisCode2
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode3 = sopOrder.AnalysisCode3
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode4 = sopOrder.AnalysisCode4
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode5 = sopOrder.AnalysisCode5
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode6 = sopOrder.AnalysisCode6
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode7 = sopOrder.AnalysisCode7
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode8 = sopOrder.AnalysisCode8
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode9 = sopOrder.AnalysisCode9
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode10 = sopOrder.AnalysisCode10
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode11 = sopOrder.AnalysisCode11
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode12 = sopOrder.AnalysisCode12
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode13 = sopOrder.AnalysisCode13
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode14 = sopOrder.AnalysisCode14
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode15 = sopOrder.AnalysisCode15
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode16 = sopOrder.AnalysisCode16
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode17 = sopOrder.AnalysisCode17
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode18 = sopOrder.AnalysisCode18
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode19 = sopOrder.AnalysisCode19
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode20 = sopOrder.AnalysisCode20
        End Sub

        ''' <summary>
        ''' Takes the OrderFreeTextDTO base type, so the same helper serves every line type that
        ''' carries a nominal account. The account Name is not set here.
        ''' </summary>
        Private Sub PopulateNominalSpecification(nominalSpecification As Sage.Accounting.Common.NominalSpecification, salesOrderLine As Types.OrderProcessing.Detail.OrderFreeTextDTO)
            salesOrderLine.NominalAccountDTO.AccountReference = nominalSpecification.Reference
            salesOrderLine.NominalAccountDTO.CostCentre = nominalSpecification.CostCentre
            salesOrderLine.NominalAccountDTO.Department = nominalSpecification.Department
        End Sub

        ''' <summary>
        ''' Fills the few header fields shown in a browse list from a SOPOrderItem view row instead
        ''' of loading the full order. Unlike InternalPopulateOrder, DocumentDate is copied even
        ''' when it holds the default value.
        ''' </summary>
        Public Sub PopulateDetailForBrowse(ByVal sopOrderItem As SOPOrderItem, ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase)
            salesOrder.DocumentNo = sopOrderItem.DocumentNo
            salesOrder.Account = sopOrderItem.AccountReference
            salesOrder.AccountName = sopOrderItem.AccountName

            salesOrder.DocumentDate = sopOrderItem.DocumentDate
            ' The customer document number is read through the row's Order reference, the only
            ' field here not taken straight from the view row.
            salesOrder.AccountDocumentNo = sopOrderItem.Order.CustomerDocumentNo

            salesOrder.OrderValue = sopOrderItem.DocumentValue
            salesOrder.Status = System.Enum.GetName(GetType(DocumentStatusEnum), sopOrderItem.DocumentStatus).Replace(DOCUMENT_STATUS_REPLACE, String.Empty)
        End Sub

        ''' <summary>
        ''' Chooses the delivery address source by the UseInvoiceAddress flag. With the flag set,
        ''' the customer's main address and name are used. Without it, the order's own delivery
        ''' address is used, which also fills telephone, fax, email and the tax details. The
        ''' settlement, discount, created-by and analysis fields after the If are filled on both
        ''' paths.
        ''' </summary>
        Private Sub PopulateDeliveryAddress(sopOrder As SOPOrderReturn, salesOrderDto As Types.SalesOrder.Header.SalesOrderDTOBase)
            ' Fields that only exist on the delivery address (telephone, fax, email, tax, country
            ' code) are not cleared on this path and keep whatever the DTO already held.
            If sopOrder.UseInvoiceAddress Then
                salesOrderDto.PostalName = sopOrder.Customer.Name
                salesOrderDto.UseInvoiceAddress = "Y"

                Dim invoiceAddress As TraderAddress = sopOrder.Customer.MainAddress
                salesOrderDto.AddressLine1 = invoiceAddress.AddressLine1
                salesOrderDto.AddressLine2 = invoiceAddress.AddressLine2
                salesOrderDto.AddressLine3 = invoiceAddress.AddressLine3
                salesOrderDto.AddressLine4 = invoiceAddress.AddressLine4

                salesOrderDto.Contact = invoiceAddress.ContactName
                salesOrderDto.DeliveryPostcode = invoiceAddress.PostCode
                salesOrderDto.City = invoiceAddress.City
                salesOrderDto.County = invoiceAddress.County
                salesOrderDto.Country = invoiceAddress.Country
                invoiceAddress = Nothing
            Else
                salesOrderDto.UseInvoiceAddress = "N"
                Dim traderDeliveryAddress As SOPDocDelAddress = sopOrder.SOPDocDelAddress
                salesOrderDto.AddressLine1 = traderDeliveryAddress.AddressLine1
                salesOrderDto.PostalName = traderDeliveryAddress.PostalName

                salesOrderDto.AddressLine2 = traderDeliveryAddress.AddressLine2
                salesOrderDto.AddressLine3 = traderDeliveryAddress.AddressLine3
                salesOrderDto.AddressLine4 = traderDeliveryAddress.AddressLine4
                salesOrderDto.DeliveryPostcode = traderDeliveryAddress.PostCode
                salesOrderDto.Contact = traderDeliveryAddress.Contact
                salesOrderDto.Telephone = traderDeliveryAddress.TelephoneNo
                salesOrderDto.Fax = traderDeliveryAddress.FaxNo
                salesOrderDto.Email = traderDeliveryAddress.EmailAddress
                salesOrderDto.TaxNumber = traderDeliveryAddress.TaxNo
                salesOrderDto.TaxCode = traderDeliveryAddress.TaxCode.Name
                ' This path reads TaxCode.Rate, while line tax uses TaxCode.TaxRate; both become
                ' text with a trailing percent sign.
                salesOrderDto.TaxRate = CType(traderDeliveryAddress.TaxCode.Rate, String) & "%"
                salesOrderDto.TaxCodeShort = traderDeliveryAddress.TaxCode.Code
                salesOrderDto.CountryCode = traderDeliveryAddress.CountryCode.Code
                salesOrderDto.City = traderDeliveryAddress.City
                salesOrderDto.County = traderDeliveryAddress.County
                salesOrderDto.Country = traderDeliveryAddress.Country
                traderDeliveryAddress = Nothing
            End If

            ' The CType conversions to nullable types let these DTO fields take Nothing as well as
            ' a value.
            salesOrderDto.SettlementDays = CType(sopOrder.SettlementDiscountDays, Integer?)
            salesOrderDto.SettlementDiscount = CType(sopOrder.SettlementDiscPercent, Decimal?)
            salesOrderDto.OrderDiscountSurchargeDiscount = sopOrder.DocumentDiscountPercent
            ' Stores the discount or surcharge enum member name without its
            ' "EnumDiscountOrSurchargeType" prefix.
            salesOrderDto.OrderDiscountSurchargeType = System.Enum.GetName(GetType(DiscountOrSurchargeTypeEnum), sopOrder.DiscountOrSurchargeType).Replace("EnumDiscountOrSurchargeType", String.Empty)

            ' The creator name goes into both Name and DocumentCreatedBy, so the two fields always
            ' match after this call.
            salesOrderDto.Name = sopOrder.DocumentCreatedBy
            salesOrderDto.DocumentCreatedBy = salesOrderDto.Name
            salesOrderDto.OrderPriority = sopOrder.Priority
            salesOrderDto.AnalysisCodesDTO.AnalysisCode1 = sopOrder.AnalysisCode1
            salesOrderDto.AnalysisCodesDTO.AnalysisCode2 = sopOrder.AnalysisCode2
            salesOrderDto.AnalysisCodesDTO.AnalysisCode3 = sopOrder.AnalysisCode3
            salesOrderDto.AnalysisCodesDTO.AnalysisCode4 = sopOrder.AnalysisCode4
            salesOrderDto.AnalysisCodesDTO.AnalysisCode5 = sopOrder.AnalysisCode5
            salesOrderDto.AnalysisCodesDTO.AnalysisCode6 = sopOrder.AnalysisCode6
            salesOrderDto.AnalysisCodesDTO.AnalysisCode7 = sopOrder.AnalysisCode7
            salesOrderDto.AnalysisCodesDTO.AnalysisCode8 = sopOrder.AnalysisCode8
            salesOrderDto.AnalysisCodesDTO.AnalysisCode9 = sopOrder.AnalysisCode9
            salesOrderDto.AnalysisCodesDTO.AnalysisCode10 = sopOrder.AnalysisCode10
            salesOrderDto.AnalysisCodesDTO.AnalysisCode11 = sopOrder.AnalysisCode11
            salesOrderDto.AnalysisCodesDTO.AnalysisCode12 = sopOrder.AnalysisCode12
            salesOrderDto.AnalysisCodesDTO.AnalysisCode13 = sopOrder.AnalysisCode13
            salesOrderDto.AnalysisCodesDTO.AnalysisCode14 = sopOrder.AnalysisCode14
            salesOrderDto.AnalysisCodesDTO.AnalysisCode15 = sopOrder.AnalysisCode15
            salesOrderDto.AnalysisCodesDTO.AnalysisCode16 = sopOrder.AnalysisCode16
            salesOrderDto.AnalysisCodesDTO.AnalysisCode17 = sopOrder.AnalysisCode17
            salesOrderDto.AnalysisCodesDTO.AnalysisCode18 = sopOrder.AnalysisCode18
            salesOrderDto.AnalysisCodesDTO.AnalysisCode19 = sopOrder.AnalysisCode19
            salesOrderDto.AnalysisCodesDTO.AnalysisCode20 = sopOrder.AnalysisCode20

        End Sub

        ''' <summary>
        ''' With no payment taken with the order, only the "N" flag is written and the other payment
        ''' fields keep their previous values.
        ''' </summary>
        Protected Overridable Sub PopulatePaymentOrder(sopOrder As SOPOrderReturn, salesOrderDto As Types.SalesOrder.Header.SalesOrderDTOBase)
            If Not sopOrder.PaymentWithOrder Then
                salesOrderDto.RecordPaymentWithOrder = "N"
                Return
            End If

            salesOrderDto.RecordPaymentWithOrder = "Y"
            ' FullPayment is "Y" only for the FullPayment type; any other payment type gives "N".
            salesOrderDto.FullPayment = If(sopOrder.PaymentType = SOPOrderPaymentTypeEnum.FullPayment, "Y", "N")
            salesOrderDto.PaymentWithOrder = If(sopOrder.InvoicePaymentImmediately, "Y", "N")
            salesOrderDto.Payment = sopOrder.PaymentValue
            salesOrderDto.PaymentMethod = sopOrder.PaymentMethod.Name
            salesOrderDto.PaymentReference = sopOrder.PaymentReference
        End Sub

        ''' <summary>
        ''' Copies the picking list and despatch note comments; comment lines do not call it.
        ''' </summary>
        Private Sub PopulatePickingListAndDespatchNote(ByVal sopOrderReturnLine As SOPOrderReturnLine, ByVal salesOrderFreeTextDto As Types.OrderProcessing.Detail.OrderFreeTextDTO)
            salesOrderFreeTextDto.PickingList = sopOrderReturnLine.PickingListComment
            salesOrderFreeTextDto.DespatchNote = sopOrderReturnLine.DespatchNoteComment
        End Sub

        ''' <summary>
        ''' Runs after the type-specific assignments in PopulateOrderLine, so its UnitPrice,
        ''' UnitCost and UnitDiscount are the final values on standard, charge and free text lines.
        ''' </summary>
        Private Sub PopulateUnitPriceDiscount(ByVal sopOrderReturnLine As SOPOrderReturnLine, ByVal salesOrderFreeTextDto As Types.SalesOrder.Detail.SalesOrderItemDTO)
            salesOrderFreeTextDto.UnitPrice = sopOrderReturnLine.UnitSellingPrice
            salesOrderFreeTextDto.UnitCost = sopOrderReturnLine.CostPrice
            salesOrderFreeTextDto.UnitDiscount = sopOrderReturnLine.UnitDiscountValue
        End Sub

#End Region

#Region "read one data"

        ''' <summary>
        ''' Converts the allocation, despatch and invoice status enums to display text with Sage's
        ''' EnumHelper and copies the matching ready flags. InternalPopulateOrder calls it only when
        ''' the Sage version is above 19.
        ''' </summary>
        Protected Overridable Sub PopulateOrderStatus(ByVal sopOrder As SOPOrderReturn,
                                                      ByVal salesOrder As Types.SalesOrder.Header.SalesOrderDTOBase)
            salesOrder.Allocated = Sage.Common.Helper.EnumHelper.EnumToText(sopOrder.AllocatedStatus)
            salesOrder.ReadyForAlloc = sopOrder.ReadyForAllocation

            salesOrder.Despatched = Sage.Common.Helper.EnumHelper.EnumToText(sopOrder.DespatchReceiptStatus)

            salesOrder.ReadyForDespatch = sopOrder.ReadyForDespatchReceipt

            salesOrder.Invoiced = Sage.Common.Helper.EnumHelper.EnumToText(sopOrder.InvoiceCreditStatus)
            salesOrder.ReadyForInvoice = sopOrder.ReadyForInvoicePrint
        End Sub

        ''' <summary>
        ''' Builds a sorted, filtered query over SOP order item views without running it; the caller
        ''' runs the returned collection. A collection passed in sopOrders is reused and gains the
        ''' sort and filters on top of any it already has.
        ''' </summary>
        Public Overridable Function FilterRecords(ByVal orderFetch As OrderFetch, ByVal customerReference As String, Optional ByVal sopOrders As SOPOrderItems = Nothing) As Sage.ObjectStore.PersistentObjectCollection
            Dim views As SOPOrderItemViews = If(sopOrders Is Nothing, GetViewsCollectionObject(), sopOrders)

            views.Query.Sorts.Add(New Sort("DocumentNo", False))

            ' None excludes cancelled orders. OnOrderOnlyExcludehold also excludes on-hold ones.
            ' OnHoldOnly keeps only on-hold orders, which also rules out cancelled ones. All adds
            ' no status filter.
            Select Case orderFetch
                Case Types.OrderFetch.None
                    views.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatus", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                Case Types.OrderFetch.OnOrderOnlyExcludehold
                    views.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatus", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                    views.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatus", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold))
                Case Types.OrderFetch.OnHoldOnly
                    views.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatus", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                    views.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatus", DocumentStatusEnum.EnumDocumentStatusOnHold))
                Case Types.OrderFetch.All

            End Select

            ' A null, empty or whitespace customer reference adds no account filter, so orders for
            ' every customer match.
            If String.IsNullOrWhiteSpace(customerReference) = False Then
                views.Query.Filters.Add(New Sage.ObjectStore.Filter("AccountReference", customerReference))
            End If

            Return views
        End Function

        ''' <summary>
        ''' Default view collection for FilterRecords; derived classes return a different collection
        ''' through this override.
        ''' </summary>
        Protected Overridable Function GetViewsCollectionObject() As Sage.Accounting.SOP.Views.SOPOrderItemViews
            Return New Sage.Accounting.SOP.SOPOrderItems()
        End Function

        ''' <summary>
        ''' Looks up a quotation by exact document number and returns the first match from the
        ''' quotes collection.
        ''' </summary>
        Public Function FindQuotation(ByVal documentNo As String) As Sage.Accounting.SOP.SOPOrderReturn Implements ISalesOrderSDAOBase.FindQuotation
            Using quotes As New SOPQuotes

                quotes.Query.Filters.Add(New Filter("DocumentNo", documentNo))
                quotes.Find()

                Return quotes.First

            End Using
        End Function

        ''' <summary>
        ''' Rebuilds the enum member name by adding the "EnumFulfilment" prefix that
        ''' PopulateOrderLine strips, matching case-insensitively. The TryParse result is not
        ''' checked, so a name that does not parse returns the enum's default value.
        ''' </summary>
        Public Function FindFulfilment(ByVal name As String) As Sage.Accounting.Stock.SOPOrderFulfilmentMethodEnum Implements ISalesOrderSDAOBase.FindFulfilment
            Dim returnValue As Sage.Accounting.Stock.SOPOrderFulfilmentMethodEnum

            System.Enum.TryParse(Of Sage.Accounting.Stock.SOPOrderFulfilmentMethodEnum)("EnumFulfilment" + name, True, returnValue)

            Return returnValue
        End Function
        ''' <summary>
        ''' Matches the given value against the customer Reference field, not the customer name,
        ''' then returns one DTO per delivery address stored for that customer. Empty input and an
        ''' unknown reference both throw. A customer with no delivery addresses gives an empty list.
        ''' </summary>
        Public Function GetCustomerAddressesInternal(ByVal customerName As String) As System.Collections.Generic.List(Of Types.DeliveryAddressDTO)
            If String.IsNullOrEmpty(customerName) Then
                Throw New Exception("Customer name required.")
            End If

            Dim customerRecords As Customers = CustomersFactory.Factory.CreateNew()
            customerRecords.Query.Filters.Add(New Sage.ObjectStore.Filter("Reference", customerName))
            Dim matchedCustomer As Sage.Accounting.SalesLedger.Customer = customerRecords.First

            If matchedCustomer Is Nothing Then
                customerRecords.Dispose()
                Throw New Exception("Invalid customer name.")
            End If

            Dim sopDeliveryAddresses As CustDeliveryAddresses = New CustDeliveryAddresses
            ' Filters addresses by the customer's database key, read before customerRecords is
            ' disposed on the next line; the key must be taken first because the customer object
            ' comes from that collection.
            sopDeliveryAddresses.Query.Filters.Add(New Sage.ObjectStore.Filter("CustomerDbKey", FilterOperator.Equal, CType(matchedCustomer, Sage.Common.DataAccess.PersistableBusinessObject).PrimaryKey.GetDbKey))
            customerRecords.Dispose()
            sopDeliveryAddresses.Find()

            Dim customerAddressList As New List(Of DeliveryAddressDTO)

            For Each sopDeliveryAddress As CustDeliveryAddress In sopDeliveryAddresses

                Dim addressDto As New DeliveryAddressDTO
                addressDto.PostalName = sopDeliveryAddress.PostalName
                addressDto.Description = sopDeliveryAddress.Description
                addressDto.AddressLine1 = sopDeliveryAddress.AddressLine1
                addressDto.AddressLine2 = sopDeliveryAddress.AddressLine2
                addressDto.AddressLine3 = sopDeliveryAddress.AddressLine3
                addressDto.AddressLine4 = sopDeliveryAddress.AddressLine4
                addressDto.City = sopDeliveryAddress.City
                ' The country is taken from the country code record's Name, not from a free-text
                ' country field as in PopulateDeliveryAddress.
                addressDto.Country = sopDeliveryAddress.CountryCode.Name
                addressDto.County = sopDeliveryAddress.County
                addressDto.DeliveryPostcode = sopDeliveryAddress.PostCode
                addressDto.Email = sopDeliveryAddress.EmailAddress
                addressDto.Telephone = sopDeliveryAddress.TelephoneNo
                addressDto.Fax = sopDeliveryAddress.FaxNo
                addressDto.Contact = sopDeliveryAddress.Contact
                customerAddressList.Add(addressDto)
            Next

            sopDeliveryAddresses.Dispose()
            Return customerAddressList
        End Function

        Public Function FindPaymentMethod(ByVal methodName As String) As SOPPaymentMethod Implements ISalesOrderSDAOBase.FindPaymentMethod
            ' The payment method collection is built with the SOP ledger's card processing
            ' setting, then narrowed to the exact method name; the first match is returned.
            Dim paymentMethods As New SOPPaymentMethods(SOPLedgerFactory.Factory.Fetch.Setting.UseCardProcessing)
            paymentMethods.Query.Filters.Add(New Filter("Name", methodName))
            Return paymentMethods.First
        End Function

        ''' <summary>
        ''' Parses the enum name case-insensitively with no prefix added, the inverse of the
        ''' ConfirmationRequired mapping. A name that does not parse returns the enum's default
        ''' value.
        ''' </summary>
        Public Function FindConfirmationValue(ByVal name As String) As SOPConfirmationIntentEnum Implements ISalesOrderSDAOBase.FindConfirmationValue
            Dim returnValue As SOPConfirmationIntentEnum

            System.Enum.TryParse(Of SOPConfirmationIntentEnum)(name, True, returnValue)

            Return returnValue
        End Function

        ''' <summary>
        ''' Overridable lookup of a sales order by exact document number; derived readers can point
        ''' it at another document collection.
        ''' </summary>
        Public Overridable Function FindSalesOrder(documentNo As String) As Sage.Accounting.SOP.SOPOrderReturn Implements ISalesOrderSDAOBase.FindSalesOrder
            Using salesOrders As New SOPOrders

                salesOrders.Query.Filters.Add(New Filter("DocumentNo", documentNo))
                salesOrders.Find()

                Return salesOrders.First
            End Using
        End Function

        ''' <summary>
        ''' Customer accounts are the traders for sales orders, so the base class's trader lookup
        ''' goes through CustomerSDAO.
        ''' </summary>
        Protected Overrides Function GetTrader(accountReference As String) As Sage.Accounting.TradeLedger.Trader
            Return CustomerSDAO.GetCustomerData(accountReference)
        End Function

        ''' <summary>
        ''' Gets the project cost and revenue transactions for a posted sales ledger entry by its
        ''' URN, and gives Nothing instead of an empty collection.
        ''' </summary>
        Private Function GetProjectAnalysisDetails(ByVal postedEntry As Sage.Accounting.SalesLedger.PostedSalesAccountEntry) As Sage.Accounting.ProjectCosting.PCCostRevenueTransactionViews
            Dim returnValue As Sage.Accounting.ProjectCosting.PCCostRevenueTransactionViews
            Dim costRevenueViewscollection As Sage.Accounting.ProjectCosting.PCCostRevenueTransactionViews = Sage.Accounting.ProjectCosting.PCProjectEnquiryCoordinatorFactory.Factory.
                    CreateNew().GetCostRevenueTransactionsViewsForFinancialEnquiries(postedEntry.URN)

            If Not costRevenueViewscollection.IsEmpty Then
                returnValue = costRevenueViewscollection
            Else
                returnValue = Nothing
            End If

            Return returnValue
        End Function


        ''' <summary>
        ''' this method only returns type of object much better performing thant date in types  **
        ''' </summary>
        ''' <param name="dataArgs"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OrdersByFieldsAsObjects(dataArgs As Prilelia.DTO.Base.Models.BrowseGetDataArgs) As List(Of Object) Implements ISalesOrderSDAOBase.OrdersByFieldsAsObjects
            ' Holds one List(Of Object) per view row, with values in the order of
            ' dataArgs.GetTheseFields.
            Dim resultObj As New List(Of Object)

            Dim orders As New SalesOrderViews

            Dim fieldNames = New SalesOrderView().Fields.Where(Function(f) dataArgs.GetTheseFields.Contains(f.Name)).ToList()

            ' Only the requested columns are selected, so each SalesOrderView row carries just
            ' those fields.
            For Each itm In dataArgs.GetTheseFields
                orders.Query.Columns.Add(New Column(itm))
            Next

            orders.Query.Sorts.Add(New Sort("DocumentNo", False))

            ' When codes are given, only those document numbers are read; when GetTheseCodes is
            ' Nothing, every matching order is read.
            If dataArgs.GetTheseCodes IsNot Nothing Then
                Dim codesFilter = Sage.ObjectStore.InFilter.CreateNew("DocumentNo", Sage.Common.Expressions.InOperator.In, dataArgs.GetTheseCodes.ToArray())

                orders.Query.Filters.Add(codesFilter)
            End If

            Dim salesOrderDataService = TryCast(dataArgs, SalesOrderDataServiceArgs)
            If salesOrderDataService IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(salesOrderDataService.AccountName) Then
                    orders.Query.Filters.Add(New Filter("CustomerAccountNumber", salesOrderDataService.AccountName))
                End If

                ' The document type filter is always added for SalesOrderDataServiceArgs, so one
                ' view set can serve sales orders and quotations.
                orders.Query.Filters.Add(New Filter("DocumentTypeID", salesOrderDataService.SalesOrderDocumentType))

                ' Same status rules as FilterRecords, applied to the DocumentStatusID column of
                ' the view.
                Select Case salesOrderDataService.OrderStatus
                    Case OrderFetch.None
                        orders.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                    Case OrderFetch.OnOrderOnlyExcludehold
                        orders.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                        orders.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold))
                    Case OrderFetch.OnHoldOnly
                        orders.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", Sage.Common.Data.FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCancelled))
                        orders.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", DocumentStatusEnum.EnumDocumentStatusOnHold))
                    Case OrderFetch.All

                End Select

                'filter quotations registered against opportunity
                If dataArgs.GetTheseCodes Is Nothing AndAlso salesOrderDataService.SalesOrderDocumentType = SalesOrderTypeEnum.Quotation Then
                    ' Applies only when no explicit codes were requested. A negative OpportunityID
                    ' adds no opportunity filter, and UseConnector selects the CRMReference column
                    ' over ExternalReference.
                    Dim quoteDataService = TryCast(dataArgs, QuotationsDataServiceArgs)
                    If quoteDataService IsNot Nothing AndAlso quoteDataService.OpportunityID >= 0 Then
                        If quoteDataService.UseConnector Then
                            orders.Query.Filters.Add(New Sage.ObjectStore.Filter("CRMReference", quoteDataService.OpportunityID))
                        Else
                            orders.Query.Filters.Add(New Sage.ObjectStore.Filter("ExternalReference", quoteDataService.OpportunityID))
                        End If
                    End If
                End If
            End If

            ' The limit of 1000 is passed to the large data set operation with the same DocumentNo
            ' filter instance and a DocumentNo key selector, so the operation works through the
            ' query in groups keyed by document number.
            Dim limit = 1000
            Dim invFilter = New Sage.ObjectStore.Filter("DocumentNo", Sage.Common.Data.FilterOperator.GreaterThan, String.Empty)

            orders.Query.Filters.Add(invFilter)

            Dim opr As Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation = Nothing
            opr = Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation.Op(orders,
                                                                                     invFilter,
                                                                                     Function(i) CType(i, SalesOrderView).DocumentNo,
                                                                                      limit,
                                                                                      Function(view)
                                                                                          ' On cancellation the operation is told to stop and
                                                                                          ' the flag is set for the caller, but the current
                                                                                          ' row is still added below, so a cancelled result
                                                                                          ' may hold one row past the request.
                                                                                          If dataArgs.Token.IsCancellationRequested Then
                                                                                              opr.Cancel = True
                                                                                              dataArgs.WasCancelled = True
                                                                                          End If

                                                                                          ' Each row becomes a positional list of its
                                                                                          ' requested field values.
                                                                                          resultObj.Add(CreateResultSet(view, dataArgs.GetTheseFields, dataArgs))

                                                                                          Return 0
                                                                                      End Function)

            ' Nothing is read from the store until Evaluate runs the operation; resultObj is
            ' filled only by the callback above.
            Call opr.Evaluate()

            Return resultObj
        End Function

        ''' <summary>
        ''' Places each field value at the index of its name in the requested field list, so the
        ''' output order follows the request and not the view's field order. If the request is
        ''' DocumentNo then CustomerAccountNumber, DocumentNo's value goes to slot 0 whatever its
        ''' position in the view. A requested name the view lacks leaves Nothing in its slot, and
        ''' for a name requested twice only the first slot is filled.
        ''' </summary>
        Private Function CreateResultSet(view As Object, fields As List(Of String), dataArgs As Prilelia.DTO.Base.Models.BrowseGetDataArgs) As List(Of Object)
            Dim mdo = CType(view, Sage.ObjectStore.MetaDataObject)
            Dim objs As Object() = New Object(fields.Count - 1) {}

            For Each f In mdo.Fields

                Dim i = fields.FindIndex(Function(x) x = f.Name)

                If i >= 0 Then
                    objs(i) = MappingFunction(f, mdo)
                End If
            Next

            ' The view row is disposed once its values have been copied out, so the returned list
            ' does not hold the row.
            mdo.Dispose()

            Return objs.ToList
        End Function

        Public Overridable Function GetPrintLayouts() As List(Of String) Implements ISalesOrderSDAOBase.GetPrintLayouts
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Fetches each requested document through getSageOrderFunc and maps it with GetOrder
        ''' without keeping Sage objects, so every Sage order is disposed after mapping.
        ''' Cancellation is checked before each fetch; orders already mapped are still returned,
        ''' with WasCancelled set.
        ''' </summary>
        Protected Overridable Function GetOrders(Of TOrder As {Types.SalesOrder.Header.SalesOrderDTOBase, New}, TDetail As {Types.SalesOrder.Detail.SalesOrderItemDTO, New})(dataArgs As Finance.Types.Browse.OrderDataServiceArgs, getSageOrderFunc As Func(Of String, SOPOrderReturn)) As List(Of Types.OrderProcessing.Header.OrderDTO)

            Dim cs As Integer = 1
            Dim orders As New List(Of Types.OrderProcessing.Header.OrderDTO)
            For Each item In dataArgs.GetTheseCodes

                If dataArgs.Token.IsCancellationRequested Then
                    dataArgs.WasCancelled = True
                    Exit For
                End If

                ' A lookup that finds nothing makes GetOrder return Nothing, and that Nothing is
                ' added to the list as it is.
                Dim itemDto = GetOrder(Of TOrder, TDetail)(getSageOrderFunc.Invoke(item), False, dataArgs.HeaderOnly)
                orders.Add(itemDto)
                cs += 1
            Next

            Return orders

        End Function

        ''' <summary>
        ''' Sales order is the default document type; derived classes return another SOP document
        ''' type through this override.
        ''' </summary>
        Protected Overridable Function GetModuleType() As Sage.Accounting.SOP.SOPDocumentTypeEnum
            Return SOPDocumentTypeEnum.EnumSOPDocumentTypeSalesOrder
        End Function

        ''' <summary>
        ''' Gives the base class the fully qualified Sage entity type name that this data access
        ''' object works with.
        ''' </summary>
        Protected Overrides ReadOnly Property GetEntityClassName() As String
            Get
                Return "Sage.Accounting.SOP.SOPOrderReturn"
            End Get
        End Property

#End Region

    End Class
End Namespace
