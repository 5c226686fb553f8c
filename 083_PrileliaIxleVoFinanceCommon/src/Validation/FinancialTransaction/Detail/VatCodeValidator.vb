' Checks a detail's VAT code by having the VAT allocation service populate its VAT data. The two
' known lookup exceptions become messages and a False result, and every other exception
' propagates.
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Detail

    Public Class VatCodeValidator
        Inherits VATValidatorBase

        ''' <summary>
        ''' This must be assigned before Validate runs, because Validate calls it without a null
        ''' check.
        ''' </summary>
        Public Property VATAllocationService As IVATAllocationService

        Protected Overloads Overrides Function Validate(ByVal vatableFinancialDetail As IFinancialTransDetail) As Boolean

            Try
                VATAllocationService.PopulateVATData(vatableFinancialDetail)
            Catch ex As Prilelia.IxleVo.Finance.Common.Exceptions.VATCodeNotFoundException
                AddMessage("VatCodeNotFound", New String() {"VATCode"})
                Return False
            Catch vex As Prilelia.IxleVo.Finance.Common.Exceptions.InvalidLedgerIndicatorValidationException
                AddMessage("VATCodeInvalidForLedger", New String() {"VatCode"})
                Return False
            Catch ex As Exception
                ' Throw with no operand rethrows the same exception and keeps its original stack
                ' trace.
                Throw
            End Try

            Return True
        End Function

    End Class

End Namespace
