Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

''' <summary>
''' Packages TaxSettlementAllocationValidator as a validator group of one, so the allocation
''' adjustment is created in its own stage, after the credit note exists.
''' </summary>
Public Class LedgerAllocationValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly TaxSettlementAllocationValidator As IDTOValidator

    Public Sub New(taxSettlementAllocationValidator As TaxSettlementAllocationValidator)
        ' A null validator is rejected when the group is built.
        Ensure.IsNotNull(NameOf(taxSettlementAllocationValidator), taxSettlementAllocationValidator)
        Me.TaxSettlementAllocationValidator = taxSettlementAllocationValidator
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                Me.TaxSettlementAllocationValidator
            }
        End Get
    End Property
End Class
