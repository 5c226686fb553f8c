Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common.Policies
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Generic

Namespace DAO
Public Class BudgetActualsDAO
    Inherits PostingCodeActualsDAO(Of BudgetActualsDTO)
    Implements IBudgetActualsDAO

    ''' <summary>
    ''' Set on each Download call and read by the string overload of AddRestrictions, so that
    ''' overload relies on Download having run first; DirectCast throws InvalidCastException when
    ''' the params passed in are not a BudgetActualsDownloadParams.
    ''' </summary>
    Private _currentParam As BudgetActualsDownloadParams

    Public Property BudgetsDAO() As IBudgetsDAO


    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of BudgetActualsDTO)
        Return New BudgetActualsDBHelper
    End Function

    Public Overloads Overrides Function Download(params As PostingCodeActualsParams) As List(Of BudgetActualsDTO)
        _currentParam = DirectCast(params, BudgetActualsDownloadParams)
        If (_currentParam.Budgets IsNot Nothing) Then
            ' The first non-blank budget code becomes InitialBudgetCode before the base query
            ' runs. For example, Budgets {" ", "B1", "B2"} gives "B1". If every entry is blank,
            ' InitialBudgetCode is left as it was.
            If _currentParam.Budgets.Where(Function(b) Not String.IsNullOrWhiteSpace(b)).Count > 0 Then
                params.InitialBudgetCode = _currentParam.Budgets.Where(Function(b) Not String.IsNullOrWhiteSpace(b)).First()
            End If
        End If
        Dim result As List(Of BudgetActualsDTO) = MyBase.Download(params)

        ' Budget rows are attached only when a budget list was given; each returned DTO costs one
        ' BudgetsDAO query.
        If _currentParam.Budgets IsNot Nothing Then
        For Each dto As BudgetActualsDTO In result
            'accessing DAO
            dto.Budgets = Me.BudgetsDAO.GetBudgetForPostingCodes(dto.Code, _currentParam.Budgets)

            'calculates the Yeartotal column using PeriodXX columns
            Dim c As Integer = 1
            For Each b As ActualsBudgetDTO In dto.Budgets
                ' ArrayOffset numbers the budgets 1, 2, 3… in the order the budget query returned
                ' them, which need not match the order of the Budgets list.
                b.ArrayOffset = c
                c += 1
                ' Budget base amounts get the same year-total and year-to-date calculation that
                ' the base Download applies to the actuals.
                CalculateYearTotal(b.BaseAmounts)
                CalculateYearToDateMovements(params.CurrentPeriodNumber, b.BaseAmounts)
            Next
        Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Each batch overwrites params.NominalCodes, so the caller's params object is left holding the
    ''' last batch's codes.
    ''' </summary>
    Public Function DownloadFromList(params As BudgetActualsDownloadParams, codes As List(Of CodeListItem)) As List(Of BudgetActualsDTO) Implements IBudgetActualsDAO.DownloadFromList
        Dim result As New List(Of BudgetActualsDTO)()
        'split the list of codes into lists with max 200 items
        For Each item In SplitList(codes, 200)
            'download next batch of codes
            params.NominalCodes = item.Select(Function(n) n.Code).ToList()
            Dim dtos As List(Of BudgetActualsDTO) = Download(params)
            For Each dto As BudgetActualsDTO In dtos
                ' SourceID is the Position of the batch item whose trimmed code matches
                ' case-insensitively; First throws InvalidOperationException if no item matches.
                dto.SourceID = item.First(Function(n) String.Equals(n.Code.Trim(), dto.Code.Trim(), StringComparison.OrdinalIgnoreCase)).Position
            Next
            result.AddRange(dtos)
        Next
        Return result
    End Function

    Protected Overrides Sub AddRestrictions(qb As SageQueryBuilder)

        MyBase.AddRestrictions(qb)

    End Sub

    Protected Overrides Sub AddRestrictions(sql As String)
        MyBase.AddRestrictions(sql)
        If Not String.IsNullOrWhiteSpace(_currentParam.AdditionalSQLCondition) Then
            sql += String.Format(" and {0}", _currentParam.AdditionalSQLCondition)
        End If
    End Sub

    ' Function to split the list in batches of the given size
    Private Shared Iterator Function SplitList(Of T)(items As List(Of T), size As Integer) As IEnumerable(Of List(Of T))
        ' Yields consecutive slices of the list: 450 items with size 200 give 0–199, 200–399, and
        ' 400–449 (50 items). An empty list yields nothing.
        For i As Integer = 0 To items.Count - 1 Step size
            Yield items.GetRange(i, Math.Min(size, items.Count - i))
        Next
    End Function
End Class
End Namespace
