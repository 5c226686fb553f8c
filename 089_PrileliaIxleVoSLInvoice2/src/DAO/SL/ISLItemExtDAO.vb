' Contract for storing extra invoice data, and for checking or deleting it by customer and item
' pair.
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace DAO.SL
    Public Interface ISLItemExtDAO
        Sub Save(ByVal slitemext As InvoiceExtraDTO)
        Function CustomerItemExist(ByVal customer As String,
                                   ByVal item As String) As Boolean
        Function Delete(ByVal customer As String, ByVal item As String) As Boolean
    End Interface
End Namespace
