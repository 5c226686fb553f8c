' PlAnalDTO rows keyed by supplier and invoice together. One row is inserted at a time, while
' reads and deletes cover every row for the pair, with Boolean results.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.PL
    Public Interface IPLAnalDAO
        Function Insert(ByVal plAnal As PlAnalDTO) As Boolean
        Function Delete(ByVal supplier As String, ByVal invoice As String) As Boolean
        Function GetData(ByVal supplier As String, ByVal invoice As String) As List(Of PlAnalDTO)
    End Interface
End Namespace
