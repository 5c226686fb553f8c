' Requires an item number unless DA0904Functionality reports extended payment references as
' enabled for the current project and configuration.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ItemNoMissingValidator
    Inherits ItemValidator

    Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
        If Not DA0904Functionality.UseExtendedPaymentReference(ProjectConfig, SageConfig) _
            AndAlso String.IsNullOrWhiteSpace(financialTransItem.ItemNo) Then
            AddMessage("ItemNumberMissing")
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
