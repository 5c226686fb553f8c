' Adapts the shared SOP excelerator base to sales quotations. The constructor takes the
' aggregate's business API as the quotation API. Download arguments are built as quotation
' arguments. Fixed strings give the progress message, program name, help pages and transaction
' description. The public download and print entry points hand straight off to the base's internal
' routines. KeyRangeName resolves the item code property path on first use.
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

    Public Class SalesQuotationExcelerator
        Inherits Finance.SOPExceleratorBase(Of QuotationDTO, QuotationItemDTO, QuotationBaseDTO)

        Private ReadOnly _proxy As ISalesQuotationAPI
        Public Sub New(serviceAggregate As Finance.IOrderExceleratorServiceAggregate)
            MyBase.New(serviceAggregate)
            ' CType throws InvalidCastException when the aggregate's API is not
            ' ISalesQuotationAPI, so a wrong aggregate fails at construction rather than at first
            ' call.
            _proxy = CType(serviceAggregate.BusinessAPI, ISalesQuotationAPI)
        End Sub

        Protected Function GetOrdersByDocumentNumbers(dataArgs As OrderDataServiceArgs) As IEnumerable(Of QuotationDTO)
            ' Cast is deferred, so an element that is not a QuotationDTO throws only when the
            ' result is enumerated.
            Return _proxy.GetQuotationsByDocumentNumbers(dataArgs).Cast(Of QuotationDTO)
        End Function


        ''' <summary>
        ''' The header flag passes through unchanged, so the same arguments type serves both header
        ''' and full downloads.
        ''' </summary>
        Protected Overrides Function CreateOrderDownloadDataArgs(documentNumbers As List(Of Object), header As Boolean) As OrderDataServiceArgs
            ' The quotation server reads quotations only through quotation arguments.
            Return New QuotationsDataServiceArgs(documentNumbers, header)
        End Function

        Protected Overrides ReadOnly Property SaveProgressMessageDescription As String
            Get
                Return "Saving Quotation..."
            End Get
        End Property

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200SalesQuotationExcelerator"
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpFileName As String
            Get
                Return "Sage200SalesOrder.html"
            End Get
        End Property

        Protected Overrides ReadOnly Property DeleteHelpPage As String
            Get
                ' Deleting shows the same help page as the main help.
                Return HelpFileName
            End Get
        End Property

        Protected Overrides ReadOnly Property TransactionTypeDesc As String
            Get
                Return "Quotation"
            End Get
        End Property

        Public Sub DownloadSalesOrder()
            ' Hands the base's OrderEntityBrowse to the shared download routine.
            InternalDownload(OrderEntityBrowse)
        End Sub

        Public Sub PrintSalesQuotation()
            ' The quotation layouts (SalesQuoteDocumentLayoutBrowse), the "SOPQuotation" default and
            ' the "SalesQuotationsQuotationsToPrint" pick list come with the module's item print.
            InternalPrintItems()
        End Sub

        ''' <summary>
        ''' Lowercase word for quotations, read through the protected property below.
        ''' </summary>
        Private _OrderReplacementString As String = "quotation"
        Protected ReadOnly Property OrderReplacementString As String
            Get
                Return _OrderReplacementString
            End Get
        End Property
        Private _keyRangeName As String
        Public ReadOnly Property KeyRangeName As String
            Get
                ' Resolved from the Code expression on first read and cached afterwards, so the
                ' path lookup runs once per instance.
                If _keyRangeName Is Nothing Then _
                    _keyRangeName = GetFullPropertyName(Of QuotationItemDTO)(Function(x) x.Code)
                Return _keyRangeName
            End Get
        End Property
    End Class
End Namespace
