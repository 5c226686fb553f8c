' Starts a sales allocation adjustment for the customer on the credit note that
' CreditNoteValidator saved. The adjustment is stored on the DTO as SageAllocationObject for the
' later reset and detail steps. With no credit note on the DTO, it returns True and changes
' nothing.
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger

Public Class TaxSettlementAllocationValidator
    Inherits DTOValidatorBase(Of TaxSettlementAccountDTO)

    Public Sub New()
    End Sub

    Protected Overrides Function InternalValidate(objectToValidate As TaxSettlementAccountDTO) As Boolean
        MessageParameters = New List(Of String)({objectToValidate.Account})

        If objectToValidate.SageObject Is Nothing Then
            Return True
        End If

        ' This check runs after the credit note check, so a DTO with no credit note passes even
        ' when its account is blank.
        If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
            AddMessage("AccountReferenceRequired")
            Return False
        End If

        Dim allocation As TradingAllocationAdjustment = SalesAllocationAdjustmentFactory.Factory.CreateNew()
        ' The trader comes from the credit note's customer, not from a new lookup, so the
        ' adjustment always matches the note. The cast requires SageObject to be a
        ' SalesCreditNoteInstrument.
        allocation.Trader = CType(objectToValidate.SageObject, SalesCreditNoteInstrument).Customer

        objectToValidate.SageAllocationObject = allocation

        Return True
    End Function

End Class
