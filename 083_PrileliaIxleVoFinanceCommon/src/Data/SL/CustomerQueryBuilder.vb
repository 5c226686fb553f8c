' Builds the SQL that reads customers. The full builder left-joins the customer master to its
' extension tables by customer code. The exists builder supplies only the master table and key,
' and the browse builder selects a short address list sorted by alpha. The full builder's output
' depends on UseDA0370, which must be set before BuildQuery, since that method runs Build and then
' the base query assembly.
Imports System.Collections.Generic
Imports System.Linq
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL


Namespace Data.SL
    Public Class CustomerQueryBuilder
        Inherits MasterDataExtQueryBuilderBase


        ''' <summary>
        ''' Set by CustomerDAO from ProjectConfig.DA0370; it controls both the GM join and the
        ''' vat_register column, which must appear together.
        ''' </summary>
        Public Property UseDA0370 As Boolean

#Region "Required Properties"

        Protected Overrides ReadOnly Property MainTableName As String = "slcustm"

        Public Overloads Overrides ReadOnly Property KeyColumn As String = "customer"
        ''' <summary>
        ''' Matches the size-8 customer parameters used in CustomerDAO.Delete.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property KeyColumnLength As Integer = 8
#End Region

        Sub New()

        End Sub


#Region "Constructors"
        Public Sub New(useProject As Boolean)
        End Sub

        Public Sub New(fullTableNameFunc As Func(Of String, String))
            MyBase.New(fullTableNameFunc)

        End Sub
#End Region

#Region "Build Query"

#Region "Project Database"


#Region "SQL crap"

        ''' <summary>
        ''' Each access resolves the name again through FullTableNameFunc.
        ''' </summary>
        Public ReadOnly Property SlCustm
            Get
                Return FullTableNameFunc("slcustm")
            End Get
        End Property


        Public ReadOnly Property SlCustPm
            Get
                Return FullTableNameFunc("slcustpm")
            End Get
        End Property

        Public ReadOnly Property SlCustEum
            Get
                Return FullTableNameFunc("slcusteum")
            End Get
        End Property

        Public ReadOnly Property SlCustEm
            Get
                Return FullTableNameFunc("slcustem")
            End Get
        End Property

        Public ReadOnly Property SlCustGm
            Get
                Return FullTableNameFunc("slcustgm")
            End Get
        End Property

#End Region

        Protected Function FullField(ByVal field As String) As String
            Return SlCustm & "." & field
        End Function


        ''' <summary>
        ''' Runs the clause steps in a fixed order: FROM slcustm, the left joins, the column list,
        ''' the WHERE conditions, then ORDER BY.
        ''' </summary>
        Protected Overridable Sub Build()
            SelectFromTables(SlCustm)

            AddJoins()

            AddColumns()

            AddWhereConditions()

            AddOrderBy()
        End Sub


#End Region


#Region "Columns"

        ''' <summary>
        ''' Takes slcustm and slcustem whole but only one column each from PM and EUM. Because the
        ''' joins are left joins, a customer with no extension row is still returned, with NULLs in
        ''' those columns.
        ''' </summary>
        Protected Overrides Sub AddColumns()
            Dim columnList = New List(Of String)
            columnList.Add(SlCustm & ".*")
            'Other PM columns....
            columnList.Add(SlCustPm & ".partial_release")

            'Get Eum alt_currcode
            columnList.Add(SlCustEum & ".alt_currcode")

            'Get EM Columns
            columnList.Add(SlCustEm & ".*")

            If UseDA0370 Then
                'Just to be safe, instead of Select *
                columnList.Add(SlCustGm & ".vat_register")
            End If

            SelectColumns(columnList)

        End Sub

        ''' <summary>
        ''' Adds the sort by customer code only when CodeList is Nothing; a key-list query gets no
        ''' ORDER BY from here.
        ''' </summary>
        Protected Overloads Sub AddOrderBy()
            If CodeList Is Nothing Then
                AddOrderBy(SlCustm & ".customer", Sorting.Ascending)
            End If
        End Sub

#End Region


#Region "Joins"

        ''' <summary>
        ''' Lets the base request joins through the same AddJoins that Build calls.
        ''' </summary>
        Protected Overrides Sub JoinMasterTables()
            AddJoins()
        End Sub

        ''' <summary>
        ''' Each extension table is left-joined to slcustm on customer = customer.
        ''' </summary>
        Protected Sub AddJoins()
            Dim join = New JoinClause(JoinType.LeftJoin, SlCustPm, SlCustm)
            join.ColumnList.Add(New JoinColumn("customer", "customer"))
            AddJoin(join)

            Dim joinEUM = New JoinClause(JoinType.LeftJoin, SlCustEum, SlCustm)
            joinEUM.ColumnList.Add(New JoinColumn("customer", "customer"))
            AddJoin(joinEUM)

            Dim joinEM = New JoinClause(JoinType.LeftJoin, SlCustEm, SlCustm)
            joinEM.ColumnList.Add(New JoinColumn("customer", "customer"))
            AddJoin(joinEM)

            If UseDA0370 Then
                Dim joinGM = New JoinClause(JoinType.LeftJoin, SlCustGm, SlCustm)
                joinGM.ColumnList.Add(New JoinColumn("customer", "customer"))
                AddJoin(joinGM)
            End If

        End Sub

#End Region
#End Region

        ''' <summary>
        ''' Shadows the base BuildQuery so that Build runs first. A call made through a base-typed
        ''' reference reaches the base method and skips Build.
        ''' </summary>
        Public Overloads Function BuildQuery() As String

            Build()

            Return MyBase.BuildQuery()

        End Function


    End Class

    ''' <summary>
    ''' Supplies only the master table and key column.
    ''' </summary>
    Public Class CustomerExistQueryBuilder
        Inherits MasterDataExistsQueryBuilderBase

#Region "Required Properties"

        Protected Overrides ReadOnly Property MainTableName As String = "slcustm"

        Public Overloads Overrides ReadOnly Property KeyColumn As String = "customer"

#End Region


    End Class

    Public Class CustomerBrowseQueryBuilder
        Inherits MasterDataQueryBuilderBase

#Region "Required Properties"

        Protected Overrides ReadOnly Property MainTableName As String = "slcustm"

        Public Overloads Overrides ReadOnly Property KeyColumn As String = "customer"

#End Region

        Protected Overrides Sub AddColumns()
            ' All column names are passed as one comma-separated string in a single array element,
            ' not as separate items.
            SelectColumns({"customer,name,alpha,address1,address2,address3,address4,address5, address6"})
        End Sub

        ''' <summary>
        ''' Orders the browse list by the alpha column instead of by customer code.
        ''' </summary>
        Public Overrides Sub AddOrderBy()
            AddOrderBy(MainTableName & ".alpha", Sorting.Ascending)
        End Sub
    End Class


End Namespace
