' Packages CreditNoteAmountAssignment as a validator group of one, so the credit total calculation
' runs as its own stage.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

Public Class CreditNoteAmountAssignmentGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly CreditNoteAmountAssignment As IDTOValidator

    Public Sub New(creditNoteAmountAssignment As CreditNoteAmountAssignment)
        ' A null validator is rejected when the group is built rather than when it runs.
        Ensure.IsNotNull(NameOf(creditNoteAmountAssignment), creditNoteAmountAssignment)
        Me.CreditNoteAmountAssignment = creditNoteAmountAssignment
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                Me.CreditNoteAmountAssignment
            }
        End Get
    End Property
End Class
