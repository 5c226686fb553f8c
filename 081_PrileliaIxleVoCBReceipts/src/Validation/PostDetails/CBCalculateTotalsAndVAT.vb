' Sets rounding precision for the shared totals and VAT calculation on cash book items.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.PostDetails

Namespace Validation.PostDetails

    Public Class CBCalculateTotalsAndVAT
        Inherits CalculateTotalsAndVATNew

        Protected Overrides Function GetDecimalPlaces(transItem As FinancialTransItemDTO) As Integer
            ' Throws InvalidCastException if the item is not a CBItemDTO.
            Dim item = DirectCast(transItem, CBItemDTO)
            ' A conversion with 3 decimal places gives 3. With no conversion set, the configured
            ' local decimal places are used.
            If item.BankBaseCurrConv IsNot Nothing Then
                Return item.BankBaseCurrConv.DecimalPlaces
            End If
            Return SageConfig.LocDp
        End Function

    End Class

End Namespace
