' Reads and inserts rows of the stunitpm table, which holds conversions for one warehouse and
' product, keyed by warehouse, product, base unit and converted unit. GetData builds a
' parameterised select and hands the row to STUnitPRowMapper, which fills an STUnitPDTO by column
' name. Insert binds every DTO field as a parameter and writes one row. Both resolve the table
' through FullTableName, which the constructor ties to the Distribution module.
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Spring.Data
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Types

Namespace Data.ST
Public Class STUnitPDAO
    Inherits SageBaseDAO
    Implements ISTUnitPDAO

    Public Sub New()
        MyBase.New(SageModules.Distribution)
    End Sub

    ' Return a specific entry item
    <Spring.Caching.CacheResult("NonExpiringCache", "'Warehouse=' + #warehouse + 'Product=' + #product +' and BaseName=' + #baseName + ' and ConvertedUnit=' + #convertedUnit")> _
    Public Function GetData(ByVal warehouse As String, ByVal product As String, ByVal baseName As String, ByVal convertedUnit As String) As STUnitPDTO Implements ISTUnitPDAO.GetData

        ' When the Spring caching advice is applied, the result is cached under a key built from
        ' all four arguments. Each warehouse, product and unit combination is stored separately,
        ' and a cache hit skips this body, including the DataAccessed increment below.
        Dim strSQL As String = "select base_name, converted_unit, warehouse, product,  alt_unit, conv_method, conv_factor, from_min_break, to_min_break " & _
          "from " & Me.FullTableName("stunitpm") & _
          " where warehouse = @warehouse and product = @product and base_name = @baseName " & _
          " and converted_unit = @convertedUnit"
        Dim dbParameterBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
        ' Sizes 2, 20, 10 and 10 set the parameter widths of the four key columns. Values are
        ' passed as given, not trimmed as in Insert.
        dbParameterBuilder.Create().Name("warehouse").Type(DbType.String).Size(2).Value(warehouse)
        dbParameterBuilder.Create().Name("product").Type(DbType.String).Size(20).Value(product)
        dbParameterBuilder.Create().Name("baseName").Type(DbType.String).Size(10).Value(baseName)
        dbParameterBuilder.Create().Name("convertedUnit").Type(DbType.String).Size(10).Value(convertedUnit)
        ' The counter is incremented before the query runs, so a read that then fails is still
        ' counted.
        DataAccessed += 1
        Return AdoTemplate.QueryForObject(Of STUnitPDTO)(CommandType.Text, strSQL, New STUnitPRowMapper(), dbParameterBuilder.GetParameters())
    End Function

    ''' <summary>
    ''' Every string field is trimmed of trailing spaces before binding, so any of those fields left
    ''' as Nothing raises a NullReferenceException before the insert runs.
    ''' </summary>
    Public Sub Insert(ByVal stUnitP As STUnitPDTO) Implements ISTUnitPDAO.Insert
        Dim strSQL As String = ""
        Dim dbParametersBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
        With dbParametersBuilder
            .Create().Name("alt_unit").Type(DbType.String).Value(stUnitP.AltUnit.TrimEnd())
            .Create().Name("base_name").Type(DbType.String).Value(stUnitP.BaseName.TrimEnd())
            .Create().Name("conv_factor").Type(DbType.Double).Value(stUnitP.ConvFactor)
            .Create().Name("conv_method").Type(DbType.String).Value(stUnitP.ConvMethod.TrimEnd())
            .Create().Name("converted_unit").Type(DbType.String).Value(stUnitP.ConvertedUnit.TrimEnd())
            .Create().Name("from_min_break").Type(DbType.Double).Value(stUnitP.FromMinBbreak)
            .Create().Name("product").Type(DbType.String).Value(stUnitP.Product.TrimEnd())
            .Create().Name("to_min_break").Type(DbType.Double).Value(stUnitP.ToMinBreak)
            .Create().Name("warehouse").Type(DbType.String).Value(stUnitP.warehouse.TrimEnd())
        End With
        ' Columns and placeholders are listed in the same order. Adding a field means adding a
        ' parameter above, a column here and a placeholder in the matching position.
        strSQL = "INSERT INTO " & Me.FullTableName("stunitpm") & _
            " (alt_unit,base_name,conv_factor,conv_method,converted_unit,from_min_break,product,to_min_break,warehouse)" & _
            " VALUES (@alt_unit,@base_name,@conv_factor,@conv_method,@converted_unit,@from_min_break,@product,@to_min_break,@warehouse)"
        AdoTemplate.ExecuteNonQuery(CommandType.Text, strSQL, dbParametersBuilder.GetParameters())
    End Sub

End Class

''' <summary>
''' Friend visibility lets other types in this assembly reuse the same column mapping.
''' </summary>
Friend Class STUnitPRowMapper
    Implements IRowMapper(Of STUnitPDTO)

    Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As STUnitPDTO Implements IRowMapper(Of STUnitPDTO).MapRow
        ' reader passed in the argument is actually of more specific type
        ' that allows use of column names instead of ordinals
        Dim dataReader As NullMappingDataReader = CType(reader, NullMappingDataReader)
        ' The cast above throws InvalidCastException if the template supplies any other reader
        ' type. The name-based getters below depend on it.
        Dim stUnitP As New STUnitPDTO
        stUnitP.warehouse = dataReader.GetString("warehouse")
        stUnitP.Product = dataReader.GetString("product")
        stUnitP.BaseName = dataReader.GetString("base_name")
        stUnitP.ConvertedUnit = dataReader.GetString("converted_unit")
        stUnitP.AltUnit = dataReader.GetString("alt_unit")
        stUnitP.ConvMethod = dataReader.GetString("conv_method")
        stUnitP.ConvFactor = dataReader.GetDouble("conv_factor")
        stUnitP.FromMinBbreak = dataReader.GetDouble("from_min_break")
        stUnitP.ToMinBreak = dataReader.GetDouble("to_min_break")
        Return stUnitP

    End Function

End Class
End Namespace
