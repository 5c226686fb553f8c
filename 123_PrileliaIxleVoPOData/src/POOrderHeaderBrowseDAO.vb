' Lists purchase order headers for the purchase ledger, optionally filtered by supplier and
' status. Callers set Supplier and Status first. GetPurchaseOrders copies them into a header query
' builder, builds the SQL text and maps each result row through POOrderHeaderBrowseRowMapper into
' a POOrderBrowseDTO.
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.POData.POBrowseRowMapper
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data


Public Class POOrderHeaderBrowseDAO
    Inherits SageBaseDAO
    Implements IPOOrderHeaderBrowseDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseLedger)
    End Sub

    Public Property Status() As String Implements IPOOrderHeaderBrowseDAO.Status
    Public Property Supplier() As String Implements IPOOrderHeaderBrowseDAO.Supplier

    Public Function GetPurchaseOrders() As IList(Of POOrderBrowseDTO) Implements IPOOrderHeaderBrowseDAO.GetPurchaseOrders


        ' The SQL is fully built before execution and is run without a parameter collection, so
        ' filter values reach the database only through the builder's AddWhere calls.
        Dim qb As POOrderHeaderBrowseQueryBuilder = CreateQueryBuilder()

        Dim rowMapper = New POOrderHeaderBrowseRowMapper
        Dim strSQL As String = qb.BuildQuery()
        Return MyBase.AdoTemplate.QueryWithRowMapper(Of POOrderBrowseDTO)(CommandType.Text, strSQL, rowMapper)

    End Function

    ''' <summary>
    ''' Empty or whitespace values reach the builder unchanged and simply add no condition there.
    ''' </summary>
    Protected Function CreateQueryBuilder() As POOrderHeaderBrowseQueryBuilder

        Dim qb As POOrderHeaderBrowseQueryBuilder = MyBase.CreateQueryBuilder(Of POOrderHeaderBrowseQueryBuilder)()

        With qb
            .Supplier = Supplier
            .Status = Status
        End With

        Return qb
    End Function

    Public Function GetPurchaseOrders(ByVal supplier As String, ByVal status As String) As System.Collections.Generic.List(Of POOrderBrowseDTO) Implements IPOOrderHeaderBrowseDAO.GetPurchaseOrders
        Throw New NotImplementedException
    End Function
End Class
