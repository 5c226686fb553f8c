' Configures the shared batch numbering base for the cash module. Numbers are kept under the
' batch_no key and use an eight-digit zero-padded numeric pattern with no prefix, so 42 formats as
' 00000042. Subclasses supply only the system key, and callers obtain a number through
' NextNumberInTransaction.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Common.Types

Public MustInherit Class CBNextNumber
    Inherits NextBatchNumber
    Implements INextCBReceipts



    Protected Overrides ReadOnly Property AuditFileName() As String
        Get
            Return "cbbatchm"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFieldName() As String
        Get
            Return "batch_no"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat() As String
        Get
            Return "00000000"
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric() As Boolean
        Get
            Return False
        End Get
    End Property

    ' this isn't the code that gets run, it's a proxy for aop advice
    <Spring.Transaction.Interceptor.Transaction()> _
    Public Function NextNumberInTransaction() As String Implements INextCBReceipts.NextNumberInTransaction
        ' The transaction applies only when this is reached through the Spring proxy; a call from
        ' inside this class bypasses the advice.
        Return GetNextNumber()
    End Function


    Public Sub New()
        MyBase.New(SageModules.Cash)
    End Sub
End Class
