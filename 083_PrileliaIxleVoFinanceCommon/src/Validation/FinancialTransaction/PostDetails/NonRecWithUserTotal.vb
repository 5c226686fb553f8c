' Accepts every financial transaction item: Validate returns True without inspecting it, so this
' check never adds an error.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.FinancialTransaction.PostDetails
    Public Class NonRecWithUserTotal
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal transItem As IFinancialTransItem) As Boolean
            Return True
        End Function


    End Class
End Namespace
