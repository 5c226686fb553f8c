' Builds the query that selects nominal master (nlmastm) rows for a budget-versus-actuals request
' from a PostingCodeActualsParams object. It builds on GLCodeQueryBuilder, which calls the
' overrides here to choose columns, joins and conditions. JoinMasterTables decides whether nlforcm
' or nlprxm is joined, and that depends on InitialBudgetCode and GetCodesWithoutBudgets.
' AddWhereConditions reads the same two values to filter on the nlforcm budget column, so both
' overrides must see the same parameter object. An explicit NominalCodes list replaces every
' range, detail and kind filter.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.NL.DAO.NLPeriod
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.QueryBuilder.Components

Namespace DAO
Public Class PostingCodeActualsQueryBuilder
    Inherits GLCodeQueryBuilder

    Private _PostingCodeActualsParams As PostingCodeActualsParams
    Public Property PostingCodeActualsParams As PostingCodeActualsParams
        Get
            Return _PostingCodeActualsParams
        End Get
        Set(value As PostingCodeActualsParams)
            _PostingCodeActualsParams = value
        End Set
    End Property

    Private _UseDA0567 As Boolean
    ''' <summary>
    ''' UseDA0567 is read only in JoinMasterTables, on the path with a budget code and
    ''' GetCodesWithoutBudgets set, where it also left-joins nlprxm.
    ''' </summary>
    Public Property UseDA0567 As Boolean
        Get
            Return _UseDA0567
        End Get
        Set(value As Boolean)
            _UseDA0567 = value
        End Set
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The where and join overrides read PostingCodeActualsParams members without a null check, so
    ''' the parameters must be set before the query is built.
    ''' </summary>
    Public Sub New(budActualParams As PostingCodeActualsParams)
        MyBase.New
        Me.PostingCodeActualsParams = budActualParams
    End Sub

    ''' <summary>
    ''' This is the column whose length is tested when DetailOnly is set.
    ''' </summary>
    Public Overrides ReadOnly Property KeyColumn As String
        Get
            Return "nominal_code"
        End Get
    End Property

    ''' <summary>
    ''' Only nlmastm columns are selected, so joined tables affect which rows come back but add no
    ''' columns.
    ''' </summary>
    Protected Overrides Sub AddColumns()
        Dim cols = New List(Of String)
        cols.Add(MainTableFullName() & ".*")
        SelectColumns(cols.ToArray())
    End Sub

    ''' <summary>
    ''' This is reassigned from PostingCodeActualsParams on every AddWhereConditions call, so it
    ''' reflects the parameters of the most recent build.
    ''' </summary>
    Protected _parameters As PostingCodeActualsParams
    Protected Overrides Sub AddWhereConditions()

        _parameters = Me.PostingCodeActualsParams
        ' This budget condition is added before the list-or-range choice below, so it applies on
        ' both paths; only with a budget chosen, as only then is nlforcm joined.
        If Me.PostingCodeActualsParams.GetCodesWithoutBudgets AndAlso Not String.IsNullOrWhiteSpace(Me.PostingCodeActualsParams.InitialBudgetCode) Then
            Dim whereBudget = New QueryBuilder.WhereClause($"{NLFORCM}.budget_code", Comparison.EqualTo, Me.PostingCodeActualsParams.InitialBudgetCode)
            whereBudget.AddClause(LogicOperator.AND, Comparison.IsNotNull, Nothing)
            _whereStatement.Add(whereBudget)
        End If

        ' A non-null NominalCodes list, even an empty one, takes the Else branch, and the range,
        ' DetailOnly and kind filters below are then skipped.
        If (_parameters.NominalCodes Is Nothing) Then
            Dim postCodeLength = CodeStructureProvider.GetPostingCode().CodeLength
            Dim ccLen = CodeStructureProvider.GetCostCentre().CodeLength

            ' Each bound is added on its own, so a start without an end gives an open-ended range.
            ' The comparison is between strings, so codes must be padded the same way to sort
            ' correctly.
            If (Not String.IsNullOrWhiteSpace(_parameters.StartPostCode)) Then
                Dim where0 = New QueryBuilder.WhereClause($"{NLMastTableName}.nominal_code", Enums.Comparison.GreaterThanEqualTo, _parameters.StartPostCode)
                _whereStatement.Add(where0)
            End If

            If (Not String.IsNullOrWhiteSpace(_parameters.EndPostCode)) Then
                Dim where2 = New QueryBuilder.WhereClause($"{NLMastTableName}.nominal_code", Enums.Comparison.LessThanEqualTo, _parameters.EndPostCode)
                _whereStatement.Add(where2)
            End If

            ' The account code range is tested against the single element column chosen by
            ' AccountCodeColumn, not against the whole nominal code.
            If (Not String.IsNullOrWhiteSpace(_parameters.StartAccountCode)) Then
                Dim where0 = New QueryBuilder.WhereClause(AccountCodeColumn, Enums.Comparison.GreaterThanEqualTo, _parameters.StartAccountCode)
                _whereStatement.Add(where0)
            End If

            If (Not String.IsNullOrWhiteSpace(_parameters.EndAccountCode)) Then
                Dim where2 = New QueryBuilder.WhereClause(AccountCodeColumn, Enums.Comparison.LessThanEqualTo, _parameters.EndAccountCode)
                _whereStatement.Add(where2)
            End If

            ' The cost centre is taken as the leading characters of the nominal code. With ccLen
            ' 2, SUBSTRING(nominal_code,1,2) is compared to StartCostCentre.
            If (Not String.IsNullOrWhiteSpace(_parameters.StartCostCentre)) Then
                Dim where0 = New QueryBuilder.WhereClause($"{{fn SUBSTRING({NLMastTableName}.nominal_code,1,{ccLen})}} ", Enums.Comparison.GreaterThanEqualTo, _parameters.StartCostCentre)
                _whereStatement.Add(where0)
            End If

            If (Not String.IsNullOrWhiteSpace(_parameters.EndCostCentre)) Then
                Dim where2 = New QueryBuilder.WhereClause($"{{fn SUBSTRING({NLMastTableName}.nominal_code,1,{ccLen})}} ", Enums.Comparison.LessThanEqualTo, _parameters.EndCostCentre)
                _whereStatement.Add(where2)
            End If

            ' With DetailOnly set, only codes as long as a full posting code pass, and any shorter
            ' code is excluded.
            If (_parameters.DetailOnly) Then
                Dim postingCode = CodeStructureProvider.GetPostingCode()
                Dim whereFullPostCode = New QueryBuilder.WhereClause($"{{fn length({NLMastTableName}.{KeyColumn})}}", Enums.Comparison.EqualTo, postingCode.CodeLength)
                _whereStatement.Add(whereFullPostCode)
            End If

            ' The kind column is left unqualified, and any other PostingCodeType adds no kind
            ' filter.
            Select Case _parameters.PostingCodeType
                Case PostingCodeType.Budget
                    Dim whereBudget = New QueryBuilder.WhereClause($"kind", Enums.Comparison.EqualTo, "B")
                    _whereStatement.Add(whereBudget)
                Case PostingCodeType.Provision
                    Dim whereBudget = New QueryBuilder.WhereClause($"kind", Enums.Comparison.EqualTo, "P")
                    _whereStatement.Add(whereBudget)
            End Select
        Else
            ' With an explicit list, only list membership filters the codes, apart from the budget
            ' condition added above.
            Dim whereNominalCodes = New WhereClause($"{NLMastTableName}.nominal_code", Enums.Comparison.ContainedInList, _parameters.NominalCodes)
            _whereStatement.Add(whereNominalCodes)
        End If

    End Sub

    Private Function BuildSqlFromList(items As List(Of String))
        Dim delimiter = ","
        Return String.Join(delimiter, items.Select(Function(c) $"'{c}'"))
    End Function

    ''' <summary>
    ''' The column is found as posting elements minus account elements plus one. With a posting code
    ''' of 3 elements and an account code of 1, this gives 3 - 1 + 1 = element3, the last element.
    ''' </summary>
    Private ReadOnly Property AccountCodeColumn As String
        Get
            Return $"{NLMastTableName}.element{CodeStructureProvider.GetPostingCode().ElementsUsed - CodeStructureProvider.GetAccountCode().ElementsUsed + 1}"
        End Get
    End Property

    Protected Overrides ReadOnly Property MainTableName As String
        Get
            Return "nlmastm"
        End Get
    End Property

    ''' <summary>
    ''' FullTableNameFunc supplies the qualified name, and it must be assigned before any condition
    ''' or join that uses this is built.
    ''' </summary>
    Private ReadOnly Property NLMastTableName As String
        Get
            Return FullTableNameFunc(MainTableName)
        End Get
    End Property

    Protected Overrides Sub AddMasterTables()
        MyBase.AddMasterTables()
    End Sub

    Protected ReadOnly Property NLPRXM As String
        Get
            Return FullTableNameFunc("nlprxm")
        End Get
    End Property

    Protected ReadOnly Property NLFORCM As String
        Get
            Return FullTableNameFunc("nlforcm")
        End Get
    End Property

    ''' <summary>
    ''' The base joins come first. The budget code then decides between nlprxm alone, a left join to
    ''' nlforcm, or an inner join to nlforcm.
    ''' </summary>
    Protected Overrides Sub JoinMasterTables()
        MyBase.JoinMasterTables()

        ' With no budget code, nlprxm is left-joined on nominal_code = nl_key, so every master row
        ' is kept whether or not it has a match.
        If (String.IsNullOrWhiteSpace(Me.PostingCodeActualsParams.InitialBudgetCode)) Then
            Dim joinPrx = New JoinClause(JoinType.LeftJoin, NLPRXM, NLMastTableName)
            joinPrx.ColumnList.Add(New Prilelia.API.Framework.QueryBuilder.JoinColumn("nominal_code", "nl_key", Enums.Comparison.EqualTo))
            AddJoin(joinPrx)

        Else
            If Me.PostingCodeActualsParams.GetCodesWithoutBudgets AndAlso Not String.IsNullOrWhiteSpace(Me.PostingCodeActualsParams.InitialBudgetCode) Then
                ' A left join keeps master codes that have no nlforcm row for this budget. The
                ' budget code is matched as a literal inside the join rather than in the WHERE
                ' clause, so unmatched rows still survive the join.
                Dim joinFor = New Prilelia.API.Framework.QueryBuilder.JoinClause(JoinType.LeftJoin, NLFORCM, NLMastTableName)
                joinFor.ColumnList.Add(New Prilelia.API.Framework.QueryBuilder.JoinColumn("nominal_code", "nominal_code", Enums.Comparison.EqualTo))
                joinFor.ColumnList.Add(New Prilelia.API.Framework.QueryBuilder.JoinColumn(Nothing, "budget_code", Enums.Comparison.EqualTo) With {.UseLiteralValue = True, .LiteralValue = Me.PostingCodeActualsParams.InitialBudgetCode})
                AddJoin(joinFor)


                ' Only on this path does the UseDA0567 flag add nlprxm as well.
                If (UseDA0567) Then
                    Dim joinPrx = New JoinClause(JoinType.LeftJoin, NLPRXM, NLMastTableName)
                    joinPrx.ColumnList.Add(New Prilelia.API.Framework.QueryBuilder.JoinColumn("nominal_code", "nl_key", Enums.Comparison.EqualTo))
                    AddJoin(joinPrx)
                End If
            Else
                ' When GetCodesWithoutBudgets is not set, the inner join limits results to codes
                ' that have an nlforcm row for the chosen budget.
                Dim joinFor = New JoinClause(JoinType.InnerJoin, NLFORCM, NLMastTableName)
                joinFor.ColumnList.Add(New JoinColumn("nominal_code", "nominal_code", Enums.Comparison.EqualTo))
                joinFor.ColumnList.Add(New JoinColumn(Nothing, "budget_code", Enums.Comparison.EqualTo) With {.UseLiteralValue = True, .LiteralValue = Me.PostingCodeActualsParams.InitialBudgetCode})
                AddJoin(joinFor)
            End If
        End If
    End Sub

End Class

End Namespace
