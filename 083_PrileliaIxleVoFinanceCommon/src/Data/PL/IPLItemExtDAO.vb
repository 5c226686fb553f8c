' InvoiceExtraDTO access by supplier and item, with an insert, an existence test and two
' batch-keyed deletes.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Data.PL
    Public Interface IPLItemExtDAO
        Function GetData(ByVal supplier As String, ByVal item As String) As InvoiceExtraDTO
        Sub Insert(ByVal plitemext As InvoiceExtraDTO)
        Function SupplierItemExist(ByVal supplier As String, ByVal item As String, ByVal useItemNo As Boolean) As Boolean
        ''' <summary>
        ''' DeleteForBatch and Delete both take a single batch string and return a Boolean.
        ''' </summary>
        Function DeleteForBatch(ByVal batch As String) As Boolean
        Function Delete(ByVal batchno As String) As Boolean
    End Interface
End Namespace
