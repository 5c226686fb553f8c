' Packages CreditEntriesReset as a validator group of one, so the credit-entry reset runs as a
' separate stage from the debit-entry reset group.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results
Imports Sage.Accounting.SystemManager
Imports Sage.Common.DataAccess
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.Common
Imports Sage.Common.Syntax
Imports Sage.ObjectStore

Public Class CreditEntriesResetValidatorGroup
    Inherits S200DTOValidatorGroup

    Private ReadOnly CreditEntryReset As IDTOValidator

    Public Sub New(creditEntryReset As CreditEntriesReset)
        ' The guard runs before the assignment, so a null validator is rejected when the group is
        ' built.
        Ensure.IsNotNull(NameOf(creditEntryReset), creditEntryReset)
        Me.CreditEntryReset = creditEntryReset
    End Sub

    Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
        Get
            ' A fresh list is built on each read, and it holds only the credit reset validator.
            Return New List(Of IDTOValidator) From {
                Me.CreditEntryReset
            }
        End Get
    End Property

End Class
