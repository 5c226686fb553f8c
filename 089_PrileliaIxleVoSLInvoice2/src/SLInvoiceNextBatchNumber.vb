' Supplies the sales ledger settings that the NextBatchNumber base uses to hand out invoice batch
' numbers: audit table slbataudm keyed on batchno, prefix SI and key format 0000. The system key
' switches between SLLASTINVA and SLLASTINV depending on whether SLLASTINVA holds a non-blank
' config value. NextNumberInTransaction is the interface entry point and runs GetNextNumber under
' Spring's Transaction attribute.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Spring.Transaction.Interceptor

Public Class SLInvoiceNextBatchNumber
    Inherits NextBatchNumber
    Implements INextSLInvoiceBatchNumber

    Public Sub New()
        MyBase.new(SageModules.SageLedger)
    End Sub


    Protected Overrides ReadOnly Property AuditFileName() As String
        Get
            Return "slbataudm"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFieldName() As String
        Get
            Return "batchno"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat() As String
        Get
            Return "0000"
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix() As String
        Get
            Return "SI"
        End Get
    End Property

    Protected Overrides ReadOnly Property SystemKey() As String
        Get
            Return If(UseAlphaNumeric, "SLLASTINVA", "SLLASTINV")
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
        Get
            ' A missing or whitespace-only SLLASTINVA setting selects SLLASTINV as the key.
            Return Not String.IsNullOrWhiteSpace(SageConfig.GetString("SLLASTINVA", String.Empty))
        End Get
    End Property

    <Transaction()>
    Public Function NextNumberInTransaction() As String Implements INextSLInvoiceBatchNumber.NextNumberInTransaction
        Return GetNextNumber()
    End Function
End Class
