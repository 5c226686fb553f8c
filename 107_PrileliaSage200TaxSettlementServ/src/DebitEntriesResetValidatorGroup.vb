' Packages DebitEntriesReset as a validator group of one, so clearing debit entries runs as a
' separate stage from clearing credit entries.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results

Public Class DebitEntriesResetValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly DebitEntriesReset As IDTOValidator

    Public Sub New(debitEntriesReset As DebitEntriesReset)
        ' A null validator is rejected when the group is built.
        Ensure.IsNotNull(NameOf(debitEntriesReset), debitEntriesReset)
        Me.DebitEntriesReset = debitEntriesReset
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {
                Me.DebitEntriesReset
            }
        End Get
    End Property


End Class
