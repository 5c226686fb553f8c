' Validates a cash book batch's bank. A blank bank code is defaulted from configuration, the bank
' record is loaded, and its nominal code is checked; when suspense posting is on, the suspense
' code for the batch's ledger is checked as well. The payment type is cleared for non-purchase
' batches. CBBankDTO is always left set on the batch, with an empty placeholder when the bank is
' unknown. Each failure adds one message and stops the remaining checks.
Imports Prilelia.IxleVo.Finance.Common.Data.CB
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Batch

    Public Class BankValidator
        Inherits CBBatchValidator


        Public Property CBBankDAO As ICBBankDAO
        Public Property ValidNominalCode() As ValidNominalCode

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function InternalValidate(cbBatchDTO As CBBatchDTO) As Boolean
            Dim valid As Boolean = True

            ' first validate the bank code
            cbBatchDTO.OriginalAccount = cbBatchDTO.Account
            If (String.IsNullOrWhiteSpace(cbBatchDTO.Account)) Then
                cbBatchDTO.Account = SageConfig.GetString("CBDEFBANK")
            End If

            If (String.IsNullOrWhiteSpace(cbBatchDTO.Account)) Then
                cbBatchDTO.Account = SageConfig.GetString("CBDEFBANK")
            End If

            If cbBatchDTO.ModuleLedger <> ModuleLedgerEnum.PL Then
                cbBatchDTO.PaymentType = ""
            End If


            ' Trailing spaces are trimmed for the lookup only; the batch keeps its Account as
            ' stored.
            Dim bankDTO As CBBankDTO = CBBankDAO.GetData(cbBatchDTO.Account.TrimEnd)
            If bankDTO IsNot Nothing Then
                cbBatchDTO.CBBankDTO = bankDTO

                ' then the nominal code if valid
                If Not ValidateGLCode(bankDTO.NlCode, "BatchValidatorBankGLCodeNotEntered", _
                        "BatchValidatorInvalidBankGLCode", bankDTO.Account) Then
                    Return False
                End If

                ' then suspense account if suspense is set to on  
                If SageConfig.GetString("CBSUSPENSE") = "YES" Then
                    ' Sales ledger batches check the receipt suspense code; every other ledger
                    ' checks the payment suspense code.
                    If cbBatchDTO.ModuleLedger = ModuleLedgerEnum.SL Then
                        If Not ValidateGLCode(bankDTO.RecSuspense, "BankValidatorInvalidReceiptSuspenseNotEntered", _
                             "BankValidatorInvalidReceiptSuspense", bankDTO.Account) Then
                            Return False
                        End If
                    ElseIf Not ValidateGLCode(bankDTO.PaySuspense, "BankValidatorInvalidPaymentSuspenseNotEntered", _
                                  "BankValidatorInvalidPaymentSuspense", bankDTO.Account) Then
                        Return False
                    End If
                End If
            Else
                ' The placeholder, with an empty currency, keeps CBBankDTO non-null for any code
                ' that reads it after a failed lookup.
                cbBatchDTO.CBBankDTO = New CBBankDTO With {
                    .Currency = String.Empty
                }

                AddMessage("BankValidatorInvalidBankCode")
                Return False
            End If

            ' Reached only when every check passed, so valid is still True.
            Return valid
        End Function

        ''' <summary>
        ''' A blank code adds the blank-code message. An NLCodeValidationException from
        ''' ValidNominalCode adds the invalid-code message with the bank account and the exception
        ''' text. Any other exception is rethrown to the caller.
        ''' </summary>
        Protected Function ValidateGLCode(code As String, blankCodeMessageID As String, invalidCodeMessageID As String, account As String) As Boolean
            If String.IsNullOrWhiteSpace(code) Then
                AddMessage(blankCodeMessageID)
                Return False
            End If

            Try
                ValidNominalCode.Validate(code)
            Catch ex As NLCodeValidationException
                AddMessage(invalidCodeMessageID, account, ex.Message)
                Return False

            Catch
                Throw
            End Try

            Return True
        End Function
    End Class
End Namespace
