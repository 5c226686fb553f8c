' Looks up the delivery quantity tolerance for a product group in stkpgtxm. It returns the value
' with trailing spaces removed, or Nothing when the group has no row. Results are cached per
' product group in a non-expiring cache, so a later change to the table is not seen through a
' cached key.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.POReceipts.Stock
Imports Spring.Caching

Namespace Stock

    Public Class STProductGroupDAO
        Inherits SageBaseDAO
        Implements ISTProductGroupDAO

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        <CacheResult("NonExpiringCache", "#productGroup")>
        Public Function GetDeliveryQtyTolerance(productGroup As String) As String Implements ISTProductGroupDAO.GetDeliveryQtyTolerance
            Dim sql As String = String.Format("select delivery_qty_tol from {0} where product_group=@product_group", FullTableName("stkpgtxm"))
            Dim p(0) As IDataParameter
            p(0) = CreateStringParameter("product_group", productGroup)
            ' The counter is only increased when the method body runs, which means cache hits do
            ' not count.
            DataAccessed += 1
            Dim ds As System.Data.DataSet = GetData(sql, p)
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing ' No product group found
            Else
                ' Only the first column of the first row is used. A null column becomes an empty
                ' string, because DBNull.ToString returns String.Empty.
                Return ds.Tables(0).Rows(0).Item(0).ToString.TrimEnd
            End If
        End Function

    End Class

End Namespace
