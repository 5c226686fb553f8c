' Runs the inherited account base-currency check on a sales invoice. Only when that check passes
' does it copy a positive invoice exchange rate onto the account's base-currency conversion. A
' failed base check fails the item.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types

Namespace Validation.Item
    Public Class InvoiceAccountBaseCurrency
        Inherits AccountBaseCurrencyNew


        Protected Overrides Function InternalValidate(transItem As Prilelia.DTO.Base.BusinessDTO) As Boolean

            Dim slinvDTO As SL.DTO.SLInvoiceDTO = CType(transItem, SL.DTO.SLInvoiceDTO)

            ' The exchange rate is copied only when the base check returns True; otherwise the item fails.
            If MyBase.InternalValidate(transItem) Then

                ' A zero, negative or empty rate leaves the conversion's existing rate as it is.
                If slinvDTO.ExchangeRate > 0 Then
                    slinvDTO.AccountBaseCurrConv.ExchangeRate = slinvDTO.ExchangeRate.Value
                End If

            Else
                Return False
            End If

            Return True
        End Function
    End Class
End Namespace
