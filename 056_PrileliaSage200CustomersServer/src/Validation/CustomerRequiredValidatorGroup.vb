Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Finance.Server.Validation.Trader

Namespace Prilelia.Sage200.Customers.Server.Validation

#Region "Class CustomerRequiredValidatorGroup"

    ''' <summary>
    ''' Narrows the required-validator group to a single customer-specific validator, resolved once
    ''' and reused for both the RequiredValidator property and the validator list.
    ''' </summary>
    Public Class CustomerRequiredValidatorGroup
        Inherits RequiredValidatorGroup

#Region "Fields"

        ''' <summary>
        ''' Held as the concrete CustomerRequiredValidator type and returned through the
        ''' IDTOValidator property, which widens it on return.
        ''' </summary>
        Private _customerRequiredValidator As CustomerRequiredValidator

        Private _validators As List(Of IDTOValidator)

#End Region

#Region "Properties"

        ''' <summary>
        ''' The setter discards any value, and the getter always returns the instance resolved from
        ''' "CustomerRequiredValidator".
        ''' </summary>
        Public Overrides Property RequiredValidator() As IDTOValidator
            Get
                ' A Nothing result leaves the field empty, so the next read resolves again.
                If _customerRequiredValidator Is Nothing Then
                    _customerRequiredValidator = InstancesManager.Resolve(Of CustomerRequiredValidator)("CustomerRequiredValidator")
                End If

                Return _customerRequiredValidator
            End Get
            Set(value As IDTOValidator)
            End Set
        End Property

        ''' <summary>
        ''' Replaces the base list entirely instead of extending it, so no base validators are run
        ''' unless the base reaches them in some other way.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                If _validators Is Nothing Then
                    ' The list is built once and holds only the required validator.
                    _validators = New List(Of IDTOValidator) From {RequiredValidator}
                End If
                Return _validators
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
