' Reads and maintains rows of the stock "stockxpgm" table, keyed on separate warehouse and product
' columns. Each method builds named parameters, composes SQL against the base-class table name and
' runs it through AdoTemplate. Any failure is rethrown unchanged, so the Boolean results are True
' whenever the statement ran. InsertRow shapes both its parameter list and its SQL by three
' ProjectConfig flags, DA0512, DA0533 and DA0534, while Update always writes the three analysis
' columns whatever those flags are.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data

Namespace Data.ST

    Public Class StockpgDAO
        Inherits SageBaseDAO
        Implements IStockpgDAO

        ''' <summary>
        ''' Maps one row into a StockxpgDTO, reading every column as a string.
        ''' </summary>
        Private Class StockxpgmRowMapper
            Implements IRowMapper(Of StockxpgDTO)

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As StockxpgDTO Implements IRowMapper(Of StockxpgDTO).MapRow

                Dim resultReader As API.Framework.Data.NullMappingDataReader = reader
                Return New StockxpgDTO With
                    {
                        .Warehouse = resultReader.GetString("warehouse"),
                        .Product = resultReader.GetString("product"),
                        .AnalysisD = resultReader.GetString("analysis_d"),
                        .AnalysisE = resultReader.GetString("analysis_e"),
                        .AnalysisF = resultReader.GetString("analysis_f"),
                        .DeliveryQtyTol = resultReader.GetString("delivery_qty_tol"),
                        .CallOffQtyTol = resultReader.GetString("call_off_qty_tol"),
                        .ConsumerUnit = resultReader.GetString("consumer_unit")
                    }
            End Function
        End Class

        Protected Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Protected ReadOnly Property TableName As String
            Get
                Return FullTableName("stockxpgm")
            End Get
        End Property

        ''' <summary>
        ''' Returns the one row for the trimmed key. If no row matches, QueryForObject raises
        ''' Spring's EmptyResultDataAccessException, and a Nothing warehouse or product throws at
        ''' TrimEnd.
        ''' </summary>
        Public Function GetData(warehouse As String, product As String) As StockxpgDTO Implements IStockpgDAO.GetData
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                paramBuilder.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                paramBuilder.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)

                Dim sqlQuery As String = "select * from " & TableName & " where warehouse = @warehouse and product = @product"

                Return AdoTemplate.QueryForObject(CommandType.Text, sqlQuery, New StockxpgmRowMapper(), paramBuilder.GetParameters())
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Inserts a row whose optional columns depend on the flags. When DA0512 is off, the three
        ''' analysis parameters are never created and the SQL below writes '' literals in their
        ''' place, so the placeholders and the parameters stay in step.
        ''' </summary>
        Public Function InsertRow(stockpg As StockxpgDTO) As Boolean Implements IStockpgDAO.InsertRow
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                Dim insertSql As String
                With paramBuilder
                    .Create().Name("warehouse").Type(DbType.String).Value(stockpg.Warehouse.GetValueOrDefault)
                    .Create().Name("product").Type(DbType.String).Value(stockpg.Product.GetValueOrDefault)
                    If ProjectConfig.DA0512 Then
                        .Create().Name("analysis_d").Type(DbType.String).Value(stockpg.AnalysisD.GetValueOrDefault)
                        .Create().Name("analysis_e").Type(DbType.String).Value(stockpg.AnalysisE.GetValueOrDefault)
                        .Create().Name("analysis_f").Type(DbType.String).Value(stockpg.AnalysisF.GetValueOrDefault)
                    End If
                    ' DA0533 and DA0534 do not remove their placeholders; when a flag is off, its
                    ' parameter is still bound, with an empty string. With all three flags off,
                    ' the statement ends
                    ' values(@warehouse,@product,'','','',@delivery_qty_tol,@call_off_qty_tol,@consumer_unit),
                    ' with both tolerances set to ''.
                    .Create().Name("delivery_qty_tol").Type(DbType.String).Value(If(ProjectConfig.DA0533, stockpg.DeliveryQtyTol.GetValueOrDefault, ""))
                    .Create().Name("call_off_qty_tol").Type(DbType.String).Value(If(ProjectConfig.DA0534, stockpg.CallOffQtyTol.GetValueOrDefault, ""))
                    .Create().Name("consumer_unit").Type(DbType.String).Value(stockpg.ConsumerUnit.GetValueOrDefault)
                End With
                ' The column list always names all eight columns; only the values part varies with
                ' the flags.
                insertSql = "Insert into " & TableName & " (warehouse,product,analysis_d,analysis_e,analysis_f,delivery_qty_tol,call_off_qty_tol,consumer_unit) values(@warehouse,@product,"
                If ProjectConfig.DA0512 Then
                    insertSql += "@analysis_d,@analysis_e,@analysis_f,"
                Else
                    insertSql += "'','','',"
                End If
                ' These assignments run after the parameters were built, so they do not change
                ' what is inserted. They leave the caller's DTO with the tolerance fields emptied.
                If Not ProjectConfig.DA0533 Then
                    stockpg.DeliveryQtyTol = ""
                End If
                If Not ProjectConfig.DA0534 Then
                    stockpg.CallOffQtyTol = ""
                End If
                insertSql += "@delivery_qty_tol,"
                insertSql += "@call_off_qty_tol,"
                insertSql += "@consumer_unit)"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, insertSql, paramBuilder.GetParameters())
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Changes only analysis_d, analysis_e and analysis_f for the trimmed key. All five DTO
        ''' fields read here must be set, since TrimEnd throws on Nothing, and a key with no row
        ''' still returns True.
        ''' </summary>
        Public Function Update(stockpg As StockxpgDTO) As Boolean Implements IStockpgDAO.Update
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()

                With paramBuilder
                    .Create().Name("analysis_d").Type(DbType.String).Value(stockpg.AnalysisD.TrimEnd)
                    .Create().Name("analysis_e").Type(DbType.String).Value(stockpg.AnalysisE.TrimEnd)
                    .Create().Name("analysis_f").Type(DbType.String).Value(stockpg.AnalysisF.TrimEnd)
                    .Create().Name("warehouse").Type(DbType.String).Value(stockpg.Warehouse.TrimEnd)
                    .Create().Name("product").Type(DbType.String).Value(stockpg.Product.TrimEnd)

                End With

                Dim updateSql As String = "Update " & TableName & " set analysis_d=@analysis_d, analysis_e=@analysis_e, analysis_f=@analysis_f where warehouse=@warehouse and product=@product"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, updateSql, paramBuilder.GetParameters)

                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Removes the row for the trimmed key; the result is True even when no row matched.
        ''' </summary>
        Public Function Delete(warehouse As String, product As String) As Boolean Implements IStockpgDAO.Delete
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                paramBuilder.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                paramBuilder.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)

                Dim sqlQuery As String = "delete from " & TableName & " where warehouse = @warehouse and product = @product"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlQuery, paramBuilder.GetParameters())

                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class

End Namespace
