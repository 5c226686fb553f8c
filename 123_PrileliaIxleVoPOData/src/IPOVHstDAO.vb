' Contract, met by POVHstDAO, to save povhstm rows, fetch one by order, line and sequence, or
' delete a whole order's rows.
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Public Interface IPOVHstDAO
    Sub Save(ByRef poVHstDTO As Distribution.Types.Receipts.POVHstDTO)
    Function GetData(ByVal orderNo As String, ByVal orderLineNo As Integer, ByVal sequenceNo As Integer) As POVHstDTO
    Sub DeleteForOrder(ByRef sPONumber As String)
End Interface
