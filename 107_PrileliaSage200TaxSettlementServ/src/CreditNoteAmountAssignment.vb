' Recalculates the credit each trader allocation needs, and the total for all traders, from the
' positive detail amounts the caller supplied. Each positive amount is rounded to two places and
' added up per trader into AllocateThisTime. The trader totals are then added to
' RequiredCreditAmount, which is reset to zero first. A negative amount adds a message and makes
' the result False, but the totals are still written.
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results
Imports Sage.Common.Logging
Imports Sage.Common.Syntax
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Server.Types.Extensions
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Sage.Accounting.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.SalesLedger

Public Class CreditNoteAmountAssignment
    Inherits DTOValidatorBase(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote.TaxSettlementCreditNoteBaseDTO)

    Protected Overrides Function InternalValidate(ByVal objectToValidate As Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote.TaxSettlementCreditNoteBaseDTO) As Boolean
        ' The incoming total is saved as the message parameter before it is overwritten, so a
        ' message shows the value the caller sent.
        MessageParameters = New List(Of String)({objectToValidate.RequiredCreditAmount.ToString()})
        objectToValidate.RequiredCreditAmount = 0.0

        Dim result As Boolean = True

        ' Calculate the stuff the user has selected

        For Each traderAllocationDTO In objectToValidate.TraderAllocationList

            Dim value As Double = 0.0

            ' Cleared first so that a trader with no usable details ends with 0.
            traderAllocationDTO.AllocateThisTime = 0.0

            For Each taxSettlementDetails In traderAllocationDTO.TaxDiscountDetailsList
                If taxSettlementDetails.AllocateAmount.HasValue() Then
                    ' Zero amounts are skipped without a message, and a missing amount is skipped
                    ' too.
                    If taxSettlementDetails.AllocateAmount.Value <> 0 Then
                        If taxSettlementDetails.AllocateAmount.Value > 0 Then
                            value += Sage.Common.Helper.NumberHelper.Round(taxSettlementDetails.AllocateAmount.Value, 2)
                        Else
                            ' Each negative detail adds its own message, so the same message can
                            ' appear more than once.
                            AddMessage("NagativeCreditAllocationNotAllowed")
                            result = False
                        End If
                    End If
                End If
            Next

            traderAllocationDTO.AllocateThisTime = Sage.Common.Helper.NumberHelper.Round(value, 2)

            ' Example: details of 10.004 and 5.006 round to 10.00 and 5.01, which gives 15.01 for
            ' this trader and adds 15.01 to the overall total.
            objectToValidate.RequiredCreditAmount += Sage.Common.Helper.NumberHelper.Round(value, 2)
        Next

        Return result
    End Function

End Class
