' Reads and maintains rows of the stock "sttechm" table, each holding twelve text lines plus a
' spare field for one warehouse, product and page_number. GetData and Exists share WhereSQL, which
' adds the three key parameters to the caller's builder and returns the matching where clause. The
' builder passed in must therefore be the one whose parameters go to AdoTemplate. Save always
' inserts and Update always overwrites every non-key column, so choosing between them for a key is
' left to the caller; Exists gives a count-based check for that.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data

Namespace Data.ST
    Public Class SttechDAO
        Inherits SageBaseDAO
        Implements ISttechDAO

        ''' <summary>
        ''' Maps a row into a SttechDTO, reading every column as a string, page_number included.
        ''' </summary>
        Private Class SttechRowMapper
            Implements IRowMapper(Of SttechDTO)
            Public Function MapRow(reader As IDataReader, rowNum As Integer) As SttechDTO Implements IRowMapper(Of SttechDTO).MapRow
                Dim resultReader As API.Framework.Data.NullMappingDataReader = reader
                Return New SttechDTO With
                   {
                       .WareHouse = resultReader.GetString("warehouse"),
                       .Product = resultReader.GetString("product"),
                       .PageNumber = resultReader.GetString("page_number"),
                       .Spare = resultReader.GetString("spare"),
                       .Text01 = resultReader.GetString("text01"),
                       .Text02 = resultReader.GetString("text02"),
                       .Text03 = resultReader.GetString("text03"),
                       .Text04 = resultReader.GetString("text04"),
                       .Text05 = resultReader.GetString("text05"),
                       .Text06 = resultReader.GetString("text06"),
                       .Text07 = resultReader.GetString("text07"),
                       .Text08 = resultReader.GetString("text08"),
                       .Text09 = resultReader.GetString("text09"),
                       .Text10 = resultReader.GetString("text10"),
                       .Text11 = resultReader.GetString("text11"),
                       .Text12 = resultReader.GetString("text12")
                   }
            End Function
        End Class

        Protected Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Protected ReadOnly Property TableName As String
            Get
                Return FullTableName("sttechm")
            End Get
        End Property

        ''' <summary>
        ''' Returns the row for the three-part key. If no row matches, QueryForObject raises
        ''' Spring's EmptyResultDataAccessException, which is not caught here.
        ''' </summary>
        Public Function GetData(warehouse As String, product As String, pageNumber As String) As SttechDTO Implements ISttechDAO.GetData
            Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            Dim sqlQuery As String = "select * from " & TableName & " where " & WhereSQL(warehouse, product, pageNumber, paramBuilder)
            Return AdoTemplate.QueryForObject(CommandType.Text, sqlQuery, New SttechRowMapper(), paramBuilder.GetParameters())
        End Function

        ''' <summary>
        ''' Adds the trimmed key values as parameters to the given builder and returns the clause
        ''' that names them. For warehouse "01  ", product "ABC " and page "1", the bound values are
        ''' "01", "ABC" and "1". A Nothing argument throws at TrimEnd.
        ''' </summary>
        Private Function WhereSQL(warehouse As String, product As String, pageNumber As String, paramBuilder As IDbParametersBuilder) As String
            With paramBuilder
                .Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                .Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
                .Create().Name("page_number").Type(DbType.String).Value(pageNumber.TrimEnd)
            End With
            Return " warehouse = @warehouse and product = @product and page_number = @page_number"
        End Function

        ''' <summary>
        ''' Counts the matching rows and reports whether there is at least one. The key is trimmed
        ''' the same way as in GetData, so both see the same row.
        ''' </summary>
        Public Overridable Function Exists(warehouse As String, product As String, pageNumber As String) As Boolean Implements ISttechDAO.Exists
            Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            Dim sqlQuery As String = "select count(*) from " & TableName & " where " & WhereSQL(warehouse, product, pageNumber, paramBuilder)
            Return AdoTemplate.ExecuteScalar(CommandType.Text, sqlQuery, paramBuilder.GetParameters()) > 0
        End Function

        ''' <summary>
        ''' Inserts one row and returns True once the statement runs. There is no try block, so a
        ''' duplicate key or any other database error propagates as thrown. Unlike the lookups, this
        ''' method binds the key values without trimming them.
        ''' </summary>
        Public Function Save(sttech As SttechDTO) As Boolean Implements ISttechDAO.Save
            Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()

            With paramBuilder
                .Create().Name("warehouse").Type(DbType.String).Value(sttech.WareHouse.GetValueOrDefault)
                .Create().Name("product").Type(DbType.String).Value(sttech.Product.GetValueOrDefault)
                .Create().Name("page_number").Type(DbType.String).Value(sttech.PageNumber.GetValueOrDefault)
                .Create().Name("spare").Type(DbType.String).Value(sttech.Spare.GetValueOrDefault)
                ' Each text line parameter is declared with size 60, while the key and spare
                ' parameters are given no size.
                .Create().Name("text01").Type(DbType.String).Value(sttech.Text01.GetValueOrDefault).Size(60)
                .Create().Name("text02").Type(DbType.String).Value(sttech.Text02.GetValueOrDefault).Size(60)
                .Create().Name("text03").Type(DbType.String).Value(sttech.Text03.GetValueOrDefault).Size(60)
                .Create().Name("text04").Type(DbType.String).Value(sttech.Text04.GetValueOrDefault).Size(60)
                .Create().Name("text05").Type(DbType.String).Value(sttech.Text05.GetValueOrDefault).Size(60)
                .Create().Name("text06").Type(DbType.String).Value(sttech.Text06.GetValueOrDefault).Size(60)
                .Create().Name("text07").Type(DbType.String).Value(sttech.Text07.GetValueOrDefault).Size(60)
                .Create().Name("text08").Type(DbType.String).Value(sttech.Text08.GetValueOrDefault).Size(60)
                .Create().Name("text09").Type(DbType.String).Value(sttech.Text09.GetValueOrDefault).Size(60)
                .Create().Name("text10").Type(DbType.String).Value(sttech.Text10.GetValueOrDefault).Size(60)
                .Create().Name("text11").Type(DbType.String).Value(sttech.Text11.GetValueOrDefault).Size(60)
                .Create().Name("text12").Type(DbType.String).Value(sttech.Text12.GetValueOrDefault).Size(60)
            End With

            Dim insertSql As String = "Insert into " & TableName & " (warehouse, product, page_number, spare, text01, text02, text03, text04, text05, text06, text07, text08, text09, text10, text11, text12) values(@warehouse, @product, @page_number, @spare, @text01, @text02, @text03, @text04, @text05, @text06, @text07, @text08, @text09, @text10, @text11, @text12)"

            AdoTemplate.ExecuteNonQuery(CommandType.Text, insertSql, paramBuilder.GetParameters)

            Return True

        End Function

        ''' <summary>
        ''' Deletes a specific row from STTECHM
        ''' </summary>
        ''' <param name="warehouse">The warehouse of the product.</param>
        ''' <param name="product">The product.</param>
        ''' <param name="pageNumber">The page number</param>
        ''' <returns>Whether the method was successful</returns>
        Public Function Delete(warehouse As String, product As String, pageNumber As String) As Boolean Implements ISttechDAO.Delete
            ' Failures are rethrown unchanged, so True only means the statement ran, including
            ' when no row matched. Each key is trimmed, and a Nothing key throws at TrimEnd.
            Try
                Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
                paramBuilder.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                paramBuilder.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
                paramBuilder.Create().Name("page_number").Type(DbType.String).Value(pageNumber.TrimEnd)

                Dim sqlQuery As String = "delete from " & TableName & " where warehouse = @warehouse and product = @product " & " and page_number = @page_number"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlQuery, paramBuilder.GetParameters())

                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Update a particular row within STTECHM
        ''' </summary>
        ''' <param name="sttech">The row to update into the database.</param>
        ''' <returns>Whether the row was successfully updated</returns>
        Public Function Update(sttech As SttechDTO) As Boolean Implements ISttechDAO.Update
            ' The three key parameters are trimmed like those in WhereSQL. All sixteen DTO fields
            ' read below must be set, because each one goes through TrimEnd.
            Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            Dim sqlQuery As String

            With paramBuilder
                .Create().Name("spare").Type(DbType.String).Value(sttech.Spare.TrimEnd)
                .Create().Name("text01").Type(DbType.String).Value(sttech.Text01.TrimEnd)
                .Create().Name("text02").Type(DbType.String).Value(sttech.Text02.TrimEnd)
                .Create().Name("text03").Type(DbType.String).Value(sttech.Text03.TrimEnd)
                .Create().Name("text04").Type(DbType.String).Value(sttech.Text04.TrimEnd)
                .Create().Name("text05").Type(DbType.String).Value(sttech.Text05.TrimEnd)
                .Create().Name("text06").Type(DbType.String).Value(sttech.Text06.TrimEnd)
                .Create().Name("text07").Type(DbType.String).Value(sttech.Text07.TrimEnd)
                .Create().Name("text08").Type(DbType.String).Value(sttech.Text08.TrimEnd)
                .Create().Name("text09").Type(DbType.String).Value(sttech.Text09.TrimEnd)
                .Create().Name("text10").Type(DbType.String).Value(sttech.Text10.TrimEnd)
                .Create().Name("text11").Type(DbType.String).Value(sttech.Text11.TrimEnd)
                .Create().Name("text12").Type(DbType.String).Value(sttech.Text12.TrimEnd)
                .Create().Name("warehouse").Type(DbType.String).Value(sttech.WareHouse.TrimEnd)
                .Create().Name("product").Type(DbType.String).Value(sttech.Product.TrimEnd)
                .Create().Name("page_number").Type(DbType.String).Value(sttech.PageNumber.TrimEnd)
            End With

            ' Every non-key column is overwritten, with trailing spaces trimmed from each text
            ' line. A key with no row leaves the table unchanged and still returns True.
            sqlQuery = "Update " & TableName & " set spare=@spare, text01=@text01, text02=@text02, text03=@text03, text04=@text04, text05=@text05, text06=@text06, text07=@text07, text08=@text08, text09=@text09, text10=@text10, text11=@text11, text12=@text12 where warehouse=@warehouse and product=@product and page_number=@page_number"

            AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlQuery, paramBuilder.GetParameters)


            Return True
        End Function

        Private Function CreateStockTechDTOToDBBinding(ByVal sttech As SttechDTO) As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From
           {
               {"Warehouse", "warehouse"},
               {"Product", "product"},
               {"Spare", "spare"},
               {"PageNumber", "page_number"},
               {"Text01", "text01"},
               {"Text02", "text02"},
               {"Text03", "text03"},
               {"Text04", "text04"},
               {"Text05", "text05"},
               {"Text06", "text06"},
               {"Text07", "text07"},
               {"Text08", "text08"},
               {"Text09", "text09"},
               {"Text10", "text10"},
               {"Text11", "text11"},
               {"Text12", "text12"}
           }
        End Function

    End Class
End Namespace
