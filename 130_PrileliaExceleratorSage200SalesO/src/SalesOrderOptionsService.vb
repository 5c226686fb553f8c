Imports Prilelia.Excelerator.Sage200.Finance

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    ''' <summary>
    ''' The order options of a sales order, quotation or return sheet, kept under the module's
    ''' own name.
    ''' </summary>
    Public Class SalesOrderOptionsService
        Inherits OrdersOptionsServiceBase

        Private ReadOnly _applicationName As String
        Private ReadOnly _orderReplacementString As String

        Public Sub New(applicationName As String, orderReplacementString As String)
            _applicationName = applicationName
            _orderReplacementString = orderReplacementString
        End Sub

        Protected Overrides ReadOnly Property ApplicationName As String
            Get
                Return _applicationName
            End Get
        End Property

        Protected Overrides ReadOnly Property OrderReplacementString As String
            Get
                Return _orderReplacementString
            End Get
        End Property
    End Class

End Namespace
