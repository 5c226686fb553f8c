' Defines the batch-level validator group for sales orders. An abstract base has a Validators list
' that holds only the SalesOrderValidator a subclass supplies, and a concrete subclass resolves
' that validator from InstancesManager. The list is built on its first read and then kept, so the
' validator in place at that moment is the one the group uses.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types.Interfaces
Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class SalesOrderBatchValidatorGroup
        Inherits SalesOrderBatchValidatorGroupBase

        Private _salesOrderValidator As IDTOValidator
        ''' <summary>
        ''' Resolves SalesOrderValidatorBase(Of SalesOrderDTOBase) under the key
        ''' "SalesOrderValidator" on first read. The setter can substitute another validator, but
        ''' this only takes effect if it happens before Validators is first read.
        ''' </summary>
        Public Overrides Property SalesOrderValidator() As IDTOValidator
            Get
                If _salesOrderValidator Is Nothing Then
                    _salesOrderValidator = InstancesManager.Resolve(Of SalesOrderValidatorBase(Of SalesOrderDTOBase))("SalesOrderValidator")
                End If
                Return _salesOrderValidator
            End Get
            Set(value As IDTOValidator)
                _salesOrderValidator = value
            End Set
        End Property
    End Class

    Public MustInherit Class SalesOrderBatchValidatorGroupBase
        Inherits Prilelia.Sage200.Server.Validation.DTOValidatorGroup
        Implements IReset

        Private _defaultWarehouseValidator As IDTOValidator
        ''' <summary>
        ''' Resolved under the key "DefaultWarehouseValidator" on first read and then cached. It is
        ''' not part of the Validators list.
        ''' </summary>
        Public ReadOnly Property DefaultWarehouseValidator() As IDTOValidator
            Get
                If _defaultWarehouseValidator Is Nothing Then
                    _defaultWarehouseValidator = InstancesManager.Resolve(Of DefaultWarehouseValidator)("DefaultWarehouseValidator")
                End If
                Return _defaultWarehouseValidator
            End Get
        End Property
        Private _validators As List(Of IDTOValidator)
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                If _validators Is Nothing Then
                    _validators = New List(Of IDTOValidator)(
                    {Me.SalesOrderValidator}
                    )
                End If
                Return _validators

            End Get
        End Property
        Public MustOverride Property SalesOrderValidator() As IDTOValidator
        Public Sub Reset() Implements IReset.Reset
        End Sub
    End Class
End Namespace
