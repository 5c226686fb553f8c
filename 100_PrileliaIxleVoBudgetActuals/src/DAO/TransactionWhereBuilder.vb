' Builds the SELECT over nltranm, keyed on posting_code, for a single TransactionRange. A
' non-empty CodeList filters by posting code or cost centre. Without one, the post code, cost
' centre and account code ranges apply, and the last two only when NLCCSTR is configured. Year,
' transaction group and period filters are added on both paths. No tables are joined, so column
' names are left unqualified.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common

Namespace DAO
Public Class TransactionWhereBuilder
    Inherits NominalCodeQueryBuilder

    Private _MainTableName As String = "nltranm"
    Private _KeyColumn As String = "posting_code"

    Sub New()

    End Sub
    ''' <summary>
    ''' The codes argument is not stored, and only the range becomes Param.
    ''' </summary>
    Sub New(downloadParam As TransactionRange, codes As List(Of String))
        Param = downloadParam

    End Sub


    Public Property Param As TransactionRange
    ''' <summary>
    ''' The base class conditions are added first, and these are appended after them.
    ''' </summary>
    Protected Overrides Sub AddWhereConditions()
        MyBase.AddWhereConditions()
        ' A Nothing or empty CodeList falls through to the range filters.
        If Param.CodeList IsNot Nothing AndAlso Param.CodeList.Count > 0 Then
            If Param.CodeListType = CodeListType.PostingCode Then
                _whereStatement.Add(New WhereClause(KeyColumn, Comparison.ContainedInList, Param.CodeList.Select(Function(c) c.Code).ToList()))

            ElseIf Param.CodeListType = CodeListType.CostCentre Then
                Dim costCenterStruct = CodeStructureProvider.GetCostCentre()
                ' With cost centre codes, only rows whose posting_code is exactly a cost centre
                ' long are kept. With a cost centre length of 2, posting_code must be 2 characters
                ' and in the list.
                Dim whereCost = New QueryBuilder.WhereClause($"{{fn length({KeyColumn})}}", Enums.Comparison.EqualTo, costCenterStruct.CodeLength)
                _whereStatement.Add(whereCost)
                _whereStatement.Add(New WhereClause(KeyColumn, Comparison.ContainedInList, Param.CodeList.Select(Function(c) c.Code).ToList()))

            End If
        Else
            ' A range applies only when both ends are given, and equal ends become a single
            ' equality test.
            If (Not String.IsNullOrWhiteSpace(Param.StartPostCode) AndAlso Not String.IsNullOrWhiteSpace(Param.EndPostCode)) Then
                If Param.StartPostCode = Param.EndPostCode Then
                    _whereStatement.Add(New WhereClause(KeyColumn, Comparison.EqualTo, Param.StartPostCode))
                Else
                    Dim whereStartPostCode = New WhereClause(KeyColumn, Comparison.GreaterThanEqualTo, Param.StartPostCode)
                    Dim whereEndPostCode = New WhereClause(KeyColumn, Comparison.LessThanEqualTo, Param.EndPostCode)
                    _whereStatement.Add(whereStartPostCode)
                    _whereStatement.Add(whereEndPostCode)
                End If
            End If
            ' The cost centre and account filters are skipped entirely when the NLCCSTR setting is
            ' blank.
            If Not String.IsNullOrWhiteSpace(SageConfig.GetString("NLCCSTR")) Then
                If (Not String.IsNullOrWhiteSpace(Param.StartCostCentre) AndAlso Not String.IsNullOrWhiteSpace(Param.EndCostCentre)) Then
                    ' The cost centre is the leading CodeLength characters of posting_code.
                    Dim exp = $"{{fn substring({KeyColumn},1,{CodeStructureProvider.GetCostCentre().CodeLength})}}"
                    If Param.StartCostCentre = Param.EndCostCentre Then
                        Dim whereStartCC = New WhereClause(exp, Comparison.EqualTo, Param.StartCostCentre)
                        _whereStatement.Add(whereStartCC)
                    Else
                        Dim whereStartCC = New WhereClause(exp, Comparison.GreaterThanEqualTo, Param.StartCostCentre)
                        Dim whereEndCC = New WhereClause(exp, Comparison.LessThanEqualTo, Param.EndCostCentre)
                        _whereStatement.Add(whereStartCC)
                        _whereStatement.Add(whereEndCC)
                    End If

                End If

                If (Not String.IsNullOrWhiteSpace(Param.StartAccountCode) AndAlso Not String.IsNullOrWhiteSpace(Param.EndAccountCode)) Then
                    ' The account element sits after the posting code elements. With ElementsUsed
                    ' of 2, the filter tests element3.
                    Dim elementOffset = CType(CodeStructureProvider.GetPostingCode(), StructuredCode).ElementsUsed
                    If Param.StartAccountCode = Param.EndAccountCode Then
                        Dim whereStartacc = New WhereClause($"element{elementOffset + 1}", Comparison.EqualTo, Param.StartAccountCode)
                        _whereStatement.Add(whereStartacc)
                    Else
                        Dim whereStartacc = New WhereClause($"element{elementOffset + 1}", Comparison.GreaterThanEqualTo, Param.StartAccountCode)
                        Dim whereEndcc = New WhereClause($"element{elementOffset + 1}", Comparison.LessThanEqualTo, Param.EndAccountCode)
                        _whereStatement.Add(whereStartacc)
                        _whereStatement.Add(whereEndcc)
                    End If
                End If

            End If

        End If

        If (Not String.IsNullOrWhiteSpace(Param.NLYear)) Then
            Dim whereYear = New WhereClause($"nlyear", Comparison.EqualTo, Param.NLYear)
            _whereStatement.Add(whereYear)
        End If

        If (Not String.IsNullOrWhiteSpace(Param.TransactionGroup)) Then
            Dim whereGroup = New WhereClause($"transaction_group", Comparison.EqualTo, Param.TransactionGroup)
            _whereStatement.Add(whereGroup)

        End If

        ' Both period ends are needed, and the comparison is between strings on trans_period.
        If (Not String.IsNullOrWhiteSpace(Param.StartTransPeriod) AndAlso Not String.IsNullOrWhiteSpace(Param.EndTransPeriod)) Then
            Dim whereStartPeriod = New WhereClause($"trans_period", Comparison.GreaterThanEqualTo, Param.StartTransPeriod)
            Dim whereEndPeriod = New WhereClause($"trans_period", Comparison.LessThanEqualTo, Param.EndTransPeriod)
            _whereStatement.Add(whereStartPeriod)
            _whereStatement.Add(whereEndPeriod)
        End If


    End Sub

    Protected Overrides Sub AddColumns()
        ' The column list has no spaces, so splitting on commas yields exact names. The mapper
        ' reads by name, so their order does not matter.
        Dim columns = BuildColumnList().Split(",")

        SelectColumns(columns)
    End Sub

    Protected Overrides Function MainTableFullName() As String
        Return MyBase.MainTableFullName()
    End Function

    Protected Overrides ReadOnly Property MainTableName As String
        Get
            Return _MainTableName
        End Get
    End Property

    Public Overrides ReadOnly Property KeyColumn As String
        Get
            Return _KeyColumn
        End Get
    End Property

    ''' <summary>
    ''' No joins are made, which keeps the unqualified column names unambiguous.
    ''' </summary>
    Protected Overrides Sub JoinMasterTables()
        'do nothing
    End Sub

    Private Function BuildColumnList() As String

        Return $"analysis_code1,analysis_code2,analysis_code3,journal_date,journal_desc," &
               $"journal_number,origin,post_date,posting_code,transaction_date," &
               $"trans_period,transaction_group,vat_code,journal_amount,nlyear,batch_reference"
    End Function
End Class
End Namespace
