Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data

''' <summary>
''' Reads the nominal distributions (expense, project and nominal code with a value) of one
''' order line from podetpjm, the line-level partner of the header's project table pohdpjm. The
''' line number is matched in the four-character form podetm keeps it in ("   1").
''' </summary>
Public Class PONLCodeDAO
    Inherits SageBaseDAO
    Implements IPONLCodeBaseDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseOrdering)
    End Sub

    Public Function GetDistributions(orderNo As String, lineNo As Integer) As List(Of NLDistributionDTO) Implements IPONLCodeBaseDAO.GetDistributions
        Dim parameters = CreateDbParameters()
        parameters.AddWithValue("OrderNumber", orderNo)
        parameters.AddWithValue("OrderLineNo", String.Format("{0, 4}", lineNo))
        Return AdoTemplate.QueryWithRowMapperDelegate(Of NLDistributionDTO)(CommandType.Text,
            "select expense_code, project_code, nominal_code, value from " & FullTableName("podetpjm") &
            " where order_no = @OrderNumber and order_line_no = @OrderLineNo",
            Function(reader, rowNum) New NLDistributionDTO With {
                .ExpenseCode = reader.GetString(0).TrimEnd(),
                .ProjectCode = reader.GetString(1).TrimEnd(),
                .NominalCode = reader.GetString(2).TrimEnd(),
                .Value = reader.GetDouble(3)}, parameters).ToList()
    End Function
End Class
