' Refuses a sales invoice batch whose number the audit record, read through
' SLInvoiceBatchAuditDAO, marks as posted or deleted.
Imports Prilelia.API.Framework.Extensions
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Batch
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.SLInvoice2.DAO.SL
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports System.Collections.Generic
Imports System.Linq
Imports Prilelia.DTO.Base


Namespace Validation.Batch

    Public Class SLBatchAuditCheck
        Inherits BatchExistsNew

        Property SLInvoiceBatchAuditDAO As ISLInvoiceBatchAuditDAO

        Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean

            Dim fBatch As IFinancialBatch
            fBatch = CType(objectToValidate, IFinancialBatch)
            ' The object must be an SLInvoiceBatchDTO; both variables refer to the same batch.
            Dim slInvoiceBatch As SLInvoiceBatchDTO = CType(fBatch, SLInvoiceBatchDTO)

            Dim ok As Boolean = True
            ' Set before any message is added, so both messages carry the batch number.
            Me.MessageParameters = New List(Of String)() From {fBatch.BatchNo}

            ' A blank batch number skips the lookup and passes.
            If Not String.IsNullOrWhiteSpace(slInvoiceBatch.BatchNo) Then

                Dim batchAudit = SLInvoiceBatchAuditDAO.GetData(fBatch.BatchNo)

                If batchAudit IsNot Nothing Then

                    ' Status P gives the posted message and D the deleted one; any other status,
                    ' or no audit record, lets the batch pass.
                    Select Case batchAudit.Batchstat

                        Case "P"
                            AddMessage("SLBatchAuditCheckException.BatchPosted")
                            ok = False

                        Case "D"
                            AddMessage("SLBatchAuditCheckException.BatchDeleted")
                            ok = False
                    End Select

                End If

            End If

            Return ok

        End Function

    End Class

End Namespace
