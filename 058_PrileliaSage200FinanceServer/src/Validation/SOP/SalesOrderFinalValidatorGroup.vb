' Groups the final checks for a sales order and holds only the confirm validator. That validator
' is resolved lazily by name and can be swapped through the property setter.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class SalesOrderFinalValidatorGroup
        Inherits Global.Prilelia.Sage200.Server.Validation.DTOValidatorGroup
        Implements IReset

#Region "Properties"
        Private _salesOrderConfirmValidator As API.Common.Validation.IDTOValidator
        Public Property SalesOrderConfirmValidator As API.Common.Validation.IDTOValidator
            Get
                If _salesOrderConfirmValidator Is Nothing Then
                    _salesOrderConfirmValidator = InstancesManager.Resolve(Of SalesOrderConfirmValidator)("SalesOrderConfirmValidator")
                End If
                Return _salesOrderConfirmValidator
            End Get
            Set(value As API.Common.Validation.IDTOValidator)
                _salesOrderConfirmValidator = value
            End Set
        End Property
#End Region

        Private _validators As List(Of API.Common.Validation.IDTOValidator)
        Protected Overrides ReadOnly Property Validators As List(Of API.Common.Validation.IDTOValidator)
            Get

                ' The list is built once, on first access, so a validator assigned through
                ' SalesOrderConfirmValidator after that point is not picked up.
                If _validators Is Nothing Then
                    _validators = New List(Of API.Common.Validation.IDTOValidator)
                    _validators.Add(SalesOrderConfirmValidator)
                End If
                Return _validators
            End Get
        End Property

        ''' <summary>
        ''' Clears nothing; the cached validator and list are kept across resets.
        ''' </summary>
        Public Sub Reset() Implements IReset.Reset
        End Sub
    End Class
End Namespace
