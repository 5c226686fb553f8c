' A read-only sequence of batches; IFinancialBase exposes one through BatchList.
Namespace Financial
Public Interface IFinancialBatchList

    ReadOnly Property Batches As IEnumerable(Of IFinancialBatch)

End Interface
End Namespace
