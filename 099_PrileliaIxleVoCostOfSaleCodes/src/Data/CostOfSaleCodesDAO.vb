Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales
Imports Spring.Data.Generic

Namespace Data

    ''' <summary>
    ''' Cost of sale codes in stcosm, a row per sales and stock G/L category pair; cos_code, the two
    ''' categories together, is the key the sheet and the exists check use.
    ''' </summary>
    Public Class CostOfSaleCodesDAO
        Inherits MasterCodeDAO(Of CostOfSaleCodesDTO, CostOfSaleCodesBrowseDTO)

        ''' <summary>
        ''' The base is built for SageModules.Stock, the module under which FullTableName qualifies
        ''' stcosm for this DAO and its helper.
        ''' </summary>
        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>
        ''' This is the same qualified table that the query builders select from and that
        ''' CostOfSaleCodesDBHelper binds its columns to. Delete builds its statement against it.
        ''' </summary>
        Protected Overrides ReadOnly Property MasterTableName As String
            Get
                Return FullTableName(CostOfSaleCodesQueryBuilder.Table)
            End Get
        End Property

        ''' <summary>
        ''' The code must be the combined key, meaning the sales category followed by the stock
        ''' category, as CostOfSaleCodesDTO.Key builds it. It is passed as a parameter, not spliced
        ''' into the SQL. When no row has that cos_code, nothing is deleted.
        ''' </summary>
        Public Overrides Sub Delete(code As String)
            Dim parameters = CreateDbParametersBuilder()
            parameters.Create().Name("cos_code").Type(DbType.String).Value(code)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & MasterTableName & " where cos_code = @cos_code", parameters.GetParameters())
        End Sub

        ''' <summary>
        ''' One builder type serves both the full query and the browse query. Its AddColumns selects
        ''' every stcosm column, so BrowseMapper can read the three it needs by name.
        ''' </summary>
        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
            Return CreateQueryBuilder(Of CostOfSaleCodesQueryBuilder)()
        End Function

        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
            Return CreateQueryBuilder(Of CostOfSaleCodesQueryBuilder)()
        End Function

        ''' <summary>
        ''' The exists check looks up the same table by cos_code, so it matches on the combined key
        ''' rather than on either category alone.
        ''' </summary>
        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
            Return CreateQueryBuilder(Of CostOfSaleCodesExistsQueryBuilder)()
        End Function

        Protected Overrides Function CreateBrowseMapper() As IRowMapper(Of CostOfSaleCodesBrowseDTO)
            Return New BrowseMapper()
        End Function

        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of CostOfSaleCodesDTO)
            Return New CostOfSaleCodesDBHelper()
        End Function

        ''' <summary>
        ''' Each browse row keeps only the two categories and the description. Trailing spaces are
        ''' stripped from all three values.
        ''' </summary>
        Private Class BrowseMapper
            Implements IRowMapper(Of CostOfSaleCodesBrowseDTO)

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As CostOfSaleCodesBrowseDTO Implements IRowMapper(Of CostOfSaleCodesBrowseDTO).MapRow
                ' The implicit conversion requires the reader handed in to be a
                ' NullMappingDataReader. Any other reader makes the cast throw before a row is
                ' mapped.
                Dim row As Prilelia.API.Framework.Data.NullMappingDataReader = reader
                Return New CostOfSaleCodesBrowseDTO With {.SalesGLCategory = row.GetString("sales_nl_cat").TrimEnd(),
                    .StockGLCategory = row.GetString("stock_nl_cat").TrimEnd(), .Description = row.GetString("description").TrimEnd()}
            End Function
        End Class
    End Class

    Public Class CostOfSaleCodesDBHelper
        Inherits MasterDBHelper(Of CostOfSaleCodesDTO)

        ''' <summary>
        ''' Keys are DTO property names and values are stcosm columns. A new DTOField needs an entry
        ''' here, or it is not saved.
        ''' </summary>
        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
            Dim columns As New DTOToDBBindings From {
                {"SalesGLCategory", "sales_nl_cat"},
                {"StockGLCategory", "stock_nl_cat"},
                {"Description", "description"},
                {"CostOfSalesAccount", "cos_account"},
                {"SalesAccount", "sales_account"},
                {"StockAccount", "stock_account"}
            }
            ' Save status fields are taken out before the columns are grouped, so only the listed
            ' data columns reach the table group.
            ExcludeSaveStatusFields(columns)
            Dim bindings As New DTOToDBBindings()
            bindings.AddForGroup(FullTableName(CostOfSaleCodesQueryBuilder.Table), columns)
            Return bindings
        End Function

        Protected Overrides Function UpdateWhereCondition(tableName As String, masterTableDTO As CostOfSaleCodesDTO, paramsForChanges As MasterTablesUpdateResults) As String
            _UpdateDBParameterBuilder.Create().Name("cos_key").Type(DbType.String).Value(masterTableDTO.Key)
            Return "where cos_code = @cos_key"
        End Function
    End Class

    ''' <summary>
    ''' Table is shared by the exists builder, the DAO's MasterTableName and the helper's binding
    ''' group, so all of them address the same table.
    ''' </summary>
    Public Class CostOfSaleCodesQueryBuilder
        Inherits MasterDataExtQueryBuilderBase

        Public Const Table As String = "stcosm"

        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return Table
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return "cos_code"
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumnLength As Integer
            Get
                Return 6
            End Get
        End Property

        ''' <summary>
        ''' The star is qualified with the main table's full name, so every column of stcosm is
        ''' returned.
        ''' </summary>
        Protected Overrides Sub AddColumns()
            SelectColumns(MainTableFullName() & ".*")
        End Sub
    End Class

    ''' <summary>
    ''' The exists builder reads Table from CostOfSaleCodesQueryBuilder, so both builders use the
    ''' one table name.
    ''' </summary>
    Public Class CostOfSaleCodesExistsQueryBuilder
        Inherits MasterDataExistsQueryBuilderBase

        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return CostOfSaleCodesQueryBuilder.Table
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return "cos_code"
            End Get
        End Property
    End Class
End Namespace
