Imports System.Windows.Markup
Imports System.Windows.Controls
Imports Prilelia.Excelerator.Sage200.Finance.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.Excelerator.Sage200.SalesOrder.Prilelia.Excelerator.Sage200.SalesOrder.Controls
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing

Namespace Prilelia.Excelerator.Sage200.SalesOrder
    ''' <summary>
    ''' Specialises the SOP sheet base for sales returns, with ReturnDTO headers, ReturnItemDTO
    ''' lines and ReturnBaseDTO as the shared type; the overrides below give the base its
    ''' return-specific names, messages, help pages and download arguments.
    ''' </summary>
    Public Class SalesReturnsExcelerator
        Inherits Finance.SOPExceleratorBase(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.ReturnItemDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.ReturnBaseDTO)

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200SalesReturnsExcelerator"
            End Get
        End Property

        ''' <summary>
        ''' Nothing means the key range name has not been built yet; KeyRangeName fills it on the
        ''' first read.
        ''' </summary>
        Dim _keyRangeName As String
        Public ReadOnly Property KeyRangeName As String
            Get
                If _keyRangeName Is Nothing Then
                    ' Built on the first read and reused on every later read: the line code, as for
                    ' the other SOP sheets.
                    _keyRangeName = GetFullPropertyName(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO)(Function(x) x.Code)
                End If
                Return _keyRangeName
            End Get
        End Property

        ''' <summary>
        ''' After construction this holds the same instance as _proxy. Replacing it later through
        ''' the setter leaves _proxy unchanged, so GetOrdersByDocumentNumbers keeps using the API
        ''' taken from the service aggregate.
        ''' </summary>
        Private _SalesReturnsAPI As ISalesReturnsAPI
        Public Property SalesReturnsAPI As ISalesReturnsAPI
            Get
                Return _SalesReturnsAPI
            End Get
            Set(value As ISalesReturnsAPI)
                _SalesReturnsAPI = value
            End Set
        End Property

        Public Sub DownloadSalesOrder()

            ' The sales orders picked in the browse come back as returns through
            ' SalesReturnsAPI.GetSalesOrderAsReturnsByDocumentNumbers (the bindings build the browse
            ' on it).
            InternalDownload(_salesOrderBrowse)

        End Sub

        ''' <summary>
        ''' Reads through _proxy rather than SalesReturnsAPI, so it always uses the API given to the
        ''' constructor.
        ''' </summary>
        Protected Function GetOrdersByDocumentNumbers(dataArgs As Browse.OrderDataServiceArgs) As IEnumerable(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO)
            ' Cast is deferred and throws InvalidCastException when an item that is not a
            ' ReturnDTO is read.
            Return _proxy.GetReturnsByDocumentNumbers(dataArgs).Cast(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO)()
        End Function

        ''' <summary>
        ''' Builds a ReturnsDataServiceArgs from the same document numbers and header flag, so the
        ''' base's order download gets return-specific arguments.
        ''' </summary>
        Protected Overrides Function CreateOrderDownloadDataArgs(documentNumbers As List(Of Object), header As Boolean) As Browse.OrderDataServiceArgs
            Return New Browse.ReturnsDataServiceArgs(documentNumbers, header)
        End Function


        ''' <summary>
        ''' Fixed at "return"; nothing in this class assigns it again.
        ''' </summary>
        Private _OrderReplacementString As String = "return"
        Protected ReadOnly Property OrderReplacementString As String
            Get
                Return _OrderReplacementString
            End Get
        End Property

        Dim _proxy As ISalesReturnsAPI
        Private ReadOnly _salesOrderBrowse As Global.Prilelia.Excelerator.Sage200.Types.Interfaces.IOrder
        ''' <summary>
        ''' The service aggregate's BusinessAPI must implement ISalesReturnsAPI. If it does not,
        ''' CType throws InvalidCastException and construction fails. A Nothing BusinessAPI passes
        ''' the cast and leaves both _proxy and SalesReturnsAPI as Nothing.
        ''' </summary>
        Public Sub New(serviceAggregate As Finance.IOrderExceleratorServiceAggregate, salesOrderBrowse As Global.Prilelia.Excelerator.Sage200.Types.Interfaces.IOrder)
            MyBase.New(serviceAggregate)
            Me._proxy = CType(serviceAggregate.BusinessAPI, ISalesReturnsAPI)
            Me.SalesReturnsAPI = Me._proxy
            ' Kept read-only for DownloadSalesOrder, which hands this browse to InternalDownload.
            _salesOrderBrowse = salesOrderBrowse
        End Sub

        ''' <summary>
        ''' Text shown while a return is being saved.
        ''' </summary>
        Protected Overrides ReadOnly Property SaveProgressMessageDescription As String
            Get
                Return "Saving Return..."
            End Get
        End Property

        Public Sub PrintSalesReturns()
            ' The return layouts (SalesReturnDocumentLayoutBrowse) and the "SalesReturnsToPrint" pick
            ' list come with the module's item print.
            InternalPrintItems()
        End Sub

        Protected Overrides ReadOnly Property HelpFileName As String
            Get
                Return "Sage200SalesOrder.html"
            End Get
        End Property

        Protected Overrides ReadOnly Property DeleteHelpPage As String
            Get
                ' Points deletion help at the same page as the main help, so changing HelpFileName
                ' changes both.
                Return HelpFileName
            End Get
        End Property

        ''' <summary>
        ''' "Return" is the transaction type description the base uses for this sheet.
        ''' </summary>
        Protected Overrides ReadOnly Property TransactionTypeDesc As String
            Get
                Return "Return"
            End Get
        End Property

    End Class

End Namespace
