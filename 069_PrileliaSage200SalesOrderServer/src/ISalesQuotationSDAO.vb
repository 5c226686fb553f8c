' Declares the quote data-access contract, which extends the sales order data-access interface
' with quote lookups by customer, by opportunity and by document number, plus one customer's past
' orders for a product.
Namespace Prilelia.Sage200.SalesOrder.Server
    Public Interface ISalesQuotationSDAO
        Inherits Finance.Server.SOP.ISalesOrderSDAO

        Function GetSalesOrdersByCustomerProduct(Customer As String, ItemCode As String) As List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)
        Function GetSalesQuotes(salesOrderFetch As Finance.Server.Types.OrderFetch, customer As String, includeDetails As Boolean) As List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)
        Function GetSalesQuotes(salesOrderFetch As Finance.Server.Types.OrderFetch, opportunityId As Integer) As List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)

        Function GetSalesQuote(documentNo As String) As Finance.Server.Types.SalesOrder.Header.SalesOrderDTO
        Function GetSalesQuotes(documentNos As List(Of String)) As System.Collections.Generic.List(Of Finance.Server.Types.SalesOrder.Header.SalesOrderDTO)

        ''' <summary>
        ''' In the implementation shown, selects whether the opportunity reference is read from
        ''' CRMReference (True) or ExternalReference (False).
        ''' </summary>
        Property UseConnector As Boolean

    End Interface
End Namespace
