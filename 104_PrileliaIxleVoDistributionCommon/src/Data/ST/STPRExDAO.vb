' Reads, inserts and deletes the expense code held in stprexm for one warehouse and product.
' Delete, InsertRow and GetData each branch on SageConfig.Sage500Version. Below 6, the table is
' keyed by a single whproduct column, which is the warehouse padded to two characters followed by
' the product. From 6 on, it is keyed by separate warehouse and product columns. GetData passes
' the same version to its row mapper, so columns are read in the layout the query selected.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Types

Namespace Data.ST
    Public Class STPRExDAO
        Inherits SageBaseDAO ' Usual BaseDAO is NOT used as the only relationship is with Stkmast - therefore uses SageBaseDAO

        Implements ISTPRExDAO

        ''' <summary>
        ''' Protected, so only subclasses or code inside this class can create it; SageModules.IM is
        ''' the module handed to SageBaseDAO.
        ''' </summary>
        Protected Sub New()
            MyBase.New(SageModules.IM)
        End Sub

        Protected ReadOnly Property TableName() As String
            Get
                Return FullTableName("stprexm")
            End Get
        End Property

        Public Sub Delete(warehouse As String, product As String) Implements ISTPRExDAO.Delete
            Dim sql As String
            Dim bldr As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
            ' Below version 6 the key is one whproduct string: warehouse "A" and product "X1"
            ' become "A X1". Trailing spaces are then trimmed, so warehouse "B" with an empty
            ' product matches "B".
            If SageConfig.Sage500Version < 6 Then
                Dim wareProduct As String = warehouse.PadRight(2) + product
                sql = "delete from " & TableName & _
                      " where whproduct = @whproduct"
                bldr.Create().Name("whproduct").Type(DbType.String).Value(wareProduct.TrimEnd)
            Else
                sql = "delete from " & TableName & _
                      " where warehouse = @warehouse and product = @product"
                bldr.Create().Name("warehouse").Type(DbType.String).Value(warehouse.TrimEnd)
                bldr.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
            End If
            ' ExecuteScalar runs the delete and its return value is discarded, so callers get no
            ' count of removed rows.
            AdoTemplate.ExecuteScalar(CommandType.Text, sql, bldr.GetParameters())
        End Sub

        Public Function InsertRow(ByVal objectToSave As STPRExDTO) As Boolean Implements ISTPRExDAO.InsertRow

            ' This text is the version 6 form; the branch below replaces it for older versions,
            ' while the expense parameter is added in both cases.
            Dim sql As String = "insert into " & TableName & " (warehouse, product, expense) " & _
                                " values (@warehouse, @product, @expense) "

            Dim bldr As Spring.Data.Common.IDbParametersBuilder

            With objectToSave
                bldr = CreateDbParametersBuilder()
                If SageConfig.Sage500Version < 6 Then
                    Dim wareProduct As String = .Warehouse.PadRight(2) + .Product
                    ' Unlike Delete and GetData, the combined key is bound here without trimming
                    ' trailing spaces.
                    bldr.Create().Name("whproduct").Type(DbType.String).Size(22).Value(wareProduct)
                    sql = "insert into " & TableName & " (whproduct, expense) " & _
                     " values (@whproduct, @expense) "
                Else
                    bldr.Create().Name("warehouse").Type(DbType.String).Size(2).Value(.Warehouse.GetValueOrDefault)
                    bldr.Create().Name("product").Type(DbType.String).Size(25).Value(.Product.GetValueOrDefault)
                End If
                bldr.Create().Name("expense").Type(DbType.String).Size(20).Value(.ExpenseCode.GetValueOrDefault)

            End With

            ' True when the insert reports at least one affected row.
            Return AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, bldr.GetParameters()) > 0

        End Function

        ''' <summary>
        ''' Declared Private, so it is reachable only through an ISTPRExDAO reference. Rows are
        ''' mapped by STPRExDTORowMapper, built with the same version that chose the query.
        ''' </summary>
        Private Function GetData(warehouse As String, product As String) As IList(Of STPRExDTO) Implements ISTPRExDAO.GetData
            Dim sql As String
            Dim bldr As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
            If SageConfig.Sage500Version < 6 Then
                Dim wareProduct As String = warehouse.PadRight(2) + product
                sql = "select * from " & TableName & _
              " where whproduct = @whproduct"
                bldr.Create().Name("whproduct").Type(DbType.String).Value(wareProduct.TrimEnd)
            Else
                sql = "select * from " & TableName & _
                                 " where warehouse = @warehouse and product = @product"
                ' In this branch only the product is trimmed; the warehouse is bound as given.
                bldr.Create().Name("warehouse").Type(DbType.String).Value(warehouse)
                bldr.Create().Name("product").Type(DbType.String).Value(product.TrimEnd)
            End If
                Dim rtn As IList(Of STPRExDTO) = AdoTemplate.QueryWithRowMapper(Of STPRExDTO)(CommandType.Text, sql, New STPRExDTORowMapper(Of STPRExDTO)(SageConfig.Sage500Version), bldr.GetParameters())
                Return rtn.ToList()
        End Function

#Region "private classes"

        Private Class STPRExDTORowMapper(Of T As STPRExDTO)
            Implements Spring.Data.Generic.IRowMapper(Of STPRExDTO)

            ''' <summary>
            ''' The version is passed in so that the mapper reads the layout that the query was
            ''' built for.
            ''' </summary>
            Private _sageVersion As Integer
            Public Sub New(sageVersion As Integer)
                _sageVersion = sageVersion
            End Sub

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As STPRExDTO Implements Spring.Data.Generic.IRowMapper(Of STPRExDTO).MapRow
                ' For a whproduct of "A X1", Mid gives "A " (trimmed to "A") and "X1". The expense
                ' code in column 1 is taken untrimmed.
                If _sageVersion < 6 Then
                    ' Before version 6 the row holds whproduct (the warehouse padded to two
                    ' characters, then the product) and the expense code.
                    Return New STPRExDTO With {.Warehouse = Mid(reader.GetString(0), 1, 2).TrimEnd, .Product = Mid(reader.GetString(0), 3).TrimEnd, .ExpenseCode = reader.GetString(1)}
                End If
                ' From version 6, columns 0, 1 and 2 are read as warehouse, product and expense,
                ' so the mapping depends on that column order under select *.
                Return New STPRExDTO With
                       {
                        .Warehouse = reader.GetString(0),
                        .Product = reader.GetString(1),
                        .ExpenseCode = reader.GetString(2)
                       }
            End Function

        End Class



#End Region
    End Class
End Namespace
