' Prepares and checks a cashbook item before its detail lines are validated. It numbers the
' details and links each one back to its item, fills missing analysis codes from the batch's bank,
' and builds the bank-to-base currency conversion. SetBankCurrency stores that conversion on the
' item, and ForceTransactionToBank later copies it to each detail, so it must run first. The
' customer and supplier checks pass items from other module ledgers untouched and hand the rest to
' their base validators. Each validator returns True unless it records a failure with AddMessage.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation.CashItem

    Public Class PreDetailValidation
        Inherits CBItemValidator

        ''' <summary>
        ''' Numbers details from zero in list order, so three details get 0, 1 and 2. It also points
        ''' each detail's ItemDTO at cbItem. It never fails.
        ''' </summary>
        Protected Overrides Function InternalValidate(cbItem As Prilelia.IxleVo.Finance.Types.CB.DTO.CBItemDTO) As Boolean
            ' Modify items (possibly strictly illegally here!)
            Dim lineNumber As Integer = 0
            For Each detail In cbItem.CBDetailDTOList
                detail.ItemDTO = cbItem
                detail.LineNumber = lineNumber
                lineNumber += 1
            Next

            Return True
        End Function

    End Class

    Public Class SetAnalysisCodes
        Inherits CBItemValidator

        ''' <summary>
        ''' Only codes that are Nothing are replaced, so codes the item already holds are kept. With
        ''' no bank on the batch, every code is left as it is.
        ''' </summary>
        Protected Overrides Function InternalValidate(objectToValidate As Prilelia.IxleVo.Finance.Types.CB.DTO.CBItemDTO) As Boolean
            With objectToValidate
                ' CBBatchDTO itself is read without a check, so the item must already carry its
                ' batch.
                If Not (.CBBatchDTO.CBBankDTO Is Nothing) Then
                    If .AnalysisCodes.Code1 Is Nothing Then
                        .AnalysisCodes.Code1 = .CBBatchDTO.CBBankDTO.Analysis1
                    End If
                    If .AnalysisCodes.Code2 Is Nothing Then
                        .AnalysisCodes.Code2 = .CBBatchDTO.CBBankDTO.Analysis2
                    End If
                    If .AnalysisCodes.Code3 Is Nothing Then
                        .AnalysisCodes.Code3 = .CBBatchDTO.CBBankDTO.Analysis3
                    End If
                End If
            End With

            Return True
        End Function

    End Class

    Public Class SetBankCurrency
        Inherits CBItemValidator

        ''' <summary>
        ''' Must be assigned before validation whenever a bank is present, because Create is called
        ''' on it with no null check.
        ''' </summary>
        Public Property CurrencyFactory As Finance.Common.ICurrencyFactory

        Protected Overrides Function InternalValidate(cbItemDTO As Prilelia.IxleVo.Finance.Types.CB.DTO.CBItemDTO) As Boolean
            With cbItemDTO
                If Not (.CBBatchDTO.CBBankDTO Is Nothing) Then
                    Try
                        ' The conversion is chosen by the bank's currency together with the item's
                        ' effective date, period and year.
                        .BankBaseCurrConv = CurrencyFactory.Create(.CBBatchDTO.CBBankDTO.Currency, .EffectiveDate,
                                                                   .TransPeriod, .TransYear)
                    Catch ex As Finance.Common.CurrencyConversionException
                        AddMessage("BankCurrencyConversionError")
                        Return False
                    Catch ex As Exception
                        Throw
                    End Try
                End If
            End With
            Return True

        End Function

    End Class

#Region "New Validators"

    Public Class ValidCustomer
        Inherits Finance.Common.Validation.FinancialTransaction.Item.ValidCustomerNew

        Protected Overrides Function InternalValidate(financialTrans As BusinessDTO) As Boolean

            ' The item is compared against this validator's own ModuleLedger, so items from any
            ' other ledger return True without the base checks.
            If (DirectCast(financialTrans, Finance.Types.Financial.IFinancialTransItem).Batch.ModuleLedger <> Me.ModuleLedger) Then
                'only process Cashbook batches.
                Return True
            End If
            Return MyBase.InternalValidate(financialTrans)
        End Function

        ''' <summary>
        ''' Called when the account code is not valid. The item is accepted if it has a Name; a name
        ''' that is empty or only whitespace is rejected.
        ''' </summary>
        Protected Overrides Function CheckNameOnInvalidAccountCode(ByVal transItem As Finance.Types.Financial.IFinancialTransItem) As Boolean

            If String.IsNullOrWhiteSpace(transItem.Name) Then
                AddMessage("ValidCustomerInvalidCustomer")
                Return False
            Else
                Return True
            End If

        End Function

    End Class

    Public Class ValidSupplier
        Inherits Finance.Common.Validation.FinancialTransaction.Item.ValidSupplierNew

        Protected Overrides Function InternalValidate(ByVal financialTrans As BusinessDTO) As Boolean

            If (DirectCast(financialTrans, Finance.Types.Financial.IFinancialTransItem).Batch.ModuleLedger <> Me.ModuleLedger) Then
                'only process Cashbook batches.
                Return True
            End If
            Dim result = MyBase.InternalValidate(financialTrans)
            If (result = True) Then
                ' Runs only after the base check succeeds, setting the account currency to the
                ' policy value under key NLBASECURR.
                DirectCast(financialTrans, Finance.Types.Financial.IFinancialTransItem).AccountCurrency = DirectCast(SageConfig, IPolicy).GetString("NLBASECURR")
            End If
            Return result
        End Function

        Protected Overrides Function CheckNameOnInvalidAccountCode(ByVal transItem As Finance.Types.Financial.IFinancialTransItem) As Boolean

            If String.IsNullOrWhiteSpace(transItem.Name) Then
                AddMessage("ItemHeaderValidator.PayerNameRequired")
                Return False
            Else
                Return True
            End If

        End Function

    End Class

#End Region

End Namespace
