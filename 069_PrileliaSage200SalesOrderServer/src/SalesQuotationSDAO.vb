' Reads Sage 200 sales quotes into SalesOrderDTO objects by reusing the sales order data-access
' base class and pointing it at quote records. Each quote method sets the _isQuote flag on entry
' and clears it before returning, and while the flag is set the overridden FindSalesOrder searches
' SOPQuotes instead of orders. The document-list overload of GetSalesQuotes calls GetSalesQuote
' once per number. The customer-product history queries order lines rather than quotes. Callers
' reach one shared instance through GetInstance, so the flag and UseConnector are shared by all of
' them.
Namespace Prilelia.Sage200.SalesOrder.Server

    Public Class SalesQuotationSDAO
        Inherits Finance.Server.SOP.SalesOrderSDAO
        Implements ISalesQuotationSDAO

#Region "Interface"
        ''' <summary>
        ''' Is True only while a quote method runs, and FindSalesOrder reads it to choose between a
        ''' quote lookup and the base order lookup; because the instance is shared, overlapping
        ''' calls see each other's setting.
        ''' </summary>
        Private _isQuote As Boolean

        ''' <summary>
        ''' Returns at most five order lines for this customer and item, newest first, by re-sorting
        ''' the built DTOs on DocumentDate in descending order.
        ''' </summary>
        Public Function GetSalesOrdersByCustomerProduct(Customer As String, ItemCode As String) As List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO) Implements ISalesQuotationSDAO.GetSalesOrdersByCustomerProduct
            Return GetPreviousSalesOrders(Finance.Server.Types.OrderFetch.All, Customer, True, ItemCode).OrderByDescending(Function(dto) dto.DocumentDate).ToList()
        End Function

        Public Function GetSalesQuotes(salesOrderFetch As Finance.Server.Types.OrderFetch, customer As String, includeDetails As Boolean) As System.Collections.Generic.List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO) Implements ISalesQuotationSDAO.GetSalesQuotes
            Dim dtoList As New List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)()

            ' Set before FilterRecords and PopulateSalesOrder run, so any FindSalesOrder call they
            ' make resolves against quotes.
            _isQuote = True
            ' FilterRecords applies the fetch and customer filters, and each result's Quote gives
            ' the full document with its lines.
            For Each sopQuoteItem As Sage.Accounting.SOP.SOPQuoteItem In FilterRecords(salesOrderFetch, customer, Nothing)
                Dim sopQuote As Sage.Accounting.SOP.SOPQuote = sopQuoteItem.Quote
                Dim dto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO = PopulateSalesOrder(sopQuote, Nothing)

                ' Without includeDetails, SalesOrderItemList stays as PopulateSalesOrder left it.
                If includeDetails Then
                    For Each sopOrderReturnLine As Sage.Accounting.SOP.SOPOrderReturnLine In sopQuote.Lines
                        dto.SalesOrderItemList.Add(PopulateOrderLine(dto, sopOrderReturnLine, Nothing))
                    Next sopOrderReturnLine
                End If

                dtoList.Add(dto)
            Next

            _isQuote = False

            Return dtoList
        End Function

        Public Function GetSalesQuotes(salesOrderFetch As Finance.Server.Types.OrderFetch, opportunityId As Integer) As System.Collections.Generic.List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO) Implements ISalesQuotationSDAO.GetSalesQuotes
            Dim dtoList As New List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)()

            _isQuote = True

            Dim sopQuoteItems As Sage.ObjectStore.PersistentObjectCollection = FilterRecords(salesOrderFetch, Nothing, Nothing)

            ' The opportunity id is matched against the same field that GetSalesQuote later copies
            ' into OpportunityID.
            If UseConnector Then
                sopQuoteItems.Query.Filters.Add(New Sage.ObjectStore.Filter("CRMReference", opportunityId))
            Else
                sopQuoteItems.Query.Filters.Add(New Sage.ObjectStore.Filter("ExternalReference", opportunityId))
            End If

            ' Only headers are filled here, and no lines are added.
            For Each sopQuoteItem As Sage.Accounting.SOP.SOPQuoteItem In sopQuoteItems
                Dim sopQuote As Sage.Accounting.SOP.SOPQuote = sopQuoteItem.Quote
                Dim dto As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO = PopulateSalesOrder(sopQuote, Nothing)

                dtoList.Add(dto)
            Next sopQuoteItem

            _isQuote = False

            Return dtoList
        End Function

        Public Function GetSalesQuote(documentNo As String) As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO Implements ISalesQuotationSDAO.GetSalesQuote
            _isQuote = True

            ' Matches the exact document number, and if no quote matches, the flag is cleared
            ' before the throw so later calls go back to order lookups.
            Dim quotes As Sage.Accounting.SOP.SOPQuotes = New Sage.Accounting.SOP.SOPQuotes
            quotes.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentNo", documentNo))
            quotes.Find()

            Dim sopOrderReturn As Sage.Accounting.SOP.SOPOrderReturn = quotes.First
            If sopOrderReturn Is Nothing Then
                _isQuote = False
                Throw New System.Exception("Invalid document number:" & documentNo)
            End If

            Dim salesOrderDTO As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO = PopulateSalesOrder(sopOrderReturn, Nothing)
            Dim crmReference As Object

            If UseConnector Then
                crmReference = sopOrderReturn.Fields("CRMReference").Value
            Else
                crmReference = sopOrderReturn.Fields("ExternalReference").Value
            End If

            ' The reference is copied only when it is not blank; for example, an ExternalReference
            ' of "  " adds no OpportunityID entry.
            If crmReference IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CType(crmReference, String)) Then
                salesOrderDTO.CustomValues.Add("OpportunityID", crmReference)
            End If

            For Each sopOrderReturnLine As Sage.Accounting.SOP.SOPOrderReturnLine In sopOrderReturn.Lines
                salesOrderDTO.SalesOrderItemList.Add(PopulateOrderLine(salesOrderDTO, sopOrderReturnLine, Nothing))
            Next

            _isQuote = False

            Return salesOrderDTO
        End Function

        ''' <summary>
        ''' Base class lookup hook: with _isQuote False it behaves exactly as the base does, and
        ''' otherwise it returns the first quote with that document number.
        ''' </summary>
        Public Overrides Function FindSalesOrder(documentNo As String) As Sage.Accounting.SOP.SOPOrderReturn
            If _isQuote = False Then
                Return MyBase.FindSalesOrder(documentNo)
            Else

                Dim quotes As Sage.Accounting.SOP.SOPQuotes = New Sage.Accounting.SOP.SOPQuotes
                quotes.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentNo", documentNo))
                quotes.Find()

                Return quotes.First
            End If
        End Function

        ''' <summary>
        ''' Supplies a collection of quote items where the base class asks for its views collection.
        ''' </summary>
        Protected Overrides Function GetViewsCollectionObject() As Sage.Accounting.SOP.Views.SOPOrderItemViews
            Return New Sage.Accounting.SOP.SOPQuoteItems()
        End Function

        ''' <summary>
        ''' Builds one customer's order history for one item from order line views. Each matching
        ''' line becomes its own DTO holding one item, so an order with two matching lines appears
        ''' twice.
        ''' </summary>
        Protected Function GetPreviousSalesOrders(salesOrderFetch As Finance.Server.Types.OrderFetch, customer As String, includeDetails As Boolean, itemCode As String) As List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)

            Dim dtoList As New List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)()

            Dim orderCounter As Integer = 0

            Dim sopOrderLines As New SOPOrderLinesViews

            ' join1 links each line row to its order header by document number, and join3 links
            ' the header to the customer account so that the account number filter can apply.
            Dim join1 As New Sage.ObjectStore.Join("SOPOrderReturn", "SOPOrderLinesView", "DocumentNo", "mmssool_DocumentNo")
            Dim join3 As New Sage.ObjectStore.Join("SOPOrderReturn", "SLCustomerAccount", "CustomerID", "SLCustomerAccountID")

            sopOrderLines.Joins.Add(join1)
            sopOrderLines.Joins.Add(join3)

            ' Rows must match the customer account number, a fixed document status, the standard
            ' order type and the exact item code.
            sopOrderLines.Query.Filters.Add(New Sage.ObjectStore.Filter("CustomerAccountNumber", customer))
            sopOrderLines.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentStatusID", CType(2, Sage.Accounting.OrderProcessing.DocumentStatusEnum)))
            sopOrderLines.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentTypeID", Finance.Server.Types.DocumentTypeEnum.StandardOrder))
            sopOrderLines.Query.Filters.Add(New Sage.ObjectStore.Filter("mmssool_ItemCode", itemCode))
            sopOrderLines.Query.Sorts.Add(New Sage.ObjectStore.Sort("DocumentDate", False))

            sopOrderLines.Refresh()

            For Each orderLine As SOPOrderLinesView In sopOrderLines

                ' The header date and account come from the first order item view that matches the
                ' line's document number.
                Dim sopOrderItems As New Sage.Accounting.SOP.Views.SOPOrderReturnItemViews()
                sopOrderItems.Query.Filters.Add(New Sage.ObjectStore.Filter("DocumentNo", orderLine.mmssool_DocumentNo))

                Dim dto As New Finance.Server.Types.SalesOrder.Header.SalesOrderDTO()

                dto.DocumentNo = orderLine.mmssool_DocumentNo
                dto.DocumentDate = sopOrderItems.First.DocumentDate
                dto.Account = sopOrderItems.First.AccountReference

                Dim dtoItem As Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO = New Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO()

                dtoItem.Code = orderLine.mmssool_ItemCode
                dtoItem.ItemDescription = orderLine.mmssool_ItemDescription
                dtoItem.LineQuantity = orderLine.mmssool_LineQuantity
                dtoItem.UnitPrice = orderLine.mmssool_UnitSellingPrice
                dto.SalesOrderItemList.Add(dtoItem)

                ' The counter starts at 0 and rises after each add, so rows at counts 0 through 4
                ' are kept and the sixth row ends the loop, which caps the list at five DTOs.
                If orderCounter <= 4 Then

                    dtoList.Add(dto)

                Else

                    Exit For

                End If

                orderCounter += 1

            Next

            Return dtoList

        End Function

        ''' <summary>
        ''' Fetches each number in turn through GetSalesQuote and publishes a 1-based progress
        ''' message before each fetch; an unknown number throws, so no list is returned, and an
        ''' empty input gives an empty result.
        ''' </summary>
        Public Function GetSalesQuotes(documentNos As List(Of String)) As System.Collections.Generic.List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO) Implements ISalesQuotationSDAO.GetSalesQuotes
            Dim currentCount As Integer = 1
            Dim dtoList As New List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)()
            For Each id In documentNos
                PublishMessage(currentCount, id)
                dtoList.Add(GetSalesQuote(id))
                currentCount += 1
            Next
            Return dtoList
        End Function

