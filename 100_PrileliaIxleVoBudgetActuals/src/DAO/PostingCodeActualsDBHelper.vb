Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Spring.Data.Generic

Namespace DAO
Public Class PostingCodeActualsDBHelper(Of TResult As {New, PostingCodeActualsDTO})
    Inherits NominalCodeDBHelper(Of TResult)

    Protected Overrides Function CreateBaseTableMappings() As DTOToDBBindings
        Dim bindings As DTOToDBBindings = MyBase.CreateBaseTableMappings()
        'add mappings for period postings amounts
        For i As Integer = 1 To 18
            bindings.Add($"CurrentYearActuals.Period{i.ToString("D2")}", $"period_actual{i.ToString("D2")}")
            bindings.Add($"PreviousYearActuals.Period{i.ToString("D2")}", $"prev_year_moveme{i.ToString("D2")}")
            bindings.Add($"FutureYearActuals.Period{i.ToString("D2")}", $"futr_year_moveme{i.ToString("D2")}")
        Next
        bindings.Add($"CurrentYearActuals.CurrentPeriodBalance", $"open_per_bal")
        bindings.Add($"CurrentYearActuals.OpeningYearBalance", $"opening_year_bal")
        bindings.Add($"CurrentYearActuals.CurrentBalance", $"current_balance")

        bindings.Add($"PreviousYearActuals.OpeningYearBalance", $"prev_year_open_bal")
        bindings.Add($"PreviousYearActuals.Adjustments", $"prev_year_adj")
        AddWorkedOutBalances(bindings, "CurrentYearActuals.", "PreviousYearActuals.", "FutureYearActuals.")
        Return bindings
    End Function

    ''' <summary>
    ''' Binds to no column each field of the named balances that has no binding yet: the DAO works
    ''' them out after the read (year to date, year total, closing balance), or the table has none.
    ''' </summary>
    Friend Shared Sub AddWorkedOutBalances(bindings As DTOToDBBindings, ParamArray balances As String())
        For Each balance In balances
            For Each field In GetType(BalancesDTO).GetProperties()
                If Not bindings.Contains(balance & field.Name) Then bindings.Add(New DTOBinding(balance & field.Name, "", DTOBindingMode.IsMissing))
            Next
        Next
    End Sub

    Protected Overrides ReadOnly Property CodeColumnName As String
        Get
            Return "nominal_code"
        End Get
    End Property
End Class
End Namespace
