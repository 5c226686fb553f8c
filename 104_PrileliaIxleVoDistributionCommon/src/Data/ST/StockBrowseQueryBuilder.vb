Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Spring.Data.Generic

Namespace Data.ST
    ''' <summary>
    ''' The stock item browse: warehouse and product with the columns of StockCodeBrowseDTO.
    ''' </summary>
    Public Class StockBrowseQueryBuilder
        Inherits MasterDataQueryBuilderBase

        ''' <summary>
        ''' Browse rows come from stockm alone, one for each warehouse and product pair.
        ''' </summary>
        Protected Overrides ReadOnly Property MainTableName As String
            Get
                Return "stockm"
            End Get
        End Property

        ''' <summary>
        ''' Only product is named as the key column, even though the same product can appear in
        ''' several warehouses.
        ''' </summary>
        Public Overrides ReadOnly Property KeyColumn As String
            Get
                Return "product"
            End Get
        End Property

        Protected Overrides Sub AddColumns()
            ' StockCodeBrowseMapper reads each of these columns by name. A field added to the
            ' mapper needs its column listed here too.
            SelectColumns("warehouse", "product", "alpha", "description", "bin_number", "analysis_a", "analysis_b", "analysis_c", "unit_code")
        End Sub
    End Class

    ''' <summary>
    ''' Maps a stock browse row; the stock code is the warehouse followed by the product.
    ''' </summary>
    Public Class StockCodeBrowseMapper
        Implements IRowMapper(Of StockCodeBrowseDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As StockCodeBrowseDTO Implements IRowMapper(Of StockCodeBrowseDTO).MapRow
            ' DirectCast throws InvalidCastException unless the reader passed in is a
            ' NullMappingDataReader.
            Dim row As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
            ' Values are not trimmed, so padding in warehouse stays inside StockCode. For example,
            ' warehouse "01" and product "ABC" give "01ABC".
            Return New StockCodeBrowseDTO With {
                .StockCode = row.GetString("warehouse") & row.GetString("product"),
                .AlphaCode = row.GetString("alpha"),
                .Description = row.GetString("description"),
                .BinNumber = row.GetString("bin_number"),
                .GroupA = row.GetString("analysis_a"),
                .GroupB = row.GetString("analysis_b"),
                .GroupC = row.GetString("analysis_c"),
                .Unit = row.GetString("unit_code")}
        End Function
    End Class
End Namespace
