' Three Boolean existence tests: by our reference, by supplier and item, or by supplier alone.
Namespace Data.PL
    Public Interface IPLItemDAO
        Function OurReferenceExist(ByVal ourreference As String) As Boolean
        Function SupplierExist(ByVal supplier As String, ByVal item As String) As Boolean
        Function Exists(ByVal supplier As String) As Boolean
    End Interface
End Namespace
