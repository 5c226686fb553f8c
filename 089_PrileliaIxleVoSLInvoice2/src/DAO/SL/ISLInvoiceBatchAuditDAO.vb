Imports Prilelia.IxleVo.SLInvoice2.Data

Namespace DAO.SL

    ''' <summary>
    ''' The audit rows of the sales ledger invoice batches (slbataudm).
    ''' </summary>
    Public Interface ISLInvoiceBatchAuditDAO
        Inherits IBatchAuditDAO
    End Interface
End Namespace
