' Extends finance batch data access with purchase invoice lookups: lists of batch, our-reference
' and supplier invoice numbers, one invoice fetched by its keys, and existence checks.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.PL

Public Interface IPLInvoiceBatchDAO
    Inherits IFinanceBatchDAO

    Function OurReferenceExistOnUnpostedBatch(ByVal ourReference As String) As PLInvoiceDTO

Function GetBatchNumbers() As List(Of String)

Function GetOurReferenceNumbers() As List(Of String)

Function GetSupplierInvoices() As List(Of String)

''' <summary>
''' All four keys are passed together and the result is a single invoice record.
''' </summary>
Function GetData(ByVal supplier As String, ByVal invoice As String, ByVal ourReference As String, ByVal batch As String) As PLInvoiceDTO

Function ItemExistInPLItemM(ByVal accountNo As String, ByVal itemNo As String) As Boolean

End Interface
