' Checks a detail's VAT code through the VAT allocation service only when a code is present, so a
' blank code passes here and is left to VatCodeMandatoryNew. Lookup failures become messages that
' carry the code itself, and other exceptions propagate.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CE
Namespace Validation.FinancialTransaction.Detail

    Public Class VatCodeValidatorNew
        Inherits VATValidatorBaseNew

        Public Property VATAllocationService As IVATAllocationService

        Protected Overrides Function InternalValidate(ByVal vatableFinancialDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim financialDetail = CType(vatableFinancialDetail, IFinancialTransDetail)


            Try
                ' For a blank code the service is never called, so the detail's VAT data is left
                ' as it was and the result is True.
                If Not String.IsNullOrWhiteSpace(CType(financialDetail, IVatableFinancialDetail).VATCode) Then
                    VATAllocationService.PopulateVATData(financialDetail)
                End If
            Catch ex As Prilelia.IxleVo.Finance.Common.Exceptions.VATCodeNotFoundException
                ' The message argument is the offending code value, not a field name as in
                ' VatCodeValidator.
                AddMessage(
                    "VatCodeNotFound", CType(financialDetail, IVatableFinancialDetail).VATCode)
                Return False
            Catch vex As Prilelia.IxleVo.Finance.Common.Exceptions.InvalidLedgerIndicatorValidationException
                AddMessage("VATCodeInvalidForLedger", CType(financialDetail, IVatableFinancialDetail).VATCode)
                Return False
            Catch ex As Exception
                Throw
            End Try

            Return True
        End Function

    End Class

End Namespace
