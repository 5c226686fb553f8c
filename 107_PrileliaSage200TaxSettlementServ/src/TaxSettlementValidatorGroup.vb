' Validates a tax settlement credit note DTO by running seven injected validator groups in a fixed
' order. Credit note amount assignment runs once over the whole DTO. Then, for each trader
' allocation, the receipt, allocation, debit-entries reset, per-detail, credit-entries reset and
' final allocation groups run in that order, with progress text reported for each trader and
' detail. Any failure makes the overall result False. With FastValidate set, a failure returns at
' once; otherwise a failed trader-level group skips the rest of that trader. The result is True
' only when every group that ran passed.
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.DTOValidators.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Server.Validation.DTOValidators.SalesLedger.CustomerRefund

Public Class TaxSettlementValidatorGroup
    Inherits S200DTOValidatorGroup

    Private _LedgerAllocationValidators As S200DTOValidatorGroup
    Private _LedgerAllocationFinalValidators As S200DTOValidatorGroup
    Private _LedgerReceiptValidators As S200DTOValidatorGroup
    Private _DebitEntriesResetValidators As S200DTOValidatorGroup
    Private _CreditEntriesResetValidators As S200DTOValidatorGroup
    Private _LedgerAllocationDetailsValidators As S200DTOValidatorGroup
    Private _CreditNoteAmountAssignmentGroup As S200DTOValidatorGroup

    ''' <summary>
    ''' All seven groups are required; the first one that is Nothing throws ArgumentNullException
    ''' carrying its parameter name.
    ''' </summary>
    Public Sub New(
ByVal ledgerAllocationValidators As LedgerAllocationValidatorGroup,
ByVal ledgerAllocationFinalValidators As LedgerAllocationFinalValidatorGroup,
ByVal ledgerReceiptValidators As LedgerReceiptValidatorGroup,
ByVal debitEntriesResetValidators As DebitEntriesResetValidatorGroup,
ByVal creditEntriesResetValidators As CreditEntriesResetValidatorGroup,
ByVal ledgerAllocationDetailsValidators As LedgerAllocationDetailsValidatorGroup,
ByVal creditNoteAmountAssignmentGroup As CreditNoteAmountAssignmentGroup
)
        If ledgerAllocationValidators Is Nothing Then
            Throw New ArgumentNullException("ledgerAllocationValidators")
        End If

        If ledgerAllocationFinalValidators Is Nothing Then
            Throw New ArgumentNullException("ledgerAllocationFinalValidators")
        End If

        If ledgerReceiptValidators Is Nothing Then
            Throw New ArgumentNullException("ledgerReceiptValidators")
        End If

        If debitEntriesResetValidators Is Nothing Then
            Throw New ArgumentNullException("debitEntriesResetValidators")
        End If

        If creditEntriesResetValidators Is Nothing Then
            Throw New ArgumentNullException("creditEntriesResetValidators")
        End If

        If ledgerAllocationDetailsValidators Is Nothing Then
            Throw New ArgumentNullException("ledgerAllocationDetailsValidators")
        End If

        If creditNoteAmountAssignmentGroup Is Nothing Then
            Throw New ArgumentNullException("creditNoteAmountAssignmentGroup")
        End If

        _LedgerAllocationValidators = ledgerAllocationValidators
        _LedgerAllocationFinalValidators = ledgerAllocationFinalValidators
        _LedgerReceiptValidators = ledgerReceiptValidators
        _DebitEntriesResetValidators = debitEntriesResetValidators
        _CreditEntriesResetValidators = creditEntriesResetValidators
        _LedgerAllocationDetailsValidators = ledgerAllocationDetailsValidators
        _CreditNoteAmountAssignmentGroup = creditNoteAmountAssignmentGroup
    End Sub

    Protected Overrides Function InternalValidate(ByVal validationContext As BusinessDTO) As Boolean
        Dim result As Boolean = True
        Dim processTraderAllocationResult As Boolean = True
        ' The cast assumes the context is a TaxSettlementCreditNoteBaseDTO; any other type throws.
        Dim factsDTO As TaxSettlementCreditNoteBaseDTO = CType(validationContext, TaxSettlementCreditNoteBaseDTO)

        ' Runs once before any trader. A failure here returns False even when FastValidate is off.
        processTraderAllocationResult = _CreditNoteAmountAssignmentGroup.Validate(factsDTO)
        If processTraderAllocationResult = False Then
            Return False
        End If

        ' A 1-based position paired with the total count, so the second of five traders reports
        ' "Validating reference R1 (2/5)".
        Dim traderAllocationCount As Integer = 1
        Dim traderIndex As Integer = factsDTO.TraderAllocationList.Count
        For Each traderDTO As TaxSettlementAccountDTO In factsDTO.TraderAllocationList

            Dim traderAllocationProgressMessage As String = String.Format("Validating reference {0} ({1}/{2})", traderDTO.Reference, traderAllocationCount, traderIndex)
            SetProgress(traderAllocationProgressMessage)
            traderAllocationCount += 1

            ' Execute Trader DTO allocation validations
            processTraderAllocationResult = _LedgerReceiptValidators.Validate(traderDTO)
            If processTraderAllocationResult = False Then
                result = False
                If FastValidate Then
                    Return result
                Else
                    ' Skips the remaining groups for this trader only; the next trader is still
                    ' validated.
                    Continue For
                End If
            End If

            processTraderAllocationResult = _LedgerAllocationValidators.Validate(traderDTO)
            If processTraderAllocationResult = False Then
                result = False
                If FastValidate Then
                    Return result
                Else
                    Continue For
                End If
            End If

            processTraderAllocationResult = _DebitEntriesResetValidators.Validate(traderDTO)
            If processTraderAllocationResult = False Then
                result = False
                If FastValidate Then
                    Return result
                Else
                    Continue For
                End If
            End If

            Dim traderDetailCount As Integer = traderDTO.AllocationDetails.Count
            Dim traderDetalAllocationCount As Integer = 1
            For Each detailDTO In traderDTO.AllocationDetails
                ' Appends the detail position, so progress reads like "... (2/5). Validating
                ' detail 3/4".
                SetProgress(traderAllocationProgressMessage + String.Format(". Validating detail {0}/{1}", traderDetalAllocationCount, traderDetailCount))
                traderDetalAllocationCount += 1


                processTraderAllocationResult = _LedgerAllocationDetailsValidators.Validate(detailDTO)
                If processTraderAllocationResult = False Then
                    result = False
                    If FastValidate Then
                        Return result
                    Else
                        ' This continues the inner detail loop only. The remaining details are
                        ' still validated, and the credit-entries reset and final groups still run
                        ' for this trader.
                        Continue For
                    End If
                End If
            Next

            ' Runs after every detail has been checked, whether or not a detail failed.
            processTraderAllocationResult = _CreditEntriesResetValidators.Validate(traderDTO)
            If processTraderAllocationResult = False Then
                result = False
                If FastValidate Then
                    Return result
                Else
                    Continue For
                End If
            End If

            ' This is the last group for the trader, so a failure without FastValidate simply
            ' moves on to the next trader.
            processTraderAllocationResult = _LedgerAllocationFinalValidators.Validate(traderDTO)
            If processTraderAllocationResult = False Then
                result = False
                If FastValidate Then
                    Return result
                End If
            End If
        Next


        ' True only when the amount assignment and every per-trader group that ran succeeded.
        Return result
    End Function

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            ' Returns Nothing; the seven groups held in the fields are called directly by
            ' InternalValidate.
            Return Nothing
        End Get
    End Property
End Class
