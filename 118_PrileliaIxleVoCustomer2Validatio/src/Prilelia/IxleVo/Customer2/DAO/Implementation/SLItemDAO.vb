' Reports whether an account has transactions. It calls the stored procedure
' sp_ValidateTransactions through the inherited Adapter's Spring template, passing the same
' account code under four named parameters. A scalar above zero returns True.
Imports Prilelia.IxleVo.Customer2.Validation
Imports Spring.Core
Imports Prilelia.IxleVo.Customer2.DAO
Imports Prilelia.IxleVo.Customer2.DAO.Instantiation
Imports Spring.Data.Core
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common

Namespace Global.Prilelia.IxleVo.Customer2.DAO.Implementation

    Partial Public Class SLItemDAO
    implements ISLItemDAO


#Region "Implementation"

    Public Function Exists(ByVal accountCode As String) As Boolean Implements ISLItemDAO.Exists
        ' SortedList holds the parameter names in alphabetical order, not in the order they are
        ' added.
        Dim params As SortedList(Of String, Object()) = New SortedList(Of String, Object())
        params.Add("Invoices", New Object() {accountCode})
        params.Add("Credit Notes", New Object() {accountCode})
        params.Add("Refund Payment", New Object() {accountCode})
        params.Add("Allocate Receipts", New Object() {accountCode})

        Return MyBase.Adapter.SpringTemplate.ExecuteScalar(Of Integer)(CommandType.StoredProcedure, "sp_ValidateTransactions", params) > 0
    End Function
#End Region

End Class
End Namespace
