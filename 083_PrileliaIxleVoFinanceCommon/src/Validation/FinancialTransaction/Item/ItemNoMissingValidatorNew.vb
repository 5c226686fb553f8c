' Requires an item number, but only when the extended payment reference is off and
' ProjectConfig.DA0904 is false.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class ItemNoMissingValidatorNew : Inherits ItemValidatorNew

#Region "   Protected Overrides Methods   "

        Protected Overrides Function InternalValidate(financialTransItem As BusinessDTO) As Boolean
            Dim financialTransItemDTO = CType(financialTransItem, IFinancialTransItem)

            ' In all other configurations a blank ItemNo passes.
            If Not DA0904Functionality.UseExtendedPaymentReference(ProjectConfig, SageConfig) Then
                If Not ProjectConfig.DA0904 Then
                    If String.IsNullOrWhiteSpace(financialTransItemDTO.ItemNo) Then
                        AddMessage("ItemNumberMissing")
                        Return False
                    End If
                    ' End of update
                End If
            End If
            Return True
        End Function

#End Region  ' Protected Overrides Methods

    End Class  ' ItemNoMissingValidatorNew
End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
