Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Detail

    Public Class CreditDebitValidator
        Inherits JournalDetailValidator

        ''' <summary>
        ''' Value, Credit, Debit logic
        ''' For Debit and credit entries rather than single value entry amounts are entered as credit or debit and
        ''' the software sets the value to a signed amount: credits are subtracted, debits are added.
        ''' </summary>
        Protected Overrides Function InternalValidate(nljournalDetail As NLJournalDetailDTO) As Boolean

            With nljournalDetail
                ' Credit/debit entry applies only when neither TransactionValue nor LocalValue is
                ' set. For example, credit 100 and debit 30 give TransactionValue -70.
                If .TransactionValue Is Nothing AndAlso .LocalValue Is Nothing Then
                    .TransactionValue = 0
                    If .CreditValue IsNot Nothing Then
                        .TransactionValue = .TransactionValue - .CreditValue
                    End If
                    If .DebitValue IsNot Nothing Then
                        .TransactionValue = .TransactionValue + .DebitValue
                    End If

                    ' TransactionValue is already 0 when this fails.
                    If (.CreditValue Is Nothing And .DebitValue Is Nothing) Then
                        AddMessage("ValueNotCreditDebitGiven")
                        Return False
                    End If
                Else
                    ' A value given together with a credit or debit is rejected, not combined.
                    If (.CreditValue IsNot Nothing OrElse .DebitValue IsNot Nothing) Then
                        AddMessage("ValueCreditDebitAndValueGiven")
                        Return False
                    End If
                End If
            End With
            Return True
        End Function
    End Class

End Namespace
