' Groups of DTO validators, each holding a single validator that the base DTOValidatorGroup reads
' through the overridden Validators list. Each validator is resolved by type and registration name
' from InstancesManager on first read, unless a caller set one beforehand. The list is built once,
' so it keeps whichever validator was current at that first read.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Finance.Server.Validation.Detail
Imports Prilelia.Sage200.Finance.Server.Validation.Order

Namespace Prilelia.Sage200.Finance.Server
  Public Class PurchaseOrderFinalValidatorGroup
    Inherits DTOValidatorGroup

    ''' <summary>
    ''' Stays Nothing until the getter resolves it or a caller assigns a replacement.
    ''' </summary>
    Private _purchaseOrderConfirmValidator As IDTOValidator

    Private _validators As List(Of IDTOValidator)

    Public Property PurchaseOrderConfirmValidator As IDTOValidator
      Get
        If _purchaseOrderConfirmValidator Is Nothing Then
          _purchaseOrderConfirmValidator = InstancesManager.Resolve(Of PurchaseOrderConfirmValidator)("PurchaseOrderConfirmValidator")
        End If
        Return _purchaseOrderConfirmValidator
      End Get
      Set(value As IDTOValidator)
        _purchaseOrderConfirmValidator = value
      End Set
    End Property

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
      Get
        If _validators Is Nothing Then
          ' Built only once, so assigning PurchaseOrderConfirmValidator after this point changes
          ' the property but not the list already handed to the base group.
          _validators = New List(Of IDTOValidator) From {
            PurchaseOrderConfirmValidator
          }
        End If
        Return _validators
      End Get
    End Property

  End Class

  Public Class RequiredDetailValidatorGroup
    Inherits DTOValidatorGroup

    Private _detailRequiredValidator As IDTOValidator

    Private _validators As List(Of IDTOValidator)

    ''' <summary>
    ''' Despite its name, this returns the validator resolved as DetailRequiredValidator, and a
    ''' value set here replaces it.
    ''' </summary>
    Public Property DetailLineMappingValidator As IDTOValidator
      Get
        If _detailRequiredValidator Is Nothing Then
          _detailRequiredValidator = InstancesManager.Resolve(Of DetailRequiredValidator)("DetailRequiredValidator")
        End If
        Return _detailRequiredValidator
      End Get
      Set(value As IDTOValidator)
        _detailRequiredValidator = value
      End Set
    End Property

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
      Get
        If _validators Is Nothing Then
          _validators = New List(Of IDTOValidator) From {
            DetailLineMappingValidator
          }
        End If
        Return _validators
      End Get
    End Property
  End Class

End Namespace
