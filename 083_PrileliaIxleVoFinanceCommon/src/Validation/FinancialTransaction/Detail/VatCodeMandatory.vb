' Rejects a transaction detail whose VAT code is null, empty or whitespace by recording
' "VatCodeMissing" and returning False. Any other code passes, with no lookup.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Detail

    Public Class VatCodeMandatory
        Inherits DetailValidator

        Protected Overloads Overrides Function Validate(ByVal vatableFinancialDetail As IFinancialTransDetail) As Boolean

            ' The cast throws if the detail does not implement IVatableFinancialDetail.
            If String.IsNullOrWhiteSpace(DirectCast(vatableFinancialDetail, IVatableFinancialDetail).VATCode) Then
                AddMessage("VatCodeMissing")
                Return False
            End If

            Return True

        End Function

    End Class

End Namespace
