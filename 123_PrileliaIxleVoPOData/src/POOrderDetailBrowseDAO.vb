Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Spring.Data.Generic

''' <summary>
''' Lists order lines with their outstanding quantity, filtered by the four properties, through
''' POOrderDetailBrowseQueryBuilder.
''' </summary>
Public Class POOrderDetailBrowseDAO
    Inherits SageBaseDAO
    Implements IPOOrderDetailBrowseDAO

    ''' <summary>
    ''' The purchase ledger module's database is the one queried.
    ''' </summary>
    Public Sub New()
        MyBase.New(SageModules.PurchaseLedger)
    End Sub

    ''' <summary>
    ''' These four filters are copied into a new query builder on each call, so they must be set
    ''' before GetOpenOrdersAndDetailsBrowse runs.
    ''' </summary>
    Public Property LimitToOutstanding As Boolean Implements IPOOrderDetailBrowseDAO.LimitToOutstanding
    Public Property LimitToSupplier As String Implements IPOOrderDetailBrowseDAO.LimitToSupplier
    Public Property LimitToPO As String Implements IPOOrderDetailBrowseDAO.LimitToPO
    Public Property LineTypes As String() Implements IPOOrderDetailBrowseDAO.LineTypes

    Public Function GetOpenOrdersAndDetailsBrowse() As List(Of POOrderBrowseDTO) Implements IPOOrderDetailBrowseDAO.GetOpenOrdersAndDetailsBrowse
        ' A fresh builder for each call means no filter carries over from an earlier build.
        Dim qb As POOrderDetailBrowseQueryBuilder = CreateQueryBuilder(Of POOrderDetailBrowseQueryBuilder)()
        With qb
            .LimitToOutstanding = LimitToOutstanding
            .LimitToSupplier = LimitToSupplier
            .LimitToPO = LimitToPO
            .LineTypes = LineTypes
        End With
        ' The SQL runs with no parameter list, so the filters reach the query only through the
        ' text BuildQuery returns.
        Return AdoTemplate.QueryWithRowMapper(Of POOrderBrowseDTO)(CommandType.Text, qb.BuildQuery(), New RowMapper()).ToList()
    End Function

    Private Class RowMapper
        Implements IRowMapper(Of POOrderBrowseDTO)

        ''' <summary>
        ''' Text columns lose their trailing padding. The line number is trimmed on both sides, so "
        ''' 1" becomes "1". outstandingQty is read as a double under the column name the built query
        ''' gives it.
        ''' </summary>
        Public Function MapRow(reader As IDataReader, rowNum As Integer) As POOrderBrowseDTO Implements IRowMapper(Of POOrderBrowseDTO).MapRow
            Dim row As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
            Return New POOrderBrowseDTO With {
                .PONumber = row.GetString("order_no").TrimEnd(),
                .Supplier = row.GetString("supplier").TrimEnd(),
                .OrderLineNo = row.GetString("order_line_no").Trim(),
                .WareHouse = row.GetString("warehouse").TrimEnd(),
                .Product = row.GetString("product").TrimEnd(),
                .Description = row.GetString("description").TrimEnd(),
                .OutstandingQty = row.GetDouble("outstandingQty"),
                .LongDescription = row.GetString("long_description").TrimEnd()}
        End Function
    End Class
End Class
