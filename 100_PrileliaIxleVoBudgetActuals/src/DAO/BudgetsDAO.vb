Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Generic

Namespace DAO
''' <summary>
''' Reads budget rows for the GL module from the nlforcm table and maps them to ActualsBudgetDTO
''' through the nested helper classes.
''' </summary>
Public Class BudgetsDAO
    Inherits SageBaseDAO
    Implements IBudgetsDAO


    Public Sub New()
        MyBase.New(SageModules.GL)
    End Sub


    Protected ReadOnly Property MasterTableName() As String
        Get
            Return FullTableName("nlforcm")
        End Get
    End Property

    Public Function GetBudgetForPostingCodes(code As String, budgets As List(Of String)) As List(Of ActualsBudgetDTO) Implements IBudgetsDAO.GetBudgetForPostingCodes
        Dim budgetHelper As DBHelper(Of ActualsBudgetDTO) = GetDBHelper(Of ActualsBudgetDTO)(Function() New ActualBudgetHelper)
        ' Counts each call in DataAccessed, the same counter that Download increments.
        DataAccessed += 1
        ' Values are inlined into the SQL text, so single quotes are doubled (O'Neil becomes
        ' O''Neil). A null code is treated as an empty string.
        Dim safeCode As String = If(code, String.Empty).Replace("'", "''")
        Dim sql As String = $"select * from {MasterTableName} with (NOLOCK) where nominal_code='{safeCode}' and " & $"budget_code in  ({BuildSqlFromList(budgets)}) "
        Return AdoTemplate.QueryWithRowMapper(Of ActualsBudgetDTO)(System.Data.CommandType.Text, sql, New BudgetCodeMapper(budgetHelper))
    End Function

    Public Function GetBudgetCodes() As List(Of String) Implements IBudgetsDAO.GetBudgetCodes
        ' Reads column 0 of each distinct row as a string.
        Return AdoTemplate.QueryWithRowMapperDelegate(Of String)(System.Data.CommandType.Text, $"SELECT DISTINCT budget_code from {MasterTableName}", Function(dataReader, rowNum) dataReader.GetString(0))
    End Function

    Private Function BuildSqlFromList(items As List(Of String))
        ' Quotes each code after doubling its single quotes and joins them with commas: {"A",
        ' "B'1"} gives 'A','B''1'. Null entries become ''.
        Return String.Join(",", items.Select(Function(c) $"'{If(c, String.Empty).Replace("'", "''")}'"))
    End Function

    Private Class BudgetCodeMapper
        Inherits DTOMapper(Of ActualsBudgetDTO)

        Public Sub New(helper As DBHelper(Of ActualsBudgetDTO))
            MyBase.New(helper)
        End Sub
    End Class

    ''' <summary>
    ''' Adds the budget_code column to the shared detail bindings and marks Description as having no
    ''' column.
    ''' </summary>
    Private Class ActualBudgetHelper
        Inherits BudgetDetailHelper

        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
            Dim bindings As DTOToDBBindings = MyBase.CreateDTOToDBBindings()
            bindings.Add("BudgetCode", "budget_code")
            ' The budgets table holds no description of a budget.
            bindings.Add(New DTOBinding("Description", "", DTOBindingMode.IsMissing))
            Return bindings
        End Function
    End Class

    Private Class BudgetDetailHelper
        Inherits DBHelper(Of ActualsBudgetDTO)

        Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
            Dim bindings As New DTOToDBBindings()
            ' Binds the 18 period columns, both base and foreign, with two-digit suffixes:
            ' Period01 to base_amount01 and ForeignCurrencyAmounts.Period01 to base_amount_for01,
            ' up to Period18.
            For i As Integer = 1 To 18
                bindings.Add($"Period{i.ToString("D2")}", $"base_amount{i.ToString("D2")}")
                bindings.Add($"ForeignCurrencyAmounts.Period{i.ToString("D2")}", $"base_amount_for{i.ToString("D2")}")
            Next
            bindings.Add("Adjustments", "adjustment")
            bindings.Add("OpeningYearBalance", "opening_bal")
            ' Reuses the posting-code helper's worked-out balance bindings: prefix "" for base
            ' amounts and "ForeignCurrencyAmounts." for foreign amounts.
            PostingCodeActualsDBHelper(Of BudgetActualsDTO).AddWorkedOutBalances(bindings, "", "ForeignCurrencyAmounts.")
            ExcludeSaveStatusFields(bindings)
            Return bindings
        End Function

        Protected Overrides Function UpdateWhereCondition(tableName As String, masterTableDTO As ActualsBudgetDTO, paramsForChanges As MasterTablesUpdateResults) As String
            ' Any update through this helper throws NotSupportedException.
            Throw New NotSupportedException("Budgets are read only")
        End Function
    End Class

    ''' <summary>
    ''' Describes a query on nlforcm that selects budget_code, keyed by nominal_code.
    ''' </summary>
    Private Class BudgetCodeQueryBuilder
        Inherits MasterDataExtQueryBuilderBase

        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return FullTableNameFunc.Invoke("nlforcm")
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn As String = "nominal_code"
        Public Overrides ReadOnly Property KeyColumnLength As Integer = 0

        Protected Overrides Sub AddColumns()
            SelectColumns("budget_code")
        End Sub
    End Class

End Class
End Namespace
