' Job codes and expense codes are both read as JobCostingDTO, either singly by code or all at once
' as an IList.
Imports Prilelia.IxleVo.Common.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.JC
    Public Interface IJobCostingDAO
        Function GetAllJobCodes() As IList(Of JobCostingDTO)

        Function GetJobCode(ByVal jobcode As String) As JobCostingDTO
        Function GetExpenseCode(ByVal expensecode As String) As JobCostingDTO

        Function GetAllExpenseCodes() As IList(Of JobCostingDTO)
    End Interface
End Namespace
