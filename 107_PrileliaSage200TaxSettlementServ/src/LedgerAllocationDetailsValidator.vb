Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation

Public Class LedgerAllocationDetailsValidator
    Inherits DTOValidatorBase(Of TaxSettlementCreditNoteBaseDTO)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Always returns True and adds no message.
    ''' </summary>
    Protected Overrides Function InternalValidate(objectToValidate As TaxSettlementCreditNoteBaseDTO) As Boolean
        Return True
    End Function
End Class
