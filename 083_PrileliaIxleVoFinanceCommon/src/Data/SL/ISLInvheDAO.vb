' SLInvheDTO insert and batch delete, plus a read by batch, customer and invoice.
Imports Prilelia.IxleVo.Finance.Types.SL

Namespace Data.SL
    Public Interface ISLInvheDAO
        ''' <summary>
        ''' With no As clause, the return type is Object, so callers receive the result untyped.
        ''' </summary>
        Function GetData(ByVal batch As String, ByVal customer As String, ByVal invoice As String)
        Function Insert(ByVal slInvhe As SLInvheDTO) As Boolean
        Function Delete(ByVal batchno As String) As Boolean
    End Interface
End Namespace
