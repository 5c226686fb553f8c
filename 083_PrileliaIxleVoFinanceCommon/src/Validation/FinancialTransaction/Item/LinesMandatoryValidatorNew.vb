Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Configuration
Imports Prilelia.API.Types.DtoDefinitions

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Rejects a financial transaction item that has no detail lines.
    ''' </summary>
    Public Class LinesMandatoryValidatorNew : Inherits ItemValidatorNew

#Region "   Internal Methods    "

        Protected Overrides Function InternalValidate(financialTransItem As BusinessDTO) As Boolean
            ' The cast throws if the DTO does not implement IFinancialTransItem.
            Dim ftItem = CType(financialTransItem, IFinancialTransItem)
            ' An item must carry at least one detail line to be posted.
            If ftItem.Details.Count = 0 Then
                ' Records the message key explaining the failure before returning False.
                AddMessage("ItemDoesNotContainAnyLines")
                Return False
            Else
                ' Any non-zero number of details passes, and the lines' contents are not checked
                ' here.
                Return True
            End If
        End Function

#End Region ' Internal Methods

    End Class ' LinesMandatoryValidatorNew
End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
