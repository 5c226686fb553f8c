' Reads Sage 200 sales quotations and maps them into the program's quotation or sales order DTOs.
' Single lookups filter SOPQuotes by document number. The list lookup instead starts from the base
' class's FilterRecords, which queries the collection supplied by GetViewsCollectionObject, and
' then adds an opportunity filter. The useConnector flag always chooses CRMReference over
' ExternalReference as the field holding the opportunity id. The batch overload calls
' GetSalesQuote once per requested code and checks a cancellation token between codes.
Imports Sage.ObjectStore
Imports Sage.Accounting.Common
Imports Sage.Accounting.SOP
Imports Sage.Accounting.SOP.SOPDocumentLine
Imports Sage.Accounting.SOP.Views
Imports Sage.MMS.View.Data
Imports Sage.Utils
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail

Namespace Prilelia.Sage200.Finance.Server.SOP
	Public Class SalesQuotationSDAO
		Inherits SalesOrderSDAOBase
		Implements ISalesQuotationSDAO

		Public Overrides Function FindSalesOrder(ByVal documentNo As String) As SOPOrderReturn
			Using quotes = New SOPQuotes
				' The filter is added before Find so only the quote with this document number is
				' loaded.
				quotes.Query.Filters.Add(New Filter("DocumentNo", documentNo))
				quotes.Find()

				Return quotes.First
			End Using
		End Function


		Public Function GetSalesQuotes(ByVal salesOrderFetch As OrderFetch, ByVal opportunityId As Integer, ByVal useConnector As Boolean) As List(Of QuotationDTO) Implements ISalesQuotationSDAO.GetSalesQuotes
			Dim result As New List(Of QuotationDTO)
			Dim quotes = FilterRecords(salesOrderFetch, Nothing, Nothing)
			' A connector-linked opportunity is matched on CRMReference, otherwise on
			' ExternalReference, the same choice GetSalesQuote makes when reading the id back.
			If (useConnector) Then
				quotes.Query.Filters.Add(New Filter("CRMReference", opportunityId))
			Else
				quotes.Query.Filters.Add(New Filter("ExternalReference", opportunityId))
			End If

			For Each dataItem In quotes
				' Each view item wraps a quote, and its Quote object is what PopulateOrder maps.
				Dim dataObject = DirectCast(dataItem, SOPQuoteItem).Quote
				Dim quotationDTO = DirectCast(PopulateOrder(dataObject, New QuotationDTO), QuotationDTO)
				result.Add(quotationDTO)
			Next

			Return result
		End Function

		Public Function GetSalesQuote(ByVal documentNo As String, headerOnly As Boolean, asSalesOrder As Boolean, ByVal useConnector As Boolean) As SalesOrderDTOBase
			Dim result As SalesOrderDTOBase

			' asSalesOrder returns a quote in sales order shape, and the line DTO type below
			' follows the same flag so header and lines match.
			If (asSalesOrder) Then
				result = New SalesOrderDTO()
			Else
				result = New QuotationDTO()
			End If

			Using quotes = New SOPQuotes
				quotes.Query.Filters.Add(New Filter("DocumentNo", documentNo))
				quotes.Find()

				Dim dataObject = quotes.First

				' An unknown number raises an error rather than returning an empty DTO.
				If (dataObject Is Nothing) Then
					Throw New Exception("Invalid document number:" & documentNo)
				End If

				result = PopulateOrder(dataObject, result)

				Dim value As Object

				If (useConnector) Then
					value = dataObject.Fields("CRMReference").Value
				Else
					value = dataObject.Fields("ExternalReference").Value
				End If

				' Blank or whitespace references are skipped, so OpportunityID appears in
				' CustomValues only when a real value exists.
				If (value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CType(value, String))) Then
					result.CustomValues.Add("OpportunityID", value)
				End If

				' headerOnly leaves Children empty.
				If (Not headerOnly) Then
					For Each orderLine As SOPOrderReturnLine In dataObject.Lines
						Dim orderLineDTO As SalesOrderItemDTO
						If (asSalesOrder) Then
							orderLineDTO = New SalesOrderItemDTO()
						Else
							orderLineDTO = New QuotationItemDTO()
						End If

						result.Children.Add(PopulateOrderLine(result, orderLine, orderLineDTO))
					Next
				End If
			End Using

			Return result
		End Function

		''' <summary>
		''' Supplies the quote item view collection that the base class queries.
		''' </summary>
		Protected Overrides Function GetViewsCollectionObject() As SOPOrderItemViews
			Return New SOPQuoteItems
		End Function

		Public Function GetSalesQuotes(ByVal dataArgs As QuotationsDataServiceArgs, asSalesOrders As Boolean) As List(Of OrderDTO) Implements ISalesQuotationSDAO.GetSalesQuotes
			Dim totalCount As Integer = 1
			Dim orders As New List(Of OrderDTO)

			For Each dataItem In dataArgs.GetTheseCodes
				' Cancellation is checked before each code, so a cancelled run still returns the
				' quotes already fetched and sets WasCancelled.
				If (dataArgs.Token.IsCancellationRequested) Then
					dataArgs.WasCancelled = True

					Exit For
				End If

				Dim orderDTO = GetSalesQuote(CType(dataItem, String), dataArgs.HeaderOnly, asSalesOrders, dataArgs.UseConnector)
				orders.Add(orderDTO)
				totalCount += 1
			Next

			Return orders
		End Function

		Protected Overrides Function GetModuleType() As Sage.Accounting.SOP.SOPDocumentTypeEnum
			Return Sage.Accounting.SOP.SOPDocumentTypeEnum.SalesQuote
		End Function

	End Class
End Namespace
