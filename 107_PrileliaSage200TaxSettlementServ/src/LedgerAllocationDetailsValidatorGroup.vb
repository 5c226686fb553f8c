' Packages LedgerAllocationDetailsValidator as a validator group of one, so the per-detail
' allocation step runs on its own, apart from the step that creates the allocation.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

Public Class LedgerAllocationDetailsValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly LedgerAllocationDetailValidator As IDTOValidator

    Public Sub New(ledgerAllocationDetailValidator As LedgerAllocationDetailsValidator)
        ' A null validator is rejected when the group is built, not when it runs.
        Ensure.IsNotNull(NameOf(ledgerAllocationDetailValidator), ledgerAllocationDetailValidator)
        Me.LedgerAllocationDetailValidator = ledgerAllocationDetailValidator
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            ' A fresh list is built on each read, and it holds only the detail validator.
            Return New List(Of IDTOValidator) From {
                LedgerAllocationDetailValidator
            }
        End Get
    End Property
End Class
