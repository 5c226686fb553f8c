' Sets up the shared NextBatchNumber base class to number the invoice "our_reference" field. It
' uses the format from PLOURIFORM, no prefix and digits only.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Common

Public Class PLInvoiceOurReferenceNextNumber
    Inherits Prilelia.IxleVo.Finance.Common.NextBatchNumber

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
            Return "our_reference"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat As String
        Get
            Return SageConfig.GetString("PLOURIFORM")
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overrides ReadOnly Property SystemKey As String
        Get
            ' This key is fixed. PLCreditNoteOurReferenceNextNumber switches to this same key when
            ' its PLLASTOURC setting holds "PLLASTOURI".
            Return "PLLASTOURI"
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
        Get
            Return False
        End Get
    End Property
End Class
