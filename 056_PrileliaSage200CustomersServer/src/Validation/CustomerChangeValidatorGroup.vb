' Validator group that gives its DTOValidatorGroup base a single customer-change validator. That
' validator is resolved lazily from InstancesManager under the key that the customers server API
' registers.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation

Namespace Prilelia.Sage200.Customers.Server.Validation

#Region "Class CustomerChangeValidatorGroup"

    Public Class CustomerChangeValidatorGroup
        Inherits DTOValidatorGroup

#Region "Fields"

        Private _customerChangeValidator As IDTOValidator

        Private _validators As List(Of IDTOValidator)

#End Region

#Region "Properties"

        Public Property CustomerChangeValidator() As IDTOValidator
            Get
                ' Resolved on the first read using the key "CustomerChangeValidator", which must
                ' already be registered.
                If _customerChangeValidator Is Nothing Then
                    _customerChangeValidator = InstancesManager.Resolve(Of CustomerChangeValidator)("CustomerChangeValidator")
                End If

                Return _customerChangeValidator
            End Get
            Set(value As IDTOValidator)
            End Set
        End Property

        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                If _validators Is Nothing Then
                    ' The list is built once and cached, holding only the resolved change
                    ' validator.
                    _validators = New List(Of IDTOValidator) From {CustomerChangeValidator}
                End If
                Return _validators
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
