Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Namespace DAO
Public Class BudgetActualsDBHelper
    Inherits PostingCodeActualsDBHelper(Of BudgetActualsDTO)

    ''' <summary>
    ''' Overrides the base hook with an empty body, so nothing runs when it is called.
    ''' </summary>
    Protected Overrides Sub ProcessArrayException()

    End Sub

    ''' <summary>
    ''' Keeps the base posting-code bindings unchanged.
    ''' </summary>
    Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
        Return MyBase.CreateDTOToDBBindings()
    End Function
End Class
End Namespace
