' Writes purchase invoice audit records and removes them again by batch number.
Imports Prilelia.IxleVo.Finance.Types.PL

Public Interface IPLInvoiceAuditDAO
	Sub Insert(ByVal plInvoiceAudit As PLInvoiceAuditDTO)

	Function Delete(ByVal batchno As String) As Boolean

End Interface
