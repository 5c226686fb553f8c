' Supplies the DTOValidatorGroup base with a fixed set of five validators by overriding its
' Validators list. Each validator is fetched by name from InstancesManager the first time its
' property is read, then cached in a private field. Later reads on the same group object reuse
' that instance. Every read of Validators builds a fresh list in a set order, pulling each
' validator through its lazy property.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports System.Runtime.Serialization


Namespace Validators
    Public Class OrderPaymentAllocationValidatorGroup
        Inherits DTOValidatorGroup


        ''' <summary>
        ''' Cache fields stay empty until the matching property is first read; after that, the
        ''' resolved validator is reused for the lifetime of this group.
        ''' </summary>
        Private _requiredValidator As IDTOValidator
        Private _externalIDValidator As IDTOValidator
        Private _PaymentMethodValidator As IDTOValidator
        Private _allocateToOrderValidators As IDTOValidator
        Private _allocateToInvoiceValidators As IDTOValidator

        ''' <summary>
        ''' The constructor does no work, since every validator is resolved on demand.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Keeps the cached validator out of data-contract serialization. The field is filled on
        ''' first read; if Resolve yields Nothing, the next read tries again.
        ''' </summary>
        <IgnoreDataMember>
        Protected ReadOnly Property RequiredValidator() As IDTOValidator
            Get
                If _requiredValidator Is Nothing Then
                    _requiredValidator = InstancesManager.Resolve(Of RequiredValidator)("RequiredValidator")
                End If
                Return _requiredValidator
            End Get
        End Property

        <IgnoreDataMember>
        Protected ReadOnly Property ExternalIDValidator() As IDTOValidator
            Get
                If _externalIDValidator Is Nothing Then
                    _externalIDValidator = InstancesManager.Resolve(Of ExternalIDValidator)("ExternalIDValidator")
                End If
                Return _externalIDValidator
            End Get
        End Property

        <IgnoreDataMember>
        Protected ReadOnly Property PaymentMethodValidator() As IDTOValidator
            Get
                If _PaymentMethodValidator Is Nothing Then
                    _PaymentMethodValidator = InstancesManager.Resolve(Of PaymentMethodValidator)("PaymentMethodValidator")
                End If
                Return _PaymentMethodValidator
            End Get
        End Property

        <IgnoreDataMember>
        Protected ReadOnly Property AllocateToOrderValidator() As IDTOValidator
            Get
                If _allocateToOrderValidators Is Nothing Then
                    _allocateToOrderValidators = InstancesManager.Resolve(Of AllocateToOrderValidator)("AllocateToOrderValidator")
                End If
                Return _allocateToOrderValidators
            End Get
        End Property

        <IgnoreDataMember>
        Protected ReadOnly Property AllocateToInvoiceValidator() As IDTOValidator
            Get
                If _allocateToInvoiceValidators Is Nothing Then
                    _allocateToInvoiceValidators = InstancesManager.Resolve(Of AllocateToInvoiceValidator)("AllocateToInvoiceValidator")
                End If
                Return _allocateToInvoiceValidators
            End Get
        End Property

        ''' <summary>
        ''' Order is external ID, required, payment method, invoice allocation, then order
        ''' allocation. A new list is built on every call, so changes made to a returned list do not
        ''' persist.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                Return {ExternalIDValidator, RequiredValidator, PaymentMethodValidator, AllocateToInvoiceValidator, AllocateToOrderValidator}.ToList
            End Get
        End Property
    End Class
End Namespace
