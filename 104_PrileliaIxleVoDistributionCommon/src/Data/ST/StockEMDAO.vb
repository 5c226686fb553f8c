' Reads and maintains rows of the stock "stockem" table for one warehouse and product, choosing
' between two key layouts by SageConfig.Sage500Version. Below version 6 the key is a single
' whproduct column: the warehouse padded to two characters, followed by the product. From version
' 6 on, warehouse and product are separate columns, and the keys are sent with trailing spaces
' trimmed. Every method builds named parameters with CreateDbParametersBuilder, picks the SQL for
' the layout and runs it through AdoTemplate. GetData hands its row to the nested row mapper,
' which splits the combined key back apart under the same version test.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.SageServiceModel
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data.Common
Imports Spring.Data.Core
Imports Spring.Data.Generic
Imports System.Data

Namespace Data.ST

    Public Class StockEMDAO
        Inherits SageBaseDAO
        Implements IStockEMDAO

        ''' <summary>
        ''' Turns one result row into a StockEMDTO. It is given the layout version when it is
        ''' constructed, so it reads the same key columns the query was written against.
        ''' </summary>
        Private Class StockEMRowMapper
            Implements IRowMapper(Of StockEMDTO)

            Private _sageVersion As Integer
            Public Sub New(sageVersion As Integer)
                _sageVersion = sageVersion
            End Sub

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As StockEMDTO Implements IRowMapper(Of StockEMDTO).MapRow
                Dim resultReader As API.Framework.Data.NullMappingDataReader = reader
                Dim resultDTO As New StockEMDTO
                With resultDTO
                    If _sageVersion < 6 Then
                        ' The combined key is split by position: characters 0-1 are the warehouse
                        ' and the next 20 are the product. The column must therefore hold at least
                        ' 22 characters, or Substring throws. For example, "A " followed by a
                        ' 20-character product gives Warehouse "A " and that product.
                        .Warehouse = (resultReader.GetString("whproduct")).Substring(0, 2)
                        .Product = (resultReader.GetString("whproduct")).Substring(2, 20)
                    Else
                        .Warehouse = resultReader.GetString("warehouse")
                        .Product = resultReader.GetString("product")
                    End If
                    ' The remaining columns are the same in both layouts, and WeightKg is read as
                    ' a string like the rest.
                    .StatisticsIndicator = resultReader.GetString("statind")
                    .ProcessIndicator = resultReader.GetString("procind")
                    .CommodityCode = resultReader.GetString("commodity")
                    .SizeSupplementaryUnts = resultReader.GetString("suppunitqty")
                    .CountryOrigin = resultReader.GetString("country_orig")
                    .WeightKg = resultReader.GetString("weightkg")
                End With
                Return resultDTO
            End Function
        End Class

        Protected Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Protected ReadOnly Property TableName As String
            Get
                Return FullTableName("stockem")
            End Get
        End Property

        ''' <summary>
        ''' Returns the single row for the key. If no row matches, QueryForObject raises Spring's
        ''' EmptyResultDataAccessException, which this method does not catch, unlike
        ''' STUnitDDAO.GetData(unitCode).
        ''' </summary>
        Public Function GetData(warehouse As String, product As String) As StockEMDTO Implements IStockEMDAO.GetData
            Dim sqlQuery As String
            Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            If SageConfig.Sage500Version < 6 Then
                ' PadRight(2) only pads and never cuts: warehouse "A" with product "WIDGET" gives
                ' "A WIDGET", and a warehouse longer than two characters is kept whole. Neither
                ' part is trimmed on this path.
                Dim whproduct As String = warehouse.PadRight(2) & product
                paramBuilder.Create().Name("whproduct").Type(DbType.String).Value(whproduct)

                sqlQuery = "select * from " & TableName & " where whproduct = @whproduct"
            Else
                ' The split layout trims trailing spaces from both keys, and a Nothing warehouse
                ' or product throws NullReferenceException here.
                paramBuilder.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                paramBuilder.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
                sqlQuery = "select * from " & TableName & " where warehouse = @warehouse and product = @product"
            End If

            Return AdoTemplate.QueryForObject(CommandType.Text, sqlQuery, New StockEMRowMapper(SageConfig.Sage500Version), paramBuilder.GetParameters())

        End Function


        ''' <summary>
        ''' Inserts one new row under the configured layout. It returns True whenever the statement
        ''' runs; the catch rethrows unchanged, so failures reach the caller as exceptions and False
        ''' is never returned.
        ''' </summary>
        Public Function InsertRow(stockem As StockEMDTO) As Boolean Implements IStockEMDAO.InsertRow
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                Dim insertSql As String

                With paramBuilder
                    If SageConfig.Sage500Version < 6 Then
                        Dim whproduct As String = stockem.Warehouse.PadRight(2) & stockem.Product
                        .Create().Name("whproduct").Type(DbType.String).Value(whproduct)
                        ' In the combined-key layout, ssdstate and spare are written as empty
                        ' strings and weightkg as the literal 0.0, so the DTO's WeightKg is not
                        ' stored on this path.
                        insertSql = "Insert into " & TableName & " (whproduct,statind,procind,commodity,suppunitqty,country_orig, ssdstate, spare, weightkg) values(@whproduct,@statind,@procind,@commodity,@suppunitqty,@country_orig, '', '', 0.0)"
                    Else
                        .Create().Name("warehouse").Type(DbType.String).Value(stockem.Warehouse.GetValueOrDefault)
                        .Create().Name("product").Type(DbType.String).Value(stockem.Product.GetValueOrDefault)
                        ' In the split layout, the weight comes from the @weight parameter and
                        ' ssdstate is written as an empty string.
                        insertSql = "Insert into " & TableName & " (warehouse,product,statind,procind,commodity,suppunitqty,country_orig, ssdstate, weightkg) values(@warehouse,@product,@statind,@procind,@commodity,@suppunitqty,@country_orig,  '', @weight)"
                    End If

                    ' The shared statistics columns are bound the same way for both layouts.
                    .Create().Name("statind").Type(DbType.String).Value(stockem.StatisticsIndicator.GetValueOrDefault)
                    .Create().Name("procind").Type(DbType.String).Value(stockem.ProcessIndicator.GetValueOrDefault)
                    .Create().Name("commodity").Type(DbType.String).Value(stockem.CommodityCode.GetValueOrDefault)
                    .Create().Name("suppunitqty").Type(DbType.String).Value(stockem.SizeSupplementaryUnts.GetValueOrDefault)
                    .Create().Name("country_orig").Type(DbType.String).Value(stockem.CountryOrigin.GetValueOrDefault)
                    .Create().Name("weight").Type(DbType.String).Value(stockem.WeightKg.GetValueOrDefault)
                End With

                AdoTemplate.ExecuteNonQuery(CommandType.Text, insertSql, paramBuilder.GetParameters())


                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Only the statistics columns are changed, and the row is matched on the key for the
        ''' configured layout. TrimEnd throws on a Nothing string, so those DTO fields must be
        ''' set.
        ''' </summary>
        Public Function Update(stockem As StockEMDTO) As Boolean Implements IStockEMDAO.Update
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                Dim sqlQuery As String

                With paramBuilder
                    .Create().Name("statind").Type(DbType.String).Value(stockem.StatisticsIndicator.TrimEnd)
                    .Create().Name("procind").Type(DbType.String).Value(stockem.ProcessIndicator.TrimEnd)
                    .Create().Name("commodity").Type(DbType.String).Value(stockem.CommodityCode.TrimEnd)
                    ' suppunitqty is passed as it is rather than through TrimEnd, so it is the one
                    ' statistics field that may be Nothing without throwing here.
                    .Create().Name("suppunitqty").Type(DbType.String).Value(stockem.SizeSupplementaryUnts)
                    .Create().Name("country_orig").Type(DbType.String).Value(stockem.CountryOrigin.TrimEnd)
                    .Create().Name("warehouse").Type(DbType.String).Value(stockem.Warehouse.TrimEnd)
                    .Create().Name("product").Type(DbType.String).Value(stockem.Product.TrimEnd)
                    .Create().Name("weight").Type(DbType.String).Value(stockem.WeightKg.TrimEnd)
                End With

                ' The trimmed warehouse and product parameters above are built for both layouts.
                ' Below version 6 the combined whproduct key is added as well, and only that key
                ' is used in the where clause.
                If SageConfig.Sage500Version < 6 Then
                    ' The combined key is built from the untrimmed DTO values, the same way
                    ' InsertRow builds it, so the stored key is matched exactly.
                    Dim whproduct As String = stockem.Warehouse.PadRight(2) & stockem.Product
                    paramBuilder.Create().Name("whproduct").Type(DbType.String).Value(whproduct)
                    sqlQuery = "Update " & TableName & " set statind=@statind, procind=@procind, commodity=@commodity, suppunitqty=@suppunitqty, country_orig=@country_orig where whproduct=@whproduct"
                Else
                    sqlQuery = "Update " & TableName & " set statind=@statind, procind=@procind, commodity=@commodity, suppunitqty=@suppunitqty, country_orig=@country_orig where warehouse=@warehouse and product=@product"
                End If

                ' The affected-row count is not checked, so a key with no row changes nothing and
                ' the method still returns True.
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlQuery, paramBuilder.GetParameters)


                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Removes the row for the key under the configured layout. A key with no row still yields
        ''' True, and any database error is rethrown unchanged.
        ''' </summary>
        Public Function Delete(warehouse As String, product As String) As Boolean Implements IStockEMDAO.Delete
            Try
                Dim sqlQuery As String
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                If SageConfig.Sage500Version < 6 Then
                    ' Built the same way as in GetData, untrimmed, so it matches keys written by
                    ' InsertRow.
                    Dim whproduct As String = warehouse.PadRight(2) & product
                    paramBuilder.Create().Name("whproduct").Type(DbType.String).Value(whproduct)
                    sqlQuery = "delete from " & TableName & " where whproduct = @whproduct"
                Else
                    paramBuilder.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                    paramBuilder.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
                    sqlQuery = "delete from " & TableName & " where warehouse = @warehouse and product = @product"
                End If
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlQuery, paramBuilder.GetParameters())

                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class

End Namespace
