' Chooses the VAT method for a financial transaction item from its batch and detail lines, and
' always returns True. An item with no detail lines keeps whatever method it already had.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Sets the VAT method of the Financial Transaction Item DTO
    ''' </summary>

    Public Class SetVATMethodNew
        Inherits ItemValidatorNew

#Region "Methods"

        Protected Overrides Function InternalValidate(ByVal transItem As BusinessDTO) As Boolean
            Dim financialTransItem As IFinancialTransItem = DirectCast(transItem, IFinancialTransItem)

            If financialTransItem.Details.Count > 0 Then
                If Not financialTransItem.Batch.CalculateVAT Then
                    ' With VAT calculation off in the batch, any detail line with a goods VAT
                    ' indicator makes the item NotCalculated, and only when none has one is VAT
                    ' taken from the header. Each detail must be a FinancialTransDetailDTO or the
                    ' cast throws.
                    If financialTransItem.Details.Select(Function(dt) CType(dt, FinancialTransDetailDTO)).
                                        Where(Function(dt) dt.GoodsVATIndicator IsNot Nothing).Count > 0 Then
                        financialTransItem.VATMethod = FinancialTransVATMethodEnum.NotCalculated
                    Else
                        financialTransItem.VATMethod = FinancialTransVATMethodEnum.CalculatedFromHeader
                    End If
                Else
                    financialTransItem.VATMethod = FinancialTransVATMethodEnum.CalculatedFromHeader
                End If
            End If

            Return True
        End Function

#End Region

    End Class

End Namespace
