Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.DTO.Base

Namespace Validation.FinancialTransaction.Item
Public Class TotalLinesValidatorNew
    Inherits Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item.ItemValidatorNew
#Region "Methods"

    ''' <summary>
    ''' Fails the item only when its detail-line count is above the fixed maximum, so an item with
    ''' no detail lines passes.
    ''' </summary>
    Protected Overrides Function InternalValidate(ByVal financialTransItem As BusinessDTO) As Boolean
        ' CType throws if the given DTO does not implement IFinancialTransItem, so only
        ' transaction items may be passed.
        Dim transItem As IFinancialTransItem = CType(financialTransItem, IFinancialTransItem)
        ' The limit is inclusive: exactly 9990 lines pass and 9991 are rejected.
        If transItem.Details.Count > 9990 Then
            ' The message key is added before the False result.
            AddMessage("TooManyDetailLines")
            Return False
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
