' Batch validator group for sales returns that swaps the base sales order validator for a
' SalesReturnValidator. The SalesReturnValidator is resolved lazily from InstancesManager by its
' type name, unless one has been assigned through the setter.
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.SalesOrder.Server.Returns.Validation
	Public Class SalesReturnBatchValidatorGroup
		Inherits Finance.Server.Validation.SOP.SalesOrderBatchValidatorGroupBase

        Dim _salesOrderValidator As API.Common.Validation.IDTOValidator
        Public Overrides Property SalesOrderValidator As API.Common.Validation.IDTOValidator
            Get
                If _salesOrderValidator Is Nothing Then
                    _salesOrderValidator = InstancesManager.Resolve(Of SalesReturnValidator)(GetType(SalesReturnValidator).Name)
                End If
                Return _salesOrderValidator
            End Get
            Set(value As API.Common.Validation.IDTOValidator)
                _salesOrderValidator = value
            End Set
        End Property
	End Class
End Namespace
