' Packages TaxSettlementFinalAllocation as a validator group of one, so that step runs as its own
' stage through the S200DTOValidatorGroup base.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

Public Class LedgerAllocationFinalValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly TaxSettlementFinalAllocation As IDTOValidator

    Public Sub New(taxSettlementFinalAllocation As TaxSettlementFinalAllocation)
        ' A null validator is rejected when the group is built.
        Ensure.IsNotNull(NameOf(taxSettlementFinalAllocation), taxSettlementFinalAllocation)
        Me.TaxSettlementFinalAllocation = taxSettlementFinalAllocation
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                Me.TaxSettlementFinalAllocation
            }
        End Get
    End Property
End Class
