Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.SalesOrder.Server
	''' <summary>
	''' Overrides a single member of the base group. A sales return is validated as the base group
	''' does, except that batch validation comes from the return batch validator group.
	''' </summary>
	Public Class SalesReturnValidatorGroup
		Inherits Finance.Server.Validation.SOP.SalesOrderValidatorGroupBase

        ''' <summary>
        ''' Cached after the first resolve. The key is the type name, the same key
        ''' SalesOrderReturnServerAPI.RegisterInstances registers.
        ''' </summary>
        Public Overrides ReadOnly Property SalesOrderBatchValidator As Finance.Server.Validation.SOP.SalesOrderBatchValidatorGroupBase
            Get
                If _salesOrderBatchValidator Is Nothing Then
                    _salesOrderBatchValidator = InstancesManager.Resolve(Of Returns.Validation.SalesReturnBatchValidatorGroup)(GetType(Returns.Validation.SalesReturnBatchValidatorGroup).Name)
                End If
                Return _salesOrderBatchValidator
            End Get
        End Property
        ''' <summary>
        ''' Declared with Dim, so it is private to this class. It stays Nothing until the first read
        ''' of SalesOrderBatchValidator.
        ''' </summary>
        Dim _salesOrderBatchValidator As Finance.Server.Validation.SOP.SalesOrderBatchValidatorGroupBase
	End Class
End Namespace
