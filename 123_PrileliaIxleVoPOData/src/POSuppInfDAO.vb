' Reads and writes supplier product records in the purchase order posinfm table. Exist counts the
' rows for a supplier. GetDataPartNo finds a row by part number, and GetData finds one by
' supplier, warehouse and product; both map the row through BuildDTO. Insert adds a row, and
' Update rewrites the non-key columns of the row matched on those same three keys.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Spring.Data.Common
Imports System.Data


Public Class POSuppInfDAO
    Inherits SageBaseDAO
    Implements IPOSuppInfDAO

#Region " Constructors "
    Public Sub New()
        MyBase.New(SageModules.PurchaseOrders)
    End Sub


#End Region

#Region " IPOSuppInfDAO Implementation "
    ''' <summary>
    ''' The supplier is trimmed before binding, so trailing spaces in the argument do not prevent a
    ''' match. Any row count above zero gives True.
    ''' </summary>
    Public Function Exist(ByVal supplier As String) As Boolean Implements IPOSuppInfDAO.Exist
        Dim sql As String = "select count(supplier)  from " & FullTableName("posinfm") & " where supplier = @supplier"
        Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
        pb.Create().Name("supplier").Type(DbType.String).Value(supplier.TrimEnd)
        Dim ircount As Integer = CType(AdoTemplate.ExecuteScalar(CommandType.Text, sql, pb.GetParameters()), Integer)

        Return ircount > 0
    End Function
    ''' <summary>
    ''' Unlike GetData, this returns an empty POSuppInfDTO instead of Nothing when no row has the
    ''' part number. When several rows match, only the first row returned is used.
    ''' </summary>
    Public Function GetDataPartNo(partno As String) As POSuppInfDTO Implements IPOSuppInfDAO.GetDataPartNo
        Dim dto As New POSuppInfDTO
        Dim sql As String

        sql = "select supplier , warehouse, product, part_no, " & _
              " description , long_description, cost, unit_code , unit_qty_cost, reorder_days " & _
              " from " & FullTableName("posinfm") & _
              " where part_no = @partno"

        ' A Nothing partno throws here, because TrimEnd is called on it.
        Dim dbParameters() As IDataParameter = New IDataParameter() {
            CreateStringParameter("partno", partno.TrimEnd)
        }

        Dim ds As DataSet = GetData(sql, dbParameters)
        If ds.Tables(0).Rows.Count > 0 Then
            dto = BuildDTO(ds.Tables(0).Rows(0))
        End If

        Return dto
    End Function
    ''' <summary>
    ''' Returns Nothing when no row matches all three keys.
    ''' </summary>
    Public Overloads Function GetData(ByVal warehouse As String, ByVal product As String, ByVal supplier As String) As POSuppInfDTO Implements IPOSuppInfDAO.GetData
        Dim sql As String

        sql = String.Format("select * from {0} where supplier=@supplier and warehouse=@warehouse and product=@product", FullTableName("posinfm"))

        Dim wh, prod As String

        ' With a blank warehouse and a Sage 500 version below 6, the product argument carries the
        ' warehouse in its first two characters, so "01WIDGET" splits into warehouse "01" and
        ' product "WIDGET". The product must then have at least two characters, or Substring
        ' throws.
        If String.IsNullOrWhiteSpace(warehouse) Then
            If (SageConfig.Sage500Version < 6) Then
                wh = product.Substring(0, 2)
                prod = product.Substring(2)
            Else
                wh = warehouse
                prod = product
            End If
        Else
            wh = warehouse
            prod = product

        End If
        Dim dbParameters() As IDataParameter = New IDataParameter() {
            CreateStringParameter("supplier", supplier),
            CreateStringParameter("warehouse", wh),
            CreateStringParameter("product", prod)
        }

        Dim ds As DataSet = GetData(sql, dbParameters)

        If ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If

        Return BuildDTO(ds.Tables(0).Rows(0))

    End Function
    ''' <summary>
    ''' Trailing spaces are trimmed from the text columns. reorder_days and unit_qty_cost must not
    ''' be DBNull, since Field(Of Double) throws on it. Only the properties assigned here are
    ''' filled, and every other property keeps the DTO's default.
    ''' </summary>
    Private Function BuildDTO(ByVal row As DataRow) As POSuppInfDTO
        Dim dto As New POSuppInfDTO

        With dto
            .Warehouse = row("warehouse").ToString().TrimEnd()
            .Product = row("product").ToString().TrimEnd()
            .Description = row("description").ToString().TrimEnd()
            .LongDescription = row("long_description").ToString().TrimEnd()
            .ReorderDays = row.Field(Of Double)("reorder_days")
            .UnitCode = row("unit_code").ToString().TrimEnd()
            .UnitQuantityCost = row.Field(Of Double)("unit_qty_cost")
            .PartNumber = row("part_no").ToString().TrimEnd()
        End With


        Return dto
    End Function

    ''' <summary>
    ''' Every string property is trimmed before binding, so none of them may be Nothing. True is
    ''' returned whenever the statement completes, and database errors surface as exceptions.
    ''' </summary>
    Public Function Insert(ByRef posuppinfo As POSuppInfDTO) As Boolean Implements IPOSuppInfDAO.Insert
        Dim strSQL As String = ""
        Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()

        With pb
            .Create().Name("supplier").Type(DbType.String).Value(posuppinfo.Supplier.TrimEnd())
            .Create().Name("warehouse").Type(DbType.String).Value(posuppinfo.Warehouse.TrimEnd())
            .Create().Name("product").Type(DbType.String).Value(posuppinfo.Product.TrimEnd())
            ' Some parameter names, such as partno and longdescription, differ from their column
            ' names. The SQL placeholders below use these parameter names, so the two must be
            ' renamed together.
            .Create().Name("partno").Type(DbType.String).Value(posuppinfo.PartNumber.TrimEnd())
            .Create().Name("description").Type(DbType.String).Value(posuppinfo.Description.TrimEnd())
            .Create().Name("longdescription").Type(DbType.String).Value(posuppinfo.LongDescription.TrimEnd())
            .Create().Name("cost").Type(DbType.Double).Value(posuppinfo.Cost)
            .Create().Name("unitcode").Type(DbType.String).Value(posuppinfo.UnitCode.TrimEnd())
            .Create().Name("unitqtycost").Type(DbType.Double).Value(posuppinfo.UnitQtyCost)
            .Create().Name("reorderdays").Type(DbType.Double).Value(posuppinfo.ReorderDays)


        End With

        strSQL = "INSERT INTO  " + FullTableName("posinfm") + " " & _
                       "(cost,description,long_description,part_no,product," & _
                       "reorder_days,supplier,unit_code,unit_qty_cost,warehouse) " & _
                       "VALUES " & _
                       "(@cost,@description,@longdescription,@partno,@product,@reorderdays,@supplier,@unitcode,@unitqtycost,@warehouse)"

        AdoTemplate.ExecuteNonQuery(CommandType.Text, strSQL, pb.GetParameters())

        Return True
    End Function
    ''' <summary>
    ''' Supplier, warehouse and product only select the row and are never changed, while every other
    ''' listed column is overwritten. True is returned once the statement completes, whatever number
    ''' of rows it changed, including none.
    ''' </summary>
    Public Function Update(ByRef posuppinfo As POSuppInfDTO) As Boolean Implements IPOSuppInfDAO.Update
        Dim strSQL As String = ""
        Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()


        With pb
            .Create().Name("supplier").Type(DbType.String).Value(posuppinfo.Supplier.TrimEnd())
            .Create().Name("warehouse").Type(DbType.String).Value(posuppinfo.Warehouse.TrimEnd())
            .Create().Name("product").Type(DbType.String).Value(posuppinfo.Product.TrimEnd())
            .Create().Name("partno").Type(DbType.String).Value(posuppinfo.PartNumber.TrimEnd())
            .Create().Name("description").Type(DbType.String).Value(posuppinfo.Description.TrimEnd())
            .Create().Name("longdescription").Type(DbType.String).Value(posuppinfo.LongDescription.TrimEnd())
            .Create().Name("cost").Type(DbType.Double).Value(posuppinfo.Cost)
            .Create().Name("unitcode").Type(DbType.String).Value(posuppinfo.UnitCode.TrimEnd())
            .Create().Name("unitqtycost").Type(DbType.Double).Value(posuppinfo.UnitQtyCost)
            .Create().Name("reorderdays").Type(DbType.Double).Value(posuppinfo.ReorderDays)


        End With

        ' The key values are bound trimmed, the same way Insert stores them, so a row written by
        ' Insert is matched by the same DTO values.
        strSQL = "Update " + FullTableName("posinfm") + " " & _
                       "set cost=@cost,description=@description,long_description=@longdescription,part_no=@partno," & _
                       "reorder_days=@reorderdays,unit_code=@unitcode,unit_qty_cost=@unitqtycost " & _
                       "where supplier=@supplier and warehouse=@warehouse and product=@product"

        AdoTemplate.ExecuteNonQuery(CommandType.Text, strSQL, pb.GetParameters())

        Return True
    End Function
#End Region

End Class
