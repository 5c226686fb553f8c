' Shared data access for GL codes, plus the three account code query builders it drives. GLCodeDAO
' copies its code structure provider and detail-only flag into each query builder it creates, and
' copies the flag again into the browse builder just before browse SQL is built. The data, browse
' and exists builders each switch between the nlaccm table keyed by account_code and the nlmastm
' table keyed by nominal_code through ForceUseNLMast, which has to be set before the query is
' generated. With detail-only on, the data and browse builders keep only codes whose length equals
' the full account code length.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL

    Public MustInherit Class GLCodeDAO(Of T As {New, BaseFinancialCodeDTO}, TDownload As NLPCDownloadDTO)
        Inherits MasterCodeDAO(Of T, TDownload)
        Implements IGLCodeDAO(Of T, TDownload)

        Public Property CodeStructureProvider As CodeStructureProvider Implements IGLCodeDAO(Of T, TDownload).CodeStructureProvider

        ''' <summary>
        ''' When true, only codes of the full depth of the nominal code will be returned
        ''' </summary>
        ''' <remarks>This will set in accordance to license level for GL codes. (General = Detail only, Standard = All codes)</remarks>
        Protected _detailOnly As Boolean = True

        Public Sub New()
            MyBase.New(SageModules.Finance)

        End Sub

        ''' <summary>
        ''' Read-only here; a subclass changes it by assigning _detailOnly, as
        ''' AccountCodeNotDetailOnlyDAO does in its constructor.
        ''' </summary>
        Protected ReadOnly Property DetailOnly As Boolean
            Get
                Return _detailOnly
            End Get
        End Property

        Protected Overrides Sub BeforeCreateBrowseSQL(masterDataQueryBuilderBase As MasterDataQueryBuilderBase)
            ' Any browse builder reaching this must derive from GLCodeBrowseQueryBuilder,
            ' otherwise CType throws InvalidCastException.
            Dim builder = CType(masterDataQueryBuilderBase, GLCodeBrowseQueryBuilder)
            builder.DetailOnly = DetailOnly

            MyBase.BeforeCreateBrowseSQL(masterDataQueryBuilderBase)
        End Sub

        Protected Overrides Function CreateQueryBuilder(Of TQueryBuilder As {New, SageQueryBuilder})() As TQueryBuilder
            Dim builder = MyBase.CreateQueryBuilder(Of TQueryBuilder)()
            ' Casting through Object lets a generic TQueryBuilder be converted to the interface. A
            ' builder type that does not implement IGLCodeQueryBuilder fails here with
            ' InvalidCastException at run time.
            Dim glBuilder = DirectCast(CType(builder, Object), IGLCodeQueryBuilder)
            glBuilder.CodeStructureProvider = CodeStructureProvider
            glBuilder.DetailOnly = DetailOnly

            Return builder
        End Function

    End Class

    ' parent for other classes if further variations on Account Code emerge
    Public Class AccountCodeQueryBuilder
        Inherits GLCodeQueryBuilder
        Public Sub New()
        End Sub

        Public Sub New(forceNLMast As Boolean)
            ForceUseNLMast = forceNLMast
        End Sub

        Public Property ForceUseNLMast As Boolean = False ' Need the capability to use nlmastm instead of nlaccm

        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return If(ForceUseNLMast, "nominal_code", "account_code")
            End Get
        End Property

        ''' <summary>
        ''' Selects all columns of the main table rather than a fixed list, so the same builder
        ''' serves both the nlaccm and nlmastm layouts.
        ''' </summary>
        Protected Overrides Sub AddColumns()
            Dim fields As New List(Of String)
            fields.Add($"{MainTableFullName()}.*")
            SelectColumns(fields.ToArray())
        End Sub

        Protected Overrides Sub AddWhereConditions()
            MyBase.AddWhereConditions()

            If DetailOnly Then
                Dim accountCodeStruct = CodeStructureProvider.GetAccountCode()
                ' Needs CodeStructureProvider to be set, which GLCodeDAO does on creation. The
                ' doubled braces emit ODBC's {fn length(...)} escape. If the account code length
                ' is 8, a 5-character summary code fails the filter and only 8-character codes
                ' remain.
                Dim whereLength As New WhereClause($"{{fn length({KeyColumn})}}", Enums.Comparison.Equals, accountCodeStruct.CodeLength)
                _whereStatement.Add(whereLength)
            End If
        End Sub

        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return If(ForceUseNLMast, "nlmastm", "nlaccm")
            End Get
        End Property
    End Class

    Public Class AccountCodeBrowseQueryBuilder
        Inherits GLCodeBrowseQueryBuilder

        Public Property ForceUseNLMast As Boolean = False ' Need the capability to use nlmastm instead of nlaccm

        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return If(ForceUseNLMast, "nlmastm", "nlaccm")
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return If(ForceUseNLMast, "nominal_code", "account_code")
            End Get
        End Property

        Public Sub New(forceNLMast As Boolean)
            ForceUseNLMast = forceNLMast
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Sub AddWhereConditions()
            MyBase.AddWhereConditions()
            If DetailOnly Then
                Dim accountCodeStruct = CodeStructureProvider.GetAccountCode()
                ' Same full-length filter as AccountCodeQueryBuilder, applied to browse results.
                Dim whereLength As New WhereClause($"{{fn length({KeyColumn})}}", Enums.Comparison.Equals, accountCodeStruct.CodeLength)
                _whereStatement.Add(whereLength)
            End If
        End Sub

        ''' <summary>
        ''' The build column is selected only for nlaccm, matching AccountCodeDownloadMapper, which
        ''' reads build only when its own ForceUseNLMast is false. If this builder skips build while
        ''' the mapper's flag is false, the mapper reads a column the query did not select.
        ''' </summary>
        Protected Overrides Sub AddColumns()
            Dim cols = New List(Of String) _
                From {KeyColumn, "description", "kind", "direct_posting"}

            If Not ForceUseNLMast Then
                cols.Add("build")
            End If

            SelectColumns(cols)
        End Sub
    End Class

    Public Class AccountCodeExistQueryBuilder
        Inherits GLCodeExistsQueryBuilder

        Public Property ForceUseNLMast As Boolean = False ' Need the capability to use nlmastm instead of nlaccm

        Public Sub New(forceNLMast As Boolean)
            ForceUseNLMast = forceNLMast
        End Sub

        Public Sub New()
        End Sub
        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return If(ForceUseNLMast, "nlmastm", "nlaccm")
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return If(ForceUseNLMast, "nominal_code", "account_code")
            End Get
        End Property
    End Class

End Namespace
