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
    Public Class SalesReturnsExcelerator
        Inherits Excelerator(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.ReturnItemDTO, Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.ReturnBaseDTO)

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200SalesReturnsExcelerator"
            End Get
        End Property

        Dim _keyRangeName As String
        Public Overrides ReadOnly Property KeyRangeName As String
            Get
                If _keyRangeName Is Nothing Then
                    ' Built on the first read and reused on every later read.
                    _keyRangeName = GetFullPropertyName(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO)(Function(x) x.AdditionalCharge.Code)
                End If
                Return _keyRangeName
            End Get
        End Property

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

            ' SalesReturnsAPI is separate from the constructor's proxy and is never filled from
            ' it, so it must be set before this runs; AddressOf reads it when the delegate is
            ' built.
            InternalDownloadSalesOrder(AddressOf SalesReturnsAPI.GetSalesOrderAsReturnsByDocumentNumbers)

        End Sub

        Protected Overrides Function GetOrdersByDocumentNumbers(dataArgs As Browse.OrderDataServiceArgs) As IEnumerable(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO)
            ' Cast is deferred and throws InvalidCastException when an item that is not a
            ' ReturnDTO is read.
            Return _proxy.GetReturnsByDocumentNumbers(dataArgs).Cast(Of Global.Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.ReturnDTO)()
        End Function

        Protected Overrides Function CreateDataArgs(documentNumber As String, Optional header As Boolean = False) As Browse.OrderDataServiceArgs
            ' The single document number becomes a one-item list for the lookup.
            Return New Browse.ReturnsDataServiceArgs(New List(Of Object) From {documentNumber}, header)
        End Function


        Private _OrderReplacementString As String = "return"
        Protected Overrides ReadOnly Property OrderReplacementString As String
            Get
                Return _OrderReplacementString
            End Get
        End Property

        Dim _proxy As ISalesReturnsAPI
        Public Sub New(proxy As ISalesReturnsAPI)
            MyBase.New(proxy)
            Me._proxy = proxy
            ' Set after MyBase.New, so the base constructor runs with the default document type.
            Me.DocumentType = Browse.SalesOrderTypeEnum.Returns
        End Sub

        Protected Overrides ReadOnly Property SaveProgressMessageDescription As String
            Get
                Return "Saving Return..."
            End Get
        End Property

        Public Sub PrintSalesReturns()
            ' The layout browse type parameter picks the layouts offered for printing.
            InternalOrderPrint(Of SalesReturnDocumentLayoutBrowse)("SalesReturnsToPrint", "Return", "SOPQuotation")
        End Sub

    End Class

End Namespace
