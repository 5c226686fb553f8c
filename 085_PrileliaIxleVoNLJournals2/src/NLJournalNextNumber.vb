Imports Prilelia.IxleVo.Common.Types

''' <summary>
''' Numbers new journals from the system key NLLASTJRN, skipping numbers already held in nljrnm.
''' </summary>
Public Class NLJournalNextNumber
    Inherits NextBatchNumber
    Implements INLJournalNextNumber

    Public Sub New()
        MyBase.New(SageModules.GL)
    End Sub

    Public Property JournalType As String Implements INLJournalNextNumber.JournalType

    Protected Overrides ReadOnly Property AuditFileName As String = "nljrnm"
    Protected Overrides ReadOnly Property KeyFieldName As String = "journal_no"
    ''' <summary>
    ''' As a .NET custom format this pads to eight digits, so 42 becomes "00000042", with no prefix
    ''' and no letters.
    ''' </summary>
    Protected Overrides ReadOnly Property KeyFormat As String = "00000000"
    Protected Overrides ReadOnly Property Prefix As String = ""
    Protected Overrides ReadOnly Property SystemKey As String = "NLLASTJRN"
    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean = False

    ''' <summary>
    ''' Spring runs GetNextNumber inside a transaction, so the base class's work on NLLASTJRN and
    ''' nljrnm commits or rolls back as one.
    ''' </summary>
    <Spring.Transaction.Interceptor.Transaction()>
    Public Function NextNumberInTransaction() As String Implements INLJournalNextNumber.NextNumberInTransaction
        Return GetNextNumber()
    End Function
End Class
