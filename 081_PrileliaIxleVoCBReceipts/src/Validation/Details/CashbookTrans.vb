' Detail-line validators for cashbook transactions. One turns off the local decimal-place check,
' one gives each detail the bank conversion held by its item, and one checks the line values and
' fills in a missing local value. The copied conversion is the one SetBankCurrency placed on the
' item, so that validator must run first.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Detail
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.Details

#Region "DecimalPlacesValueValidatorNew"

    Public Class CBValueDecimalPlaces
        Inherits ValueDecimalPlacesNew

        ''' <summary>
        ''' Always returns True, so the local decimal-place rule never fails here. The Object return
        ''' type carries a boxed Boolean.
        ''' </summary>
        Protected Overrides Function ValidateLocalDecimalPlaces(transDetail As Prilelia.IxleVo.Finance.Types.Financial.IFinancialTransDetail) As Object
            Return True
        End Function

    End Class

#End Region

    Public Class ForceTransactionToBank
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(financialTransDetail As BusinessDTO) As Boolean

            With CType(financialTransDetail, CBDetailDTO)
                ' Copies the item's bank conversion reference, so later conversions on this detail
                ' use the bank currency rather than the account currency.
                .TransBaseCurrConv = .CBItemDTO.BankBaseCurrConv
            End With

            Return True
        End Function
    End Class

#Region "ValidatorsNew"

    Public Class BasicValidator
        Inherits SEDTOValidatorNew(Of CBDetailDTO)

        ''' <summary>
        ''' A non-recoverable VAT error is recorded and checking continues, while a line with no
        ''' value at all returns False at once.
        ''' </summary>
        Protected Overrides Function InternalValidate(objectToValidate As CBDetailDTO) As Boolean

            Dim bRetVal As Boolean = True
            With objectToValidate

                ' Uses And rather than AndAlso, so the batch cast is evaluated even when the VAT
                ' value is zero.
                If (.LocalNonRecoverableVAT <> 0 And
                     CType(.CBItemDTO.CBBatchDTO, CBBatchDTO).ModuleLedger = Finance.Types.Financial.ModuleLedgerEnum.Cash) Then
                    AddMessage("DetailLineValidatorNonRecoverableNotAllowed", CStr(.LocalValue), .NominalCode)
                    bRetVal = False
                End If

                If (.LocalValue = 0 And .TransactionValue = 0 And .GrossValue = 0) Then
                    AddMessage("MissingDetailValue")
                    Return False
                Else
                    ' For example, a LocalValue of Nothing with a TransactionValue of 100 becomes
                    ' the account conversion of 100.
                    If .LocalValue Is Nothing Then
                        If (.ItemDTO.AccountBaseCurrConv Is Nothing) Then
                            ' Thrown rather than reported as a message, because a missing
                            ' conversion means an earlier step did not run.
                            Throw New Prilelia.API.Framework.Exceptions.ServiceException("AccountBaseCurrConv object not set before ValueValidator is run")
                        End If

                        .LocalValue = .ItemDTO.AccountBaseCurrConv.Convert(.TransactionValue)
                    End If

                End If
            End With

            ' Still False after a VAT error, even when LocalValue was filled in.
            Return bRetVal
        End Function

    End Class

#End Region

End Namespace
