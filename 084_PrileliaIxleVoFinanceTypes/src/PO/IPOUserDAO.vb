' Data access contract for purchase order users: an existence check, a fetch by buyer ID and the
' invoice authoriser list.
Namespace PO
    Public Interface IPOUserDAO
        Function Exist(ByVal buyerID As String) As Boolean
        Function GetData(ByVal buyerID As String) As POUserDTO
        Function GetAllInvoiceAuthorisers() As IList(Of POUserBaseDTO)
    End Interface
End Namespace
