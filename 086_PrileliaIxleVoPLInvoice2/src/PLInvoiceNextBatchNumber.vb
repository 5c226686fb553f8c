' Sets up the shared NextBatchNumber base class to number the "batch" field. It uses the "plinvm"
' audit file, the "0000" format and a "PI" prefix, which matches the prefix ValidBatch adds to
' numbers that users enter. The counter key and the alphanumeric mode are both decided by whether
' PLLASTINVA holds a value. NextNumberInTransaction gives callers a Spring-transactional entry
' point to GetNextNumber, for use outside an existing transaction.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common

Public Class PLInvoiceNextBatchNumber
    Inherits Prilelia.IxleVo.Finance.Common.NextBatchNumber
    Implements INextPLInvoiceBatchNumber

    Public Sub New()
        MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.SalesLedger)
    End Sub

    Protected Overrides ReadOnly Property AuditFileName As String
        Get
            Return "plinvm"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFieldName As String
        Get
            Return "batch"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat As String
        Get
            Return "0000"
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return "PI"
        End Get
    End Property

    Protected Overrides ReadOnly Property SystemKey As String
        Get
            ' This follows UseAlphaNumeric, so the key and the mode always switch together.
            If UseAlphaNumeric = False Then
                Return "PLLASTINV"
            End If
            Return "PLLASTINVA"
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
        Get
            ' Alphanumeric mode is on only when PLLASTINVA holds non-whitespace text. A blank,
            ' empty or whitespace-only value falls back to the numeric key PLLASTINV.
            Return (String.IsNullOrWhiteSpace(SageConfig.GetString("PLLASTINVA")) = False)
        End Get
    End Property

    <Spring.Transaction.Interceptor.Transaction()>
    Public Function NextNumberInTransaction() As String Implements INextPLInvoiceBatchNumber.NextNumberInTransaction
        Return GetNextNumber()
    End Function
End Class
