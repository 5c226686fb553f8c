' Points the batch-audit data access inherited from BatchAuditDAO at the sales-ledger audit table
' slbataudm.
Imports Prilelia.IxleVo.SLInvoice2.Data

Namespace DAO.SL

    Public Class SLInvoiceBatchAuditDAO
        Inherits BatchAuditDAO
        Implements ISLInvoiceBatchAuditDAO

#Region "Implements ISLInvoiceBatchAuditDAO"


        Public Overrides ReadOnly Property TableName As String

            Get
                Return "slbataudm"
            End Get
        End Property

#End Region

    End Class
End Namespace
