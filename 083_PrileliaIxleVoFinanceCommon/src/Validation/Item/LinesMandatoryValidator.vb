' Fails an item with no detail lines using the ItemDoesNotContainAnyLines message; an item with at
' least one line passes.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class LinesMandatoryValidator
    Inherits ItemValidator

    Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean

        If financialTransItem.Details.Count = 0 Then
            AddMessage("ItemDoesNotContainAnyLines")
            Return False
        End If
        Return True

    End Function
End Class
End Namespace
