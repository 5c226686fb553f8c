' Builds the posting-code query on top of the nominal-code builder by overriding its hooks for
' where conditions, columns, main table and joins. The main table is aliased t1 and inner-joined
' to nlforcm on nominal_code, and the columns come from one fixed list. When CostCentreLevelDetail
' is set, only cost-centre-length codes are kept.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Interfaces
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Spring.Expressions

Public Class PostingCodeWhereBuilder : Inherits NominalCodeQueryBuilder

    Private _param As BudgetActualsDownloadParams
    Private _codes As List(Of String)

    Public Sub New(downloadParam As BudgetActualsDownloadParams, codes As List(Of String))
        _param = downloadParam
        _codes = codes
        ' A null list becomes empty, so _codes is never Nothing after construction.
        If _codes Is Nothing Then
            _codes = New List(Of String)
        End If
    End Sub

    Public Property StartAccountCode As String
    Public Property EndAccountCode As String
    Public Property StartCostCentre As String
    Public Property EndCostCentre As String
    Public Property ForceDetailOnly As Boolean
    Public Property CostCentreLevelDetail As Boolean
    Public Property TablePrefix As String


    Protected Overrides Sub AddWhereConditions()
        MyBase.AddWhereConditions()

        If CostCentreLevelDetail Then
            Dim ccLen = CodeStructureProvider.GetCostCentre()
            ' This uses the ODBC length escape. For example, if cost-centre codes are 4 long,
            ' "1234" is kept and "123456" is filtered out.
            Dim condition = New WhereClause("{fn length(nominal_code)}", Enums.Comparison.Equals, ccLen.CodeLength)
            _whereStatement.Add(condition)

        End If
    End Sub


    Protected Overrides Sub AddColumns()

        ' Splits the fixed list at each comma into the column names handed to SelectColumns.
        Dim ArrColumns() As String = BuildColumnList.Split(",")

        SelectColumns(ArrColumns)
    End Sub


    Protected Overrides ReadOnly Property MainTableName As String
        Get
            ' Appending the alias lets the t1-prefixed columns in the column list resolve, so a
            ' base name "X" becomes "X t1".
            Return MyBase.MainTableName + " t1"
        End Get
    End Property

    Protected Overrides Sub JoinMasterTables()

        ' Because this is an inner join, posting codes with no nlforcm row matching on
        ' nominal_code drop out of the result.
        Dim tranJoin = New JoinClause(Enums.JoinType.InnerJoin, FullTableNameFunc.Invoke("nlforcm"), "nominal_code", Enums.Comparison.Equals, Me.MainTableFullName(),
                                        "nominal_code")

        AddJoin(tranJoin)

    End Sub

    Private Function BuildColumnList() As String
        Return "kind,current_balance,period_actual01,period_actual02,period_actual03,period_actual04,period_actual05,period_actual06,period_actual07,period_actual08,period_actual09,period_actual10,period_actual11,period_actual12,
                t1.currency_code,kind,comments,direct_posting,credit_debit_ind,memo,alpha_code,status,analysis1,analysis2,analysis3,line_number,archive_period,revalue,summary_posting,spare,base_amount01,base_amount02,base_amount03,
                base_amount04,base_amount05,base_amount06,base_amount07,base_amount08,base_amount09,base_amount10,base_amount11,base_amount12,budget_code, t2.description as buddesc,t1.nominal_code ,t1.description as pcdesc"
    End Function


End Class
