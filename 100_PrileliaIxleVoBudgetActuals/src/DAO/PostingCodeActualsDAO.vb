Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Generic

Namespace DAO
''' <summary>
''' TResult must be a PostingCodeActualsDTO with a parameterless constructor so the mapper can
''' create rows.
''' </summary>
Public Class PostingCodeActualsDAO(Of TResult As {PostingCodeActualsDTO, New})
    Inherits NominalCodeDAO(Of TResult)
    Implements IPostingCodeActualsDAO(Of TResult)

    ''' <summary>
    ''' Holds the params of the latest Download call; subclasses can read it.
    ''' </summary>
    Protected _parameters As PostingCodeActualsParams

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of TResult)
        Return New PostingCodeActualsDBHelper(Of TResult)
    End Function

    Public Overridable Function Download(params As PostingCodeActualsParams) As List(Of TResult) Implements IPostingCodeActualsDAO(Of TResult).Download
        Dim dbHelper As DBHelper(Of TResult) = GetDBHelper()
        Dim dtoToDBBindings As DTOToDBBindings = dbHelper.GetDTOToDBBindings()
        Dim output As String = String.Empty
        DataAccessed += 1
        Dim actualsQueryBuilder As PostingCodeActualsQueryBuilder = CreateQueryBuilder(Of PostingCodeActualsQueryBuilder)()

        ' Copies the DA0567 switch from ProjectConfig onto the builder before the query is built.
        actualsQueryBuilder.UseDA0567 = ProjectConfig.DA0567

        actualsQueryBuilder.PostingCodeActualsParams = params
        _parameters = params
        actualsQueryBuilder.CodeStructureProvider = CodeStructureProvider
        actualsQueryBuilder.AddNOLock = True

        Dim queryBuilder = actualsQueryBuilder

        ' The overridable builder restrictions must be added before BuildQuery, or they would be
        ' left out of the SQL text.
        AddRestrictions(actualsQueryBuilder)
        output = queryBuilder.BuildQuery()

        'add additional sql condition if present
        If Not String.IsNullOrWhiteSpace(_parameters.AdditionalSQLCondition) Then
            ' Appends with AND when the built text contains WHERE anywhere, ignoring case;
            ' otherwise it appends with WHERE. For example, "select … from t" plus "x=1" gives
            ' "select … from t WHERE x=1".
            If output.ToUpper().Contains("WHERE") Then
                output = $"{output} AND {_parameters.AdditionalSQLCondition}"
            Else
                output = $"{output} WHERE {_parameters.AdditionalSQLCondition}"
            End If
        End If

        ' The query's values (the budget code of the join) as parameters.
        Dim parameters = CreateDbParameters()
        ' Values the builder collected are passed as DB parameters rather than inlined into the
        ' SQL.
        For Each parameter In queryBuilder.Parameters
            parameters.AddWithValue(parameter.Key, parameter.Value)
        Next
        Dim result As IList(Of TResult) = AdoTemplate.QueryWithRowMapper(Of TResult)(System.Data.CommandType.Text, output, CreateMapper(), parameters)

        'calculate year totals not persisted
        For Each dto As TResult In result
            ' Totals are not stored in the table, so they are worked out for the current, previous
            ' and future years of every row.
            CalculateYearTotal(dto.CurrentYearActuals)
            CalculateYearTotal(dto.PreviousYearActuals)
            CalculateYearTotal(dto.FutureYearActuals)

            CalculateYearToDateMovements(params.CurrentPeriodNumber, dto.CurrentYearActuals)
            CalculateYearToDateMovements(params.CurrentPeriodNumber, dto.PreviousYearActuals)
            CalculateYearToDateMovements(params.CurrentPeriodNumber, dto.FutureYearActuals)
        Next

        ' DirectCast needs the returned IList to really be a List(Of TResult), or it throws
        ' InvalidCastException.
        Return DirectCast(result, List(Of TResult))
    End Function



    Protected Sub CalculateYearTotal(dto As BalancesDTO)
        dto.YearTotal = 0.0
        ' Sums Period01 to PeriodN by reflection, where N is the LASTPERIOD config value. With
        ' LASTPERIOD 12 and periods of 100 each, YearTotal is 1200; a null opening balance counts
        ' as 0, so ClosingYearBalance is also 1200.
        Dim endPeriod As Integer = CType(SageConfig.GetString("LASTPERIOD"), Integer)
        For i As Integer = 1 To endPeriod
            dto.YearTotal += dto.[GetType]().GetProperty("Period" & i.ToString("00")).GetValue(dto)
        Next
        dto.ClosingYearBalance = dto.YearTotal + If(dto.OpeningYearBalance, 0.0)
    End Sub

    Protected Sub CalculateYearToDateMovements(periodNumber As Short?, dto As BalancesDTO)
        dto.YearToDateBalance = 0.0
        dto.CurrentPeriodBalance = 0.0
        ' With periods 10, 20, 30 and period number 3, YearToDateBalance is 60 and
        ' CurrentPeriodBalance is 30. A null period number leaves both at 0.
        If periodNumber IsNot Nothing Then
            For i As Integer = 1 To periodNumber.Value
                dto.YearToDateBalance += dto.[GetType]().GetProperty("Period" & i.ToString("00")).GetValue(dto)
            Next
            dto.CurrentPeriodBalance = dto.[GetType]().GetProperty("Period" & periodNumber.Value.ToString("00")).GetValue(dto)
        End If
    End Sub

    Protected Overrides ReadOnly Property MasterTableName As String
        Get
            ' Actuals are read from the nlmastm table.
            Return FullTableName("nlmastm")
        End Get
    End Property
End Class
End Namespace
