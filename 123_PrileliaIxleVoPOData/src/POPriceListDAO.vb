' Reads and writes supplier price-list rows in the purchase order polistm table through one shared
' DAO instance. ListExists counts the rows for a supplier and price list. GetData fetches the rows
' for one product and folds them into a header DTO built from the first row, plus one price detail
' per row, using BuildHeadDTO and BuildDetailDTO. Insert writes one row from a flat DTO. Every
' statement is parameterised, and the table name comes from FullTableName.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Spring.Data.Common
Imports System.Data
Imports Prilelia.IxleVo.Distribution.Types
Public Class POPriceListDAO
    Inherits SageBaseDAO
    Implements IPOPriceListDAO

#Region " Constructors "

    ''' <summary>
    ''' Created on the first GetInstance call and reused by every later call.
    ''' </summary>
    Private Shared _instance As POPriceListDAO
    Public Shared Function GetInstance() As POPriceListDAO
        If _instance Is Nothing Then
            _instance = New POPriceListDAO()
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' Protected, so outside code gets the object through GetInstance while subclasses can still
    ''' construct it.
    ''' </summary>
    Protected Sub New()
        MyBase.New(SageModules.PurchaseOrders)
    End Sub

#End Region

#Region " IPOPiceListDAO Implementation "

    Public Function ListExists(ByVal supplier As String, ByVal priceList As String) As Boolean Implements IPOPriceListDAO.ListExists

        ' True when at least one row exists for the supplier and price list pair, whatever its
        ' product. For example, two matching rows give a count of 2 and True.
        Dim sql As String = String.Format("select count(*) from {0} where customer_code=@supplier and price_list=@price_list", FullTableName("polistm"))

        Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()

        ' The names must match the @supplier and @price_list placeholders, and the sizes limit the
        ' bound values to 20 and 10 characters.
        pb.Create().Name("supplier").Type(DbType.String).Size(20).Value(supplier)
        pb.Create().Name("price_list").Type(DbType.String).Size(10).Value(priceList)

        Dim dbParameters() As IDataParameter = New IDataParameter() {
            CreateStringParameter("supplier", supplier),
            CreateStringParameter("price_list", priceList)
        }

        Dim countOfRows As Object = AdoTemplate.ExecuteScalar(CommandType.Text, sql, pb.GetParameters())
        ' CInt converts the count from whichever numeric type the database returns.
        Dim numberOfRows As Integer = CInt(countOfRows)

        Return (numberOfRows > 0)

    End Function


    ''' <summary>
    ''' Returns Nothing when no row matches. Otherwise the header fields come from the first row
    ''' only and every row adds one POPriceDetailDTO, so three matching rows give one header with
    ''' three details.
    ''' </summary>
    Public Overloads Function GetData(ByVal supplier As String, ByVal priceList As String, ByVal product As String) As POPriceListDTO Implements IPOPriceListDAO.GetData

        Dim sql As String = String.Format("select * from {0} where customer_code=@supplier and price_list=@price_list and product_code=@product", FullTableName("polistm"))

        Dim dbParameters() As IDataParameter = New IDataParameter() {
            CreateStringParameter("supplier", supplier),
            CreateStringParameter("price_list", priceList),
            CreateStringParameter("product", product)
        }

        Dim ds As DataSet = GetData(sql, dbParameters)

        If ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If

        Dim dtoList As POPriceListDTO = BuildHeadDTO(ds.Tables(0).Rows(0))

        For Each row As DataRow In ds.Tables(0).Rows
            Dim detailDTO As POPriceDetailDTO = BuildDetailDTO(row)

            dtoList.POPriceDetails.Add(detailDTO)
        Next

        Return dtoList

    End Function

    ''' <summary>
    ''' Trailing spaces are trimmed from every text column. IncludesVAT is True only when the
    ''' trimmed flag is exactly "Y", so "y", "N" or a blank value give False.
    ''' </summary>
    Private Function BuildHeadDTO(row As DataRow) As POPriceListDTO

        Dim dto As New POPriceListDTO

        With dto
            .Supplier = row("customer_code").ToString().TrimEnd()
            .Description = row("description").ToString().TrimEnd()
            .CurrencyCode = row("currency_code").ToString().TrimEnd()
            .IncludesVAT = (row("vat_inclusive_flag").ToString().TrimEnd() = "Y")
            .PriceList = row("price_list").ToString().TrimEnd()
            .Product = row("product_code").ToString().TrimEnd()
            .UnitCode = row("unit_code").ToString().TrimEnd()
            .UnitCodeGroup = row("unit_code_group").ToString().TrimEnd()
            ' Field(Of Double) throws if unit_qty_per_price is DBNull, so this column must hold a
            ' value.
            .UnitQtyPerPrice = row.Field(Of Double)("unit_qty_per_price")
        End With

        Return dto
    End Function

    Private Function BuildDetailDTO(ByVal row As DataRow) As POPriceDetailDTO

        Dim dto As New POPriceDetailDTO

        With dto
            ' CInt accepts either a numeric value or numeric text, which fits Insert, since Insert
            ' writes sequence_number as a string.
            .SequenceNumber = CInt(row("sequence_number"))
            ' The dates and prices must hold values, because Field(Of T) on a value type throws on
            ' DBNull.
            .StartDate = row.Field(Of DateTime)("price_start_date")
            .EndDate = row.Field(Of DateTime)("price_end_date")
            .Price = row.Field(Of Double)("price")
            .NewPrice = row.Field(Of Double)("new_price")
        End With

        Return dto
    End Function

    ''' <summary>
    ''' Each string property is trimmed before binding, so any of them left as Nothing throws before
    ''' the insert runs. True is returned whenever ExecuteNonQuery completes, and a database error
    ''' surfaces as an exception instead.
    ''' </summary>
    Public Function Insert(ByVal popricelist As POPriceListDTO) As Boolean Implements IPOPriceListDAO.Insert
        Dim strSQL As String = ""
        Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()

        With pb
            .Create().Name("currency_code").Type(DbType.String).Value(popricelist.CurrencyCode.TrimEnd())
            .Create().Name("customer_code").Type(DbType.String).Value(popricelist.CustomerCode.TrimEnd())
            .Create().Name("description").Type(DbType.String).Value(popricelist.Description.TrimEnd())
            .Create().Name("new_price").Type(DbType.Double).Value(popricelist.NewPrice)
            .Create().Name("price").Type(DbType.Double).Value(popricelist.Price)
            .Create().Name("price_end_date").Type(DbType.Date).Value(popricelist.PriceEndDate)
            .Create().Name("price_list").Type(DbType.String).Value(popricelist.PriceList.TrimEnd())
            .Create().Name("price_start_date").Type(DbType.Date).Value(popricelist.PriceStartDate)
            .Create().Name("product_code").Type(DbType.String).Value(popricelist.Product.TrimEnd())
            .Create().Name("sequence_number").Type(DbType.String).Value(popricelist.Sequencenumber.TrimEnd())
            .Create().Name("unit_code").Type(DbType.String).Value(popricelist.UnitCode.TrimEnd())
            .Create().Name("unit_code_group").Type(DbType.String).Value(popricelist.UnitCodeGroup.TrimEnd())
            .Create().Name("unit_qty_per_price").Type(DbType.Double).Value(popricelist.UnitQtyPerPrice)
            ' Stored as "Y" or "N", the same flag that BuildHeadDTO reads back.
            .Create().Name("vat_inclusive_flag").Type(DbType.String).Value(If(popricelist.IncludesVAT, "Y", "N"))
        End With

        ' Each @name in the statement is bound to the parameter of the same name built above, and
        ' the column list and the value list follow the same order.
        strSQL = "INSERT INTO " + FullTableName("polistm") + " " & _
                       "(currency_code,customer_code,description,new_price,price,price_end_date,price_list,price_start_date,product_code," & _
                       "sequence_number,unit_code,unit_code_group,unit_qty_per_price,vat_inclusive_flag)" & _
                       "values " & _
                       "(@currency_code,@customer_code,@description,@new_price,@price,@price_end_date,@price_list,@price_start_date," & _
                       "@product_code,@sequence_number,@unit_code,@unit_code_group,@unit_qty_per_price,@vat_inclusive_flag)"

        AdoTemplate.ExecuteNonQuery(CommandType.Text, strSQL, pb.GetParameters())

        Return True
    End Function
#End Region

End Class
