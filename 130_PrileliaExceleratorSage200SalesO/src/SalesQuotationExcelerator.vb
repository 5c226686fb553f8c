Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    ''' <summary>
    ''' Loads, saves and prints sales quotations, reusing the shared sales order workflow with
    ''' quotation types.
    ''' </summary>
    Public Class SalesQuotationExcelerator
        Inherits Finance.SOP.Excelerator(Of QuotationDTO, QuotationItemDTO, QuotationBaseDTO)

        Private ReadOnly _proxy As ISalesQuotationAPI
        Public Sub New(proxy As ISalesQuotationAPI)
            MyBase.New(proxy)
            ' The proxy is kept with its quotation-specific type so that
            ' GetQuotationsByDocumentNumbers can be called.
            _proxy = proxy
            DocumentType = SalesOrderTypeEnum.Quotation
        End Sub

        Protected Overrides Function GetOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As IEnumerable(Of QuotationDTO)
            ' Cast is lazy, so an element that is not a QuotationDTO only fails when the result is
            ' enumerated.
            Return _proxy.GetQuotationsByDocumentNumbers(dataArgs).Cast(Of QuotationDTO)
        End Function


        Protected Overrides Function CreateDataArgs(documentNumber As String, Optional header As Boolean = False) As OrderDataServiceArgs
            ' A single document number is wrapped in a one-item list. The header argument defaults
            ' to False.
            Return New QuotationsDataServiceArgs(New List(Of Object) From {documentNumber}, header)
        End Function

        Protected Overrides ReadOnly Property SaveProgressMessageDescription As String
            Get
                Return "Saving Quotation..."
            End Get
        End Property

        Public Sub PrintSalesQuotation()
            InternalOrderPrint(Of SalesQuoteDocumentLayoutBrowse)("SalesQuotationsQuotationsToPrint", "Quotation", "SOPQuotation")
        End Sub

        Private _OrderReplacementString As String = "quotation"
        Protected Overrides ReadOnly Property OrderReplacementString As String
            Get
                Return _OrderReplacementString
            End Get
        End Property
        Private _keyRangeName As String
        Public Overrides ReadOnly Property KeyRangeName As String
            Get
                ' The name is built on the first read from the Code property path of
                ' QuotationItemDTO, then cached.
                If _keyRangeName Is Nothing Then _
                    _keyRangeName = GetFullPropertyName(Of QuotationItemDTO)(Function(x) x.Code)
                Return _keyRangeName
            End Get
        End Property
    End Class
End Namespace
