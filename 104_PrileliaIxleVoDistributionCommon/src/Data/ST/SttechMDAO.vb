' Provides lookups of stock unit data. STUnitCDAO reads one unit conversion from "stunitcm" by
' base name and converted unit, and STUnitDDAO reads one unit, or all units, from "stunitdm". The
' two single-row lookups carry Spring CacheResult attributes on "NonExpiringCache". Once the cache
' advice applies, a repeated key is answered without a query, and DataAccessed rises only when the
' method body runs. Each DAO hands its rows to a Friend row mapper declared beside it.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data

Namespace Data.ST
    ''' <summary>
    ''' Class to provide data access to the STUNITCM file.
    ''' </summary>
    Public Class STUnitCDAO
        Inherits SageBaseDAO
        Implements ISTUnitCDAO

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>
        ''' Gets the specified unit conversion from the database.
        ''' </summary>
        ''' <param name="baseName">The base unit name.</param>
        ''' <param name="unitCode">The converted unit code.</param>
        ''' <returns>The specific unit conversion.</returns>
        <Spring.Caching.CacheResult("NonExpiringCache", "'BaseName=' + #baseName + ' and unitCode=' + #unitCode")>
        Public Function GetConversion(baseName As String, unitCode As String) As STUnitCDTO Implements ISTUnitCDAO.GetConversion

            ' The cache key is built from both arguments, so "KG" and "G" give 'BaseName=KG and
            ' unitCode=G' and each pair is cached separately. Only the six columns the mapper
            ' reads are selected.
            Dim sql = "select base_name, converted_unit, conv_factor, conv_method, from_min_break, to_min_break " &
                        " from " & FullTableName("stunitcm") &
                        " where base_name = @baseName and converted_unit = @unitCode"

            Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
            With builder
                ' Both key parameters are declared with size 10 and bound untrimmed.
                .Create.Name("baseName").Type(DbType.String).Size(10).Value(baseName)
                .Create.Name("unitCode").Type(DbType.String).Size(10).Value(unitCode)
            End With
            ' Counts runs of the query body; a result served from the cache skips this line.
            DataAccessed += 1

            ' If no conversion matches, Spring's EmptyResultDataAccessException passes through to
            ' the caller, unlike STUnitDDAO.GetData(unitCode), which turns it into Nothing.
            Return AdoTemplate.QueryForObject(
                CommandType.Text,
                sql,
                New STUnitCRowMapper,
                builder.GetParameters)

        End Function

    End Class

    Friend Class STUnitCRowMapper
        Implements IRowMapper(Of STUnitCDTO)

        ''' <summary>
        ''' Reads conv_factor and the two minimum-break columns as Double, and the rest as strings.
        ''' </summary>
        Public Function MapRow(reader As IDataReader, rowNum As Integer) As STUnitCDTO Implements IRowMapper(Of STUnitCDTO).MapRow

            Dim nullMapReader As API.Framework.Data.NullMappingDataReader = reader

            Return New STUnitCDTO() With {.BaseName = nullMapReader.GetString("base_name"),
                                            .ConvertedUnit = nullMapReader.GetString("converted_unit"),
                                            .ConvFactor = nullMapReader.GetDouble("conv_factor"),
                                            .ConvMethod = nullMapReader.GetString("conv_method"),
                                            .FromMinBreak = nullMapReader.GetDouble("from_min_break"),
                                            .ToMinBreak = nullMapReader.GetDouble("to_min_break")
                                         }

        End Function

    End Class

    ''' <summary>
    ''' Class to provide data access to the STUNITDM file.
    ''' </summary>
    Public Class STUnitDDAO
        Inherits SageBaseDAO
        Implements ISTUnitDDAO

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>
        ''' Gets the specified unit from the database.
        ''' </summary>
        ''' <param name="unitCode">The unit code.</param>
        ''' <returns>The specific unit.</returns>
        <Spring.Caching.CacheResult("NonExpiringCache", "#unitCode")>
        Public Function GetData(unitCode As String) As STUnitDDTO Implements ISTUnitDDAO.GetData

            ' The cache key is the unit code alone, so each code maps to one cached entry.
            Dim sql = "select *  from " & FullTableName("stunitdm") &
                        " where unit_code = @unitCode "

            Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
            With builder
                .Create.Name("unitCode").Type(DbType.String).Size(10).Value(unitCode)
            End With
            DataAccessed += 1

            ' An unknown unit gives Nothing, which the stock unit check reports.
            Try
                Return AdoTemplate.QueryForObject(
                    CommandType.Text,
                    sql,
                    New STUnitDRowMapper,
                    builder.GetParameters)
            Catch ex As Spring.Dao.EmptyResultDataAccessException
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Gets the all the units from database.
        ''' </summary>
        ''' <returns>List of units.</returns>
        Public Function GetData() As List(Of STUnitDDTO) Implements ISTUnitDDAO.GetData
            ' Returns every unit with no caching attribute, so each call queries the table and
            ' leaves DataAccessed unchanged.
            Dim sql As String = "select * from " & FullTableName("stunitdm")
            Return AdoTemplate.QueryWithRowMapper(
                        CommandType.Text,
                        sql,
                        New STUnitDRowMapper)
        End Function

    End Class

    Friend Class STUnitDRowMapper
        Implements IRowMapper(Of STUnitDDTO)

        ''' <summary>
        ''' Reads dec_places as an integer and the other columns as strings.
        ''' </summary>
        Public Function MapRow(reader As IDataReader, rowNum As Integer) As STUnitDDTO Implements IRowMapper(Of STUnitDDTO).MapRow
            Dim resultReader As API.Framework.Data.NullMappingDataReader = reader
            Return New STUnitDDTO() With {.UnitCode = resultReader.GetString("unit_code"),
                                    .Description = resultReader.GetString("description"),
                                    .LongDescription = resultReader.GetString("long_desc"),
                                    .decPlaces = resultReader.GetInteger("dec_places"),
                                    .Usge = resultReader.GetString("usge"),
                                    .Spare = resultReader.GetString("spare")
                                    }
        End Function
    End Class

End Namespace
