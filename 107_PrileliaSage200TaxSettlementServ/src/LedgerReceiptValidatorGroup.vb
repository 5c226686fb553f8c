Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

''' <summary>
''' Packages CreditNoteValidator as a validator group of one, so the stage it defines creates and
''' saves the credit note.
''' </summary>
Public Class LedgerReceiptValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly CreditNoteValidator As IDTOValidator

    Public Sub New(creditNoteValidator As CreditNoteValidator)
        ' A null validator is rejected when the group is built.
        Ensure.IsNotNull(NameOf(creditNoteValidator), creditNoteValidator)
        Me.CreditNoteValidator = creditNoteValidator
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                    Me.CreditNoteValidator
                }
        End Get
    End Property
End Class
