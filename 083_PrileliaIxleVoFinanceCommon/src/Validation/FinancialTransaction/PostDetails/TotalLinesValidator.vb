Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.PostDetails
	
	''' <summary>
	''' Rejects items with too many detail lines.
	''' </summary>
	Public Class TotalLinesValidator
		Inherits ItemValidator
		
		''' <summary>
		''' Details must not be Nothing, since its Count is read without a check.
		''' </summary>
		Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
			' Limit is inclusive: 9990 lines pass, 9991 fail.
			If financialTransItem.Details.Count > 9990 Then
				' Records the failure reason as a message key before returning False.
				AddMessage("TooManyDetailLines")
				Return False
			Else
				Return True
			End If
		End Function
	End Class
End Namespace
