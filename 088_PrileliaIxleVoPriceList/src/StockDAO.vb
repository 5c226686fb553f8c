' Reads stock products from the stockm table for the STK module, either one product by code or
' every row, and maps each row to a StockDTO. Both queries pick their cost column from the
' POCOSTTYPE configuration value and alias it as cost, so one row mapper can read either result by
' column position.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data

Public Class StockDAO
	Inherits SageBaseDAO
	Implements IStockDAO

	Public Sub New()
		MyBase.New(SageModules.STK)
	End Sub

	Public Function GetData(product As String) As List(Of StockDTO) Implements IStockDAO.GetData
		Dim selectItem As String = ""

		' STANDARD, CURRENT and EXPECTED select their matching cost column; LAST also reads
		' current_cost.
		Select Case SageConfig.GetString("POCOSTTYPE")
			Case "STANDARD"
				selectItem = " standard_cost "
			Case "CURRENT"
				selectItem = " current_cost "
			Case "LAST"
				selectItem = " current_cost "
			Case "EXPECTED"
				selectItem = " expected_cost "
		End Select

		Dim parameters As IDbParameters = AdoTemplate.CreateDbParameters()
		' Trailing spaces are trimmed before the code is bound as a named parameter rather than
		' joined into the SQL text.
		parameters.AddWithValue("product", product.TrimEnd())

		Dim sqlQuery As String = "select product,description,price, unit_code, " & selectItem & "as cost, alpha" & _
					" from " & FullTableName("stockm") & _
					" where product = " & AdoTemplate.DbProvider.CreateParameterName("product")

		Return AdoTemplate.QueryWithRowMapper(Of StockDTO)(CommandType.Text, sqlQuery,
			New StockDTORowMapper(Of StockDTO), parameters)
	End Function

	''' <summary>
	''' Get all stock products
	''' </summary>
	Public Function GetAllData() As List(Of StockDTO) Implements IStockDAO.GetAllData
		Dim selectItem As String = ""

		Select Case SageConfig.GetString("POCOSTTYPE")
			Case "STANDARD"
				selectItem = " standard_cost "
			Case "CURRENT"
				selectItem = " current_cost "
			Case "LAST"
				selectItem = " current_cost "
			Case "EXPECTED"
				selectItem = " expected_cost "
		End Select

		Dim sqlQuery As String = "select product,description,price, unit_code, " & selectItem & "as cost, alpha" & _
					" from " & FullTableName("stockm")

		Return AdoTemplate.QueryWithRowMapper(Of StockDTO)(CommandType.Text, sqlQuery,
														   New StockDTORowMapper(Of StockDTO))
	End Function

	Private Class StockDTORowMapper(Of T As StockDTO)
		Implements IRowMapper(Of StockDTO)

		Public Function MapRow(reader As IDataReader, rowNum As Integer) As StockDTO Implements IRowMapper(Of StockDTO).MapRow
			' The reader passed in must be a NullMappingDataReader; otherwise this implicit
			' conversion throws.
			Dim dataReader As Prilelia.API.Framework.Data.NullMappingDataReader = reader

			' Ordinals 0 to 5 follow the select list order, so reordering columns in either query
			' means changing these indices; price and cost are read as Double and converted to
			' Decimal.
			Return New StockDTO With {
			.Product = dataReader.GetString(0),
			.Description = dataReader.GetString(1),
			.Price = CDec(dataReader.GetDouble(2)),
			.Unit = dataReader.GetString(3),
			.Cost = CDec(dataReader.GetDouble(4)),
			.Alpha = dataReader.GetString(5)}
		End Function
	End Class


End Class
