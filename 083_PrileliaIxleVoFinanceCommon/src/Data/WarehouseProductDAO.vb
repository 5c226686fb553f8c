' Lists warehouses and the products stocked in them from the stock tables stkwhm and stockm,
' returning each result as a WareHouseProductDTO with only the fields its query selects filled in.
' Each public method builds a SQL string, runs it through the base GetData into a DataSet, and
' maps the rows of its first table with the Build helper that matches the selected columns. Text
' values are spliced into the SQL with each single quote doubled, so they stay inside the quoted
' literal. Column values are trimmed at the end as they are copied.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Namespace Data

    Public Class WarehouseProductDAO
        Inherits SageBaseDAO
        Implements IWarehouseProductDAO

        Protected Sub New()
            MyBase.New(SageModules.Stock)
        End Sub
        Public Overloads Function GetData(ByVal warehouse As String) As System.Collections.Generic.List(Of WareHouseProductDTO) Implements IWarehouseProductDAO.GetData

            Try
                Dim warehouseProducts As New List(Of WareHouseProductDTO)
                'if no warehouse, get all warehouses else get products for warehouse
                If String.IsNullOrWhiteSpace(warehouse) Then
                    Dim sql As String = "select warehouse,description from " & FullTableName("stkwhm")
                    Dim wareHouseDS As DataSet
                    wareHouseDS = MyBase.GetData(sql)
                    If wareHouseDS.Tables(0).Rows.Count > 0 Then
                        For Each row As DataRow In wareHouseDS.Tables(0).Rows
                            ' Type 1 tells BuildDTO that the row holds only warehouse and
                            ' description, so Product stays unset for these entries.
                            warehouseProducts.Add(BuildDTO(row, 1))
                        Next
                    End If
                Else
                    ' The warehouse value is used untrimmed here, unlike in the two-argument
                    ' GetData; quote doubling turns A'1 into A''1 inside the literal.
                    Dim sql As String = "select warehouse,product,description from " & FullTableName("stockm") & " where warehouse = '" & Replace(warehouse, "'", "''") & "'"
                    Dim wareHouseDS As DataSet
                    wareHouseDS = MyBase.GetData(sql)
                    If wareHouseDS.Tables(0).Rows.Count > 0 Then
                        For Each row As DataRow In wareHouseDS.Tables(0).Rows
                            warehouseProducts.Add(BuildDTO(row, 2))
                        Next
                    End If

                End If

                ' Returns an empty list, never Nothing, when no row matches; the catch rethrows,
                ' so errors reach the caller unchanged.
                Return warehouseProducts
            Catch ex As Exception
                Throw
            End Try


        End Function

        ''' <summary>
        ''' The type flag chooses the column set: 1 for warehouse rows from stkwhm, and any other
        ''' value for product rows from stockm, which also carry product.
        ''' </summary>
        Private Function BuildDTO(row As DataRow, type As Integer) As WareHouseProductDTO
            If type = 1 Then
                'WareHouse 
                Dim dto As New WareHouseProductDTO

                ' DataRow lookup by name falls back to a case-insensitive match, so wareHouse
                ' finds the warehouse column.
                dto.Warehouse = row("wareHouse").ToString().TrimEnd()
                dto.Description = row("description").ToString().TrimEnd()
                Return dto
            Else
                Dim dto As New WareHouseProductDTO

                dto.Warehouse = row("wareHouse").ToString().TrimEnd()
                dto.Product = row("product").ToString().TrimEnd()
                dto.Description = row("description").ToString().TrimEnd()

                Return dto

            End If

        End Function

        ''' <summary>
        ''' Uses the same filter as GetData with a warehouse, but the product rows come back without
        ''' Description, because BuildProductDTO does not copy it.
        ''' </summary>
        Public Function GetProducts(ByVal warehouse As String) As List(Of WareHouseProductDTO) Implements IWarehouseProductDAO.GetProducts

            Try
                Dim warehouseProducts As New List(Of WareHouseProductDTO)

                Dim sql As String = "select warehouse,product,description from " & FullTableName("stockm") & " where warehouse = '" & Replace(warehouse, "'", "''") & "'"

                Dim wareHouseDS As DataSet
                wareHouseDS = MyBase.GetData(sql)

                If wareHouseDS.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In wareHouseDS.Tables(0).Rows
                        warehouseProducts.Add(BuildProductDTO(row))
                    Next
                End If

                Return warehouseProducts
            Catch ex As Exception
                Throw
            End Try

        End Function

        Public Function GetWarehouses() As List(Of WareHouseProductDTO) Implements IWarehouseProductDAO.GetWarehouses

            Try
                Dim warehouseProducts As New List(Of WareHouseProductDTO)

                ' Reads warehouse from every stockm row with no grouping, so a warehouse holding
                ' three products appears three times in the result.
                Dim sql As String = "select warehouse from " & FullTableName("stockm")

                Dim wareHouseDS As DataSet
                wareHouseDS = MyBase.GetData(sql)

                If wareHouseDS.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In wareHouseDS.Tables(0).Rows
                        warehouseProducts.Add(BuildWarehouseDTO(row))
                    Next
                End If

                Return warehouseProducts
            Catch ex As Exception
                Throw
            End Try

        End Function

        Private Function BuildWarehouseDTO(row As DataRow) As WareHouseProductDTO

            Dim dto As New WareHouseProductDTO

            dto.Warehouse = row("wareHouse").ToString().TrimEnd()

            Return dto

        End Function

        Private Function BuildProductDTO(row As DataRow) As WareHouseProductDTO

            Dim dto As New WareHouseProductDTO

            dto.Warehouse = row("wareHouse").ToString().TrimEnd()
            dto.Product = row("product").ToString().TrimEnd()

            Return dto

        End Function

        ''' <summary>
        ''' Copies warehouse, product and description; the parameterless GetData uses it.
        ''' </summary>
        Private Function BuildStockCode(row As DataRow) As WareHouseProductDTO
            Dim dto As New WareHouseProductDTO

            dto.Warehouse = row("wareHouse").ToString().TrimEnd()
            dto.Product = row("product").ToString().TrimEnd()
            dto.Description = row("description").ToString().TrimEnd()

            Return dto

        End Function

        Public Overloads Function GetData() As System.Collections.Generic.List(Of WareHouseProductDTO) Implements IWarehouseProductDAO.GetData
            Try
                Dim warehouseProducts As New List(Of WareHouseProductDTO)
                ' Grouping on warehouse, product and description collapses identical rows into one
                ' entry.
                Dim sql As String = "select warehouse,product,STOCKCODE = warehouse+product,description from " & FullTableName("stockm") & " group by warehouse,product,description"

                Dim ds As DataSet = MyBase.GetData(sql)

                If ds.Tables(0).Rows.Count > 0 Then
                    warehouseProducts.AddRange(From row As DataRow In ds.Tables(0).Rows Select BuildStockCode(row))
                End If
                Return warehouseProducts
            Catch ex As Exception
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Returns Nothing when no stockm row matches; both values are trimmed at the end and have
        ''' their quotes doubled before going into the SQL.
        ''' </summary>
        Public Overloads Function GetData(ByVal warehouse As String, ByVal product As String) As WareHouseProductDTO Implements IWarehouseProductDAO.GetData
            Try
                Dim warehouseProduct As WareHouseProductDTO = Nothing
                Dim sql As String = "select warehouse,product from " & FullTableName("stockm") & " where warehouse = '" & Replace(warehouse.TrimEnd(), "'", "''") & "' and product = '" & Replace(product.TrimEnd(), "'", "''") & "'"
                Dim wareHouseDS As DataSet
                wareHouseDS = MyBase.GetData(sql)
                If wareHouseDS.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In wareHouseDS.Tables(0).Rows
                        ' If several rows match, the last one wins. BuildWarehouseDTO fills only
                        ' Warehouse, so Product on the returned DTO keeps its default.
                        warehouseProduct = BuildWarehouseDTO(row)
                    Next
                End If

                Return warehouseProduct
            Catch ex As Exception
                Throw
            End Try

        End Function
    End Class
End Namespace
