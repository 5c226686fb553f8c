Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Distribution.Types.ST

Namespace Data.ST

    ''' <summary>
    ''' The company's warehouses (stkwhm): one by code, or all of them in code order.
    ''' </summary>
    Public Class StkwhDAO
        Inherits SageBaseDAO
        Implements IStkwhDAO

        Protected Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>Nothing when the company has no such warehouse.</summary>
        Public Function GetData(warehouse As String) As StkwhDTO Implements IStkwhDAO.GetData
            ' The warehouse is matched through a parameter. Columns are selected in the order that
            ' MapRow reads them by position.
            Dim sql As String = "select warehouse, description from " & FullTableName("stkwhm") & " where warehouse = @warehouse"
            Dim parameters = CreateDbParameters()
            ' A Nothing warehouse becomes an empty string, and trailing spaces are removed before
            ' the lookup. For example, "01  " is looked up as "01".
            parameters.AddWithValue("warehouse", If(warehouse, String.Empty).TrimEnd())
            ' FirstOrDefault returns the first matching row, or Nothing when no row matches.
            Return AdoTemplate.QueryWithRowMapperDelegate(Of StkwhDTO)(CommandType.Text, sql, AddressOf MapRow, parameters).FirstOrDefault()
        End Function

        Public Function GetData() As IList(Of StkwhDTO) Implements IStkwhDAO.GetData
            Return AdoTemplate.QueryWithRowMapperDelegate(Of StkwhDTO)(CommandType.Text, "select warehouse, description from " & FullTableName("stkwhm") & " order by warehouse", AddressOf MapRow)
        End Function

        Private Function MapRow(reader As IDataReader, rowNum As Integer) As StkwhDTO
            ' Ordinals 0 and 1 depend on both selects listing warehouse and then description.
            ' Reordering either select would swap the fields.
            Return New StkwhDTO() With {.Warehouse = reader.GetString(0).TrimEnd(), .Description = reader.GetString(1).TrimEnd()}
        End Function
    End Class
End Namespace
