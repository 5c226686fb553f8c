Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation

Public MustInherit Class InvoiceBaseAPI
    Inherits FinanceAPI
    Implements IInvoiceBaseAPI

    Public Property AccountDefaultGroup As IDTOValidatorGroup

    ''' <summary>
    ''' Takes a list of DTOs and validates each of them against the account default group
    ''' </summary>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    Public Function GetAccountDefaults(ByVal items As System.Collections.Generic.List(Of InvoiceBaseDTO)) As System.Collections.Generic.List(Of InvoiceBaseDTO) Implements IInvoiceBaseAPI.GetAccountDefaults
        ' Each item is cast to FinancialTransItemDTO, so any other InvoiceBaseDTO subtype in
        ' the list raises InvalidCastException.
        For Each dboItem As Financial.FinancialTransItemDTO In items
            AccountDefaultGroup.Validate(dboItem)
        Next dboItem
        ' The caller gets back the same list instance, not a copy.
        Return items
    End Function


End Class