#End Region

#Region "Overrides"
        ''' <summary>
        ''' Reports a fixed document type to the base class.
        ''' </summary>
        Protected Overrides Function GetModuleType() As Sage.Accounting.SOP.SOPDocumentTypeEnum
            Return CType(3, Sage.Accounting.SOP.SOPDocumentTypeEnum)
        End Function

        ''' <summary>
        ''' The empty body means this step leaves the quote DTO unchanged instead of running the
        ''' base class step.
        ''' </summary>
        Protected Overrides Sub PopulateExternalId(sopOrder As Sage.Accounting.SOP.SOPOrderReturn, salesOrder As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)
        End Sub

#End Region

        Private Shared _instance As ISalesQuotationSDAO
        ''' <summary>
        ''' Creates one shared instance on first access, without locking, and every later call
        ''' returns that same object.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As ISalesQuotationSDAO
            Get
                If _instance Is Nothing Then
                    _instance = New SalesQuotationSDAO()
                End If

                Return _instance
            End Get
        End Property

#Region "remove in SOP3.2"
        ''' <summary>
        ''' Defaults to False, so ExternalReference is used until a caller sets it.
        ''' </summary>
        Public Property UseConnector As Boolean Implements ISalesQuotationSDAO.UseConnector

#End Region


    End Class

End Namespace
